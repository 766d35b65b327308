' Holds one note attached to a parent record (id, date, text, parent key and sequence number).
' SetDataFromDB fills it from a database row, and the BuildXml methods write it as qbXML through
' the shared gXmlBuilder. The add builder emits an AdditionalNotes aggregate with only the text.
' The modify builder emits AdditionalNotesMod carrying the NoteID together with the text. DateNote
' is loaded and stored, but neither builder writes it. Failures are logged and passed to NewError,
' not thrown.
Imports Enumerations

Public Class AdditionalNotesRet

    Public Const TableNameQB As String = "AdditionalNotesRet"
    Public Const TableNameDB As String = "additionalnotesret"

    Public NoteID As String = ""
    '    <NoteID>int</NoteID>
    Public DateNote As String = ""
    '   <Date>date</Date>
    Public Notes As String = ""
    '    <Note>string</Note>
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number; it is kept when none is supplied or the column is DBNull.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Only the note text and parent key are required. The other arguments default to "", and
    ''' SeqNum stays -1 unless it is given text that CInt can convert.
    ''' </summary>
    Sub New(_Notes As String, _PARENT_IDKEY As String, Optional _NoteID As String = "", Optional _DateNote As String = "", Optional _SeqNum As String = "")
        NoteID = _NoteID
        DateNote = _DateNote
        Notes = _Notes
        PARENT_IDKEY = _PARENT_IDKEY
        If _SeqNum <> "" Then SeqNum = CInt(_SeqNum)
    End Sub

    Sub New()

    End Sub

    ''' <summary>
    ''' dr is late-bound and read by column name; NoteID and DateNote are taken as String, whatever
    ''' type the column holds. Any failure stops the copy part-way: fields already assigned keep
    ''' their new values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr)

        Try

            If IsDBNull(dr("NoteID")) Then
                NoteID = ""
            Else
                NoteID = dr("NoteID")
            End If

            If IsDBNull(dr("DateNote")) Then
                DateNote = ""
            Else
                DateNote = dr("DateNote")
            End If

            If IsDBNull(dr("Notes")) Then
                Notes = ""
            Else
                Notes = dr("Notes")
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
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. AdditionalNotesRet", gMyName, False)
            ' Errors are recorded under TableNameQB, "AdditionalNotesRet", which is also the class
            ' name.
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "", Nothing)
        End Try

    End Sub

    Public Sub BuildXml_AddRq()

        Try

            ' A blank note writes nothing. The add request carries no NoteID, even when one is
            ' set.
            If Notes = "" Then Exit Sub

            With gXmlBuilder
                .OpenAggregateOnly("AdditionalNotes", "", "", "")
                .CreateElement("Note", Me.Notes)
                .EndAggregate("AdditionalNotes")
            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. AdditionalNotesRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try

    End Sub

    Public Sub BuildXml_ModRq()

        Try

            ' A modify needs both text and NoteID. For example, Notes "x" with NoteID "" writes
            ' nothing.
            If Notes = "" Or NoteID = "" Then Exit Sub

            With gXmlBuilder
                .OpenAggregateOnly("AdditionalNotesMod", "", "", "")
                .CreateElement("NoteID", Me.NoteID)
                .CreateElement("Note", Me.Notes)
                .EndAggregate("AdditionalNotesMod")
            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. AdditionalNotesRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "", Nothing)
        End Try

    End Sub

End Class
