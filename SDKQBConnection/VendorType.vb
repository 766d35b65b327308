' Holds one vendor type record as strings, fills it from a database row, checks it, and writes its
' add-request XML into the shared gXmlBuilder. SetDataFromDB turns null columns into empty strings
' and stores ListID in gIDKEYUpdating, which every later error message uses to name the record.
' CheckBeforeSend_AddRq should pass with an empty result before BuildXml_AddRq appends elements.
' Both methods log errors and report them through NewError instead of throwing.
Imports SDKQBConnection.Module_SDKCore
Imports SDKQBConnection.Module_SDKQuickbooks

Public Class VendorType


    Public ListID As String
    Public TimeCreated As String
    Public TimeModified As String
    Public EditSequence As String
    Public Name As String

    Public FullName As String
    Public IsActive As String
    Public ParentRef_ListID As String
    Public ParentRef_FullName As String
    Public Sublevel As String

    Public UserData As String

    Public Operation As String


    ''' <summary>
    ''' Every field starts as an empty string, because the XML builder treats an empty value as
    ''' absent and leaves that element out.
    ''' </summary>
    Sub New()
        ListID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        Name = ""

        FullName = ""
        IsActive = ""

        ParentRef_ListID = ""
        ParentRef_FullName = ""
        Sublevel = ""

        UserData = ""

        Operation = ""
    End Sub


#Region "Begin DB Tables"


    Public Sub SetDataFromDB(ByRef dr)
        Try
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = CStr(dr("ListID"))
            ' This is set straight after ListID is read, so a failure on any later column is
            ' logged under this record's key.
            gIDKEYUpdating = ListID

            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = CStr(dr("TimeCreated"))
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = CStr(dr("TimeModified"))
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = CStr(dr("EditSequence"))


            If IsDBNull(dr("Name")) Then Name = "" Else Name = CStr(dr("Name"))
            If IsDBNull(dr("FullName")) Then FullName = "" Else FullName = CStr(dr("FullName"))
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = CStr(dr("IsActive"))


            If IsDBNull(dr("ParentRef_ListID")) Then ParentRef_ListID = "" Else ParentRef_ListID = CStr(dr("ParentRef_ListID"))
            If IsDBNull(dr("ParentRef_FullName")) Then ParentRef_FullName = "" Else ParentRef_FullName = CStr(dr("ParentRef_FullName"))
            If IsDBNull(dr("Sublevel")) Then Sublevel = "" Else Sublevel = CStr(dr("Sublevel"))


            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = CStr(dr("UserData"))

            ' Only Operation is lowercased; the other fields keep the case they had in the row.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. VendorType: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorType", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub

#End Region

#Region "Begin AddRq"


    ''' <summary>
    ''' An empty result means the record may be sent. Any other text, whether a validation message
    ''' or an exception message, means it should not be sent. Name is the only required field.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim strReturn As String = ""

            If Name = "" Then strReturn &= "To add a VendorType record, you need to enter a name."

            Return strReturn
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. VendorType: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorType", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The elements are appended to the shared builder, and the function returns them as nothing.
    ''' It returns an empty string on success and the exception message on failure.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try

            With gXmlBuilder

                If Name <> "" Then .CreateElement("Name", Name)
                ' IsActive goes through the builder's QBFormatBoolean instead of being written as
                ' stored.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                ' Only one parent reference is written, and ListID wins. With ListID "A" and
                ' FullName "B", the ParentRef holds only ListID A. With FullName "B" alone, it
                ' holds FullName B.
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If

            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. VendorType: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorType", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function


#End Region


End Class
