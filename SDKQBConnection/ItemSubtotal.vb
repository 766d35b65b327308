''' <summary>
''' Holds one subtotal item record as plain strings, filled from a database row and turned into
''' request XML. SetDataFromDB copies each column, mapping DBNull to an empty string, and stores the
''' ListID in gIDKEYUpdating so later error messages can name the record. The check methods and the
''' XML builders share one convention: an empty return means success, and any other string is an
''' error message. The XML builders do not return XML; they append elements to the shared
''' gXmlBuilder, so the output lands wherever that builder currently is. Every method logs its
''' exceptions through glog and NewError instead of rethrowing them.
''' </summary>
Public Class ItemSubtotal
#Region "Properties"
    ''' <summary>
    ''' Each field defaults to "", and the rest of the class treats "" as not set; flag fields such
    ''' as IsActive stay text until they are written as XML.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public BarCodeValue As String = ""
    Public IsActive As String = ""
    Public ItemDesc As String = ""
    Public SpecialItemType As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    Public Operation As String = ""
#End Region
#Region "Methods"
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set straight after ListID so that if any later column read fails, the catch block's
            ' log entry and NewError call carry this record's ListID.
            gIDKEYUpdating = Me.ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("BarCodeValue")) Then BarCodeValue = "" Else BarCodeValue = dr("BarCodeValue")
            If IsDBNull(dr("ItemDesc")) Then ItemDesc = "" Else ItemDesc = dr("ItemDesc")
            If IsDBNull(dr("SpecialItemType")) Then SpecialItemType = "" Else SpecialItemType = dr("SpecialItemType")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Operation alone is lowercased, so a stored "ADD" becomes "add" and comparisons
            ' against it need lowercase values.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' An exception stops the copy partway: columns already read keep their new values,
            ' later fields keep whatever they held before, and nothing is rethrown.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemSubtotal: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSubtotal", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim sRet As String = ""
            ' Name is the only field an add requires; messages are appended to sRet, so an empty
            ' result means the record passed.
            If Me.Name = "" Then
                sRet &= "To add an ItemSubtotal record, you need to enter a name."
            End If
            Return sRet
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemSubtotal: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSubtotal", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim sRet As String = ""
            If Me.ListID = "" Then
                sRet &= "To update an ItemSubtotal record, you have to provide a valid ListID."
            End If
            ' Both checks run independently, so a record missing both ListID and EditSequence gets
            ' the two messages joined with no separator.
            If Me.EditSequence = "" Then
                sRet &= "To update an ItemSubtotal record, you have to provide a valid EditSequence."
            End If
            Return sRet
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemSubtotal: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSubtotal", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' Each element is written only when its field is non-empty, in this fixed order,
                ' and the method returns "" once the elements are in gXmlBuilder.
                If Me.Name <> "" Then .CreateElement("Name", Me.Name)
                If Me.BarCodeValue <> "" Then
                    ' BarCodeValue is not written on its own but wrapped inside an opened and then
                    ' closed BarCode aggregate.
                    .OpenAggregateOnly("BarCode", "", "", "")
                    .CreateElement("BarCodeValue", Me.BarCodeValue)
                    .EndAggregate("BarCode")
                End If
                ' IsActive is held as text and passed through QBFormatBoolean before it is
                ' written.
                If Me.IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(Me.IsActive))
                If Me.ItemDesc <> "" Then .CreateElement("ItemDesc", Me.ItemDesc)
                If Me.ExternalGUID <> "" Then .CreateElement("ExternalGUID", Me.ExternalGUID)
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemSubtotal: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSubtotal", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' ListID and EditSequence are written first, ahead of the changed fields;
                ' CheckBeforeSend_ModRq reports when either is empty.
                If Me.ListID <> "" Then .CreateElement("ListID", Me.ListID)
                If Me.EditSequence <> "" Then .CreateElement("EditSequence", Me.EditSequence)
                If Me.Name <> "" Then .CreateElement("Name", Me.Name)
                If Me.BarCodeValue <> "" Then
                    .OpenAggregateOnly("BarCode", "", "", "")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If
                If Me.IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(Me.IsActive))
                If Me.ItemDesc <> "" Then .CreateElement("ItemDesc", Me.ItemDesc)
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemSubtotal: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSubtotal", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            ' On failure the exception text is returned, and any elements already written stay in
            ' gXmlBuilder.
            Return ex.Message
        End Try

    End Function
#End Region
End Class
