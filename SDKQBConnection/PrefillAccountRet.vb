' Holds a prefill account reference (a ListID and a FullName) that belongs to a parent record
' through PARENT_IDKEY and is ordered by SeqNum. SetDataFromDB copies one database row into the
' fields and turns database nulls into empty strings or -1. BuildXml_AddRq then writes those
' fields into the shared gXmlBuilder as a PrefillAccountRef aggregate. Errors in either step are
' logged rather than thrown, so callers get no failure signal from these methods.
Imports System.Xml

''' <summary>
'''     Prefill Account Reference
''' </summary>
''' <remarks></remarks>
Public Class PrefillAccountRet
#Region "Fields of the object: PrefillAccountRef"
    Public Const TableNameQB As String = "PrefillAccountRef" ' Table Name on QuickBooks
    Public Const TableNameDB As String = "prefillaccountret" ' Need to be lower case. Table Name on SDK Database
    Public ListID As String = ""
    Public FullName As String = ""
    Public PARENT_IDKEY As String = "" 'PARENT_PRODUCT
    ''' <summary>
    ''' -1 means no sequence number, both as the default and when the row's SeqNum is null.
    ''' </summary>
    Public SeqNum As Integer = -1
#End Region


    ''' <summary>
    ''' Set Data from DB
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If

            If IsDBNull(dr("FullName")) Then
                FullName = ""
            Else
                FullName = dr("FullName")
            End If

            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
            ' This is a separate Try, so a SeqNum that cannot be parsed is only logged and leaves
            ' SeqNum at its previous value. The three string fields already read stay set.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. PrefillAccountRet", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Build the XML for Adding records
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BuildXml_AddRq()
        Try
            ' Nothing is written when both fields are empty, so an empty reference adds no
            ' aggregate at all. When both are set, both elements are written inside the same
            ' aggregate.
            If ListID <> "" Or FullName <> "" Then
                With gXmlBuilder
                    .OpenAggregateOnly(TableNameQB, "", "", "")
                    If ListID <> "" Then
                        .CreateElement("ListID", ListID)
                    End If
                    If FullName <> "" Then
                        .CreateElement("FullName", FullName)
                    End If
                    .EndAggregate(TableNameQB)
                End With
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_AddRq. PrefillAccountRet", gMyName, False)
            Call NewError("PrefillAccountRet", "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
