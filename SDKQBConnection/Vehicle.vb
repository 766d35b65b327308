' Carries one vehicle record from a database row into XML request elements. SetDataFromDB fills
' the string fields from the row, turning NULLs into empty strings and storing the record's ListID
' in the shared gIDKEYUpdating, which every method then quotes when it logs an error. The
' CheckBeforeSend methods validate the fields for an add or an update, and the BuildXml methods
' write the non-empty fields through the shared gXmlBuilder. The checks and builds read only the
' fields, so the row must be loaded first. Each method logs and records its own exceptions through
' glog and NewError instead of throwing them.
Imports Enumerations


Public Class Vehicle
    Public ListID As String
    Public TimeCreated As String
    Public TimeModified As String
    Public EditSequence As String
    Public Name As String
    Public IsActive As String


    Public Desc As String
    Public UserData As String
    Public Operation As String

#Region "Methods"
    ''' <summary>
    ''' Every field starts as the empty string, which the check and build methods read as a value
    ''' that was not supplied.
    ''' </summary>
    Public Sub New()
        Me.ListID = ""
        Me.TimeCreated = ""
        Me.TimeModified = ""
        Me.EditSequence = ""
        Me.Name = ""
        Me.IsActive = ""

        Me.Desc = ""
        Me.UserData = ""
        Me.Operation = ""
    End Sub

    ''' <summary>
    ''' The row is taken as Object, so every column lookup is late-bound. If any lookup fails, for
    ''' example on a missing column, the method logs the error and returns, leaving the fields read
    ''' before the failure set and the rest as they were.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try

            If IsDBNull(dr.Item("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' This is set straight after ListID so that a failure on any later column is logged
            ' under this record's key. If the ListID read itself fails, the log still shows the
            ' previous record's key.
            gIDKEYUpdating = ListID
            If IsDBNull(dr.Item("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If

            If IsDBNull(dr.Item("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If

            If IsDBNull(dr.Item("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If

            If IsDBNull(dr.Item("Name")) Then
                Name = ""
            Else
                Name = dr("Name")
            End If

            If IsDBNull(dr.Item("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If


            ' Access, SQL Server and Azure rows carry the description as "Desc", while MySQL and
            ' Oracle rows use "Description". Any other DbType leaves Desc as it was.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.SQLServer
                    If IsDBNull(dr.Item("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case DatabaseType.Access
                    If IsDBNull(dr.Item("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case DatabaseType.Azure
                    If IsDBNull(dr.Item("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case DatabaseType.MySQL
                    If IsDBNull(dr.Item("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case DatabaseType.Oracle
                    If IsDBNull(dr.Item("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
            End Select

            If IsDBNull(dr.Item("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If

            ' The value is lowercased, so a stored "Add" arrives as "add".
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Vehicle: " & gIDKEYUpdating, gMyName, False)
            NewError("Vehicle", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Returns "" when the record can be added, because only Name is required. A non-empty result
    ''' is either the validation message or, if something threw, the exception's message.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim ErrorText As String = ""

            If Me.Name = "" Then ErrorText = ErrorText & "To add a Vehicle record, you need to enter a name."

            Return ErrorText
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Vehicle: " & gIDKEYUpdating, gMyName, False)
            NewError("Vehicle", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function


    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ErrorText As String = ""

            ' The messages are joined with no separator, so a record missing both values returns
            ' the two sentences run together.
            If Me.ListID = "" Then ErrorText = ErrorText & "To update a Vehicle record, you have to provide a valid ListID."
            If Me.EditSequence = "" Then ErrorText = ErrorText & "To update a Vehicle record, you have to provide a valid EditSequence."

            Return ErrorText
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Vehicle: " & gIDKEYUpdating, gMyName, False)
            NewError("Vehicle", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes only Name, IsActive and Desc, in that order, and skips any that are empty. It returns
    ''' "" on success and the exception's message on failure, so its result can be read the same way
    ''' as the checks.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                If Me.Name <> "" Then .CreateElement("Name", Me.Name)
                ' IsActive is passed through the builder's QBFormatBoolean rather than written as
                ' stored.
                If Me.IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(Me.IsActive))
                If Me.Desc <> "" Then .CreateElement("Desc", Me.Desc)
            End With

            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Vehicle: " & gIDKEYUpdating, gMyName, False)
            NewError("Vehicle", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Writes ListID and EditSequence ahead of the same three fields as the add request, and skips
    ''' any field that is empty.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                If Me.ListID <> "" Then .CreateElement("ListID", Me.ListID)
                If Me.EditSequence <> "" Then .CreateElement("EditSequence", Me.EditSequence)
                If Me.Name <> "" Then .CreateElement("Name", Me.Name)
                If Me.IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(Me.IsActive))
                If Me.Desc <> "" Then .CreateElement("Desc", Me.Desc)
            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Vehicle: " & gIDKEYUpdating, gMyName, False)
            NewError("Vehicle", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function
#End Region

End Class
