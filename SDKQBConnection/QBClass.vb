' Holds one Class record as string fields, fills them from a database row, checks them before an
' add or modify request, and writes them as XML elements into the shared gXmlBuilder. The intended
' order is SetDataFromDB, then the matching CheckBeforeSend method, then the matching BuildXml
' method. Every check and build method returns an empty string on success and a message otherwise.
' SetDataFromDB stores ListID in the global gIDKEYUpdating, and every error log in this class uses
' that value to name the record.
Option Explicit On
Imports SDKQBConnection.XMLBuilder
Imports SDKQBConnection.Module_SDKCore
Imports SDKDatabase.Module_SDKDatabase

Public Class QBClass


    'Attributes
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
    ''' Every field starts as an empty string, and the checks and builders read an empty string as
    ''' "not provided", so no field is left as Nothing.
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

    ''' <summary>
    ''' dr is late-bound, so any object indexed by column name works. A missing column throws
    ''' partway through, which leaves earlier fields loaded and later fields with their previous
    ''' values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr)

        Try
            'Mandatory
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' This is set before the optional columns are read, so a failure on any of them is
            ' logged under this record's ListID.
            gIDKEYUpdating = ListID

            'Optionnal
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("FullName")) Then FullName = "" Else FullName = dr("FullName")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("ParentRef_ListID")) Then ParentRef_ListID = "" Else ParentRef_ListID = dr("ParentRef_ListID")
            If IsDBNull(dr("ParentRef_FullName")) Then ParentRef_FullName = "" Else ParentRef_FullName = dr("ParentRef_FullName")
            If IsDBNull(dr("Sublevel")) Then Sublevel = "" Else Sublevel = dr("Sublevel")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Operation is the only field that is lowercased, so "Add" is stored as "add".
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. QBClass: " & gIDKEYUpdating, gMyName, False)
            NewError("QBClass", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' A non-empty return means the record should not be sent. This holds for both validation
    ''' messages and exception text.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String

        Try
            Dim str As String = ""

            ' Name is the only required field for an add, so a record with only a Name passes.
            If Name = "" Then str &= "To add a Class record, you need to enter a name."

            Return str
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. QBClass: " & gIDKEYUpdating, gMyName, False)
            NewError("QBClass", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try

    End Function

    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim str As String = ""

            ' Both checks always run, and their messages are joined with no separator. If both
            ' fields are empty, the two sentences come back run together.
            If ListID = "" Then str &= "To update a Class record, you have to provide a valid ListID."
            If EditSequence = "" Then str &= "To update a Class record, you have to provide a valid EditSequence."

            Return str


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. QBClass: " & gIDKEYUpdating, gMyName, False)
            NewError("QBClass", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends elements to the shared gXmlBuilder inside whatever aggregate the caller opened. If
    ''' an exception occurs, elements already appended stay in the builder.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                ' The string is passed through QBFormatBoolean rather than written as stored.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    ' The ParentRef aggregate is opened only when at least one reference is set,
                    ' so an empty ParentRef is never written.
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    ' ListID takes precedence. If ListID is "80000001" and FullName is "Retail",
                    ' ParentRef holds only the ListID element.
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. QBClass: " & gIDKEYUpdating, gMyName, False)
            NewError("QBClass", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' Elements are written in call order: ListID and EditSequence first, then Name,
                ' IsActive and ParentRef. CheckBeforeSend_ModRq is what ensures the first two are
                ' present.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    ' This uses the same precedence as the add request: FullName is written only
                    ' when no parent ListID is set.
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. QBClass: " & gIDKEYUpdating, gMyName, False)
            NewError("QBClass", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

End Class
