''' <summary>
''' Holds one ship-method record as strings, loaded from a data row by SetDataFromDB, checked by
''' CheckBeforeSend_AddRq, then written as elements into the shared gXmlBuilder by BuildXml_AddRq.
''' SetDataFromDB also sets the global gIDKEYUpdating, which each error handler cites in its log and
''' NewError entries, so it should run first. Exceptions are logged, not rethrown.
''' </summary>
Public Class ShipMethod
    Public ListID As String
    Public TimeCreated As String
    Public TimeModified As String
    Public EditSequence As String
    Public Name As String
    Public IsActive As String
    Public UserData As String
    Public Operation As String

    ''' <summary>
    ''' Every field starts empty, and the other methods treat an empty string as "no value".
    ''' </summary>
    Public Sub New()
        ListID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        Name = ""
        IsActive = ""
        UserData = ""
        Operation = ""
    End Sub

    Public Sub SetDataFromDB(ByRef dr)
        Try
            If IsDBNull(dr("ListID")) = True Then ListID = "" Else ListID = dr("ListID")
            ' Set as soon as ListID is read, so a failure on a later column is reported against
            ' this record.
            gIDKEYUpdating = Me.ListID

            If IsDBNull(dr("TimeCreated")) = True Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) = True Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) = True Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) = True Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) = True Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("UserData")) = True Then UserData = "" Else UserData = dr("UserData")
            ' Operation is stored lowercased, so "Add" becomes "add".
            If IsDBNull(dr("Operation")) = True Then Operation = "" Else Operation = LCase(dr("Operation"))

        Catch ex As Exception
            ' A missing column or failed conversion stops loading here, leaving the remaining
            ' fields unchanged.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ShipMethod: " & gIDKEYUpdating, gMyName, False)
            NewError("ShipMethod", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' An empty result means the record can be sent; any other text, including a caught exception's
    ''' message, is the reason it cannot.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim sb As String = ""

            If Me.Name = "" Then sb &= "To add a ShipMethod record, you need to enter a name."

            Return sb
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ShipMethod: " & gIDKEYUpdating, gMyName, False)
            NewError("ShipMethod", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' Empty fields are left out of the request entirely rather than sent blank.
                If Me.Name <> "" Then .CreateElement("Name", Me.Name)
                If Me.IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(Me.IsActive))
            End With

            ' Elements go straight into the shared builder, so the return value only carries an
            ' error message and is empty on success.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ShipMethod: " & gIDKEYUpdating, gMyName, False)
            NewError("ShipMethod", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
