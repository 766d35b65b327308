' Holds one additional contact entry (name, value, owning record key and sequence number) and
' moves it between a database row and qbXML request text. SetDataFromDB fills the fields from a
' row. The BuildXml methods then append an AdditionalContactRef aggregate to the shared global
' gXmlBuilder, so the entry lands inside whatever the caller currently has open there. Failures in
' loading or building are logged and recorded through NewError rather than thrown.
Imports Enumerations

Public Class AdditionalContact

    Public Const TableNameQB As String = "AdditionalContactRef"
    Public Const TableNameDB As String = "additionalcontactret"

    Public ContactName As String = ""
    Public ContactValue As String = ""
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number; it is kept when the constructor receives "" or the SeqNum
    ''' column is DBNull.
    ''' </summary>
    Public SeqNum As Integer = -1

    Sub New()

    End Sub

    Sub New(_ContactName As String, _ContactValue As String, _PARENT_IDKEY As String, Optional _SeqNum As String = "")
        ContactName = _ContactName
        ContactValue = _ContactValue
        PARENT_IDKEY = _PARENT_IDKEY
        ' A non-empty text that is not a whole number makes CInt throw here, and no handler
        ' catches it in this constructor.
        If _SeqNum <> "" Then SeqNum = CInt(_SeqNum)
    End Sub

    ''' <summary>
    ''' dr is late-bound and read by column name. If a column is missing or SeqNum cannot be parsed,
    ''' control jumps to the handler: fields assigned before the failure keep their new values and
    ''' the rest keep their old ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr)

        Try

            If IsDBNull(dr("ContactName")) Then
                ContactName = ""
            Else
                ContactName = dr("ContactName")
            End If

            If IsDBNull(dr("ContactValue")) Then
                ContactValue = ""
            Else
                ContactValue = dr("ContactValue")
            End If

            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            If IsDBNull(dr("SeqNum")) Then
                SeqNum = -1
            Else
                SeqNum = Integer.Parse(dr("SeqNum"))
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. AdditionalContact", gMyName, False)
            NewError("AdditionalContact", "SetDataFromDB", ex.Message, "", Nothing)
        End Try

    End Sub

    Public Sub BuildXml_AddRq()

        Try

            ' An entry with either part blank writes nothing at all, so a half-filled contact is
            ' silently left out of the request.
            If ContactName = "" Or ContactValue = "" Then Exit Sub

            With gXmlBuilder
                .OpenAggregateOnly(AdditionalContact.TableNameQB, "", "", "")
                .CreateElement("ContactName", Me.ContactName)
                ' The value is passed through DeleteSpecialCharacters before it is written.
                .CreateElement("ContactValue", DeleteSpecialCharacters(Me.ContactValue))
                .EndAggregate(AdditionalContact.TableNameQB)
            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. AdditionalContact", gMyName, False)
            NewError("AdditionalContact", "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try

    End Sub

    Public Sub BuildXml_ModRq()

        Try

            ' The same blank check as the add request applies here.
            If ContactName = "" Or ContactValue = "" Then Exit Sub

            With gXmlBuilder
                .OpenAggregateOnly(AdditionalContact.TableNameQB, "", "", "")
                .CreateElement("ContactName", Me.ContactName)
                .CreateElement("ContactValue", Me.ContactValue)
                .EndAggregate(AdditionalContact.TableNameQB)
            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. AdditionalContact", gMyName, False)
            NewError("AdditionalContact", "BuildXml_ModRq", ex.Message, "", Nothing)
        End Try

    End Sub

End Class
