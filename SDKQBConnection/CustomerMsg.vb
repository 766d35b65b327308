' Holds a customer message record as strings, loads it from a database row, checks it and turns it
' into add-request XML on the shared gXmlBuilder. SetDataFromDB stores the ListID in
' gIDKEYUpdating before reading the other columns, and each catch block reports that key with its
' error. An empty string stands for a missing value throughout, so a field is counted as present
' or written only when it is nonempty.
Imports SDKDatabase

Public Class CustomerMsg

    Public ListID, TimeCreated, TimeModified, EditSequence As String
    Public Name As String
    Public IsActive As String
    Public UserData As String
    Public Operation As String
    Sub New()
        ListID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        Name = ""
        IsActive = ""
        UserData = ""
        Operation = ""
    End Sub

    ''' <summary>
    ''' Reads columns by name from the late-bound row and turns DBNull into an empty string. A
    ''' missing column throws, stops the reading and leaves the later fields at their previous
    ''' values. The error is logged and sent to NewError rather than rethrown.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr.Item("ListID")) Then
                Me.ListID = ""
            Else
                Me.ListID = dr.Item("ListID")
            End If
            ' This is set before the other columns are read, so a failure on any of them reports
            ' this record's ListID.
            gIDKEYUpdating = Me.ListID

            If IsDBNull(dr.Item("TimeCreated")) Then
                Me.TimeCreated = ""
            Else
                Me.TimeCreated = dr.Item("TimeCreated")
            End If

            If IsDBNull(dr.Item("TimeModified")) Then
                Me.TimeModified = ""
            Else
                Me.TimeModified = dr.Item("TimeModified")
            End If

            If IsDBNull(dr.Item("EditSequence")) Then
                Me.EditSequence = ""
            Else
                Me.EditSequence = dr.Item("EditSequence")
            End If

            If IsDBNull(dr.Item("Name")) Then
                Me.Name = ""
            Else
                Me.Name = dr.Item("Name")
            End If

            If IsDBNull(dr.Item("IsActive")) Then
                Me.IsActive = ""
            Else
                Me.IsActive = dr.Item("IsActive")
            End If

            If IsDBNull(dr.Item("UserData")) Then
                Me.UserData = ""
            Else
                Me.UserData = dr.Item("UserData")
            End If

            If IsDBNull(dr.Item("Operation")) Then
                Me.Operation = ""
            Else
                ' Lowercased so that, for example, Add is stored as add.
                Me.Operation = LCase(dr.Item("Operation"))
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CustomerMsg: " & gIDKEYUpdating, gMyName)
            NewError("CustomerMsg", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' An empty result means the record has the name an add needs. On an exception, the exception
    ''' message is returned instead of an empty string.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        'To add a CustomerMsg record, you need to enter a name
        Try
            Dim errmess As String
            errmess = ""
            If Me.Name = "" Then errmess = errmess & "To add a CustomerMsg record, you need to enter a name."
            Return errmess
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. CustomerMsg: " & gIDKEYUpdating, gMyName)
            NewError("CustomerMsg", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends Name and IsActive to gXmlBuilder, passing IsActive through QBFormatBoolean and
    ''' skipping either one when it is empty. Returns an empty string on success or the exception
    ''' message on failure.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. CustomerMsg: " & gIDKEYUpdating, gMyName)
            NewError("CustomerMsg", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
