' Holds one job type record as plain strings and moves it from a database row toward an add
' request. SetDataFromDB copies the row into the fields, turning nulls into empty strings, and
' records the ListID in gIDKEYUpdating so every later error log names this record.
' CheckBeforeSend_AddRq and BuildXml_AddRq then read those fields, so they rely on it running
' first. Both return an empty string on success and an error message otherwise, after logging the
' failure and passing it to NewError.
Option Strict Off
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports Enumerations

Public Class JobType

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
    ''' Every field starts as an empty string, which the other methods treat as not set.
    ''' </summary>
    Public Sub New()
        Me.ListID = ""
        Me.TimeCreated = ""
        Me.TimeModified = ""
        Me.EditSequence = ""
        Me.Name = ""
        Me.FullName = ""
        Me.IsActive = ""
        Me.ParentRef_ListID = ""
        Me.ParentRef_FullName = ""
        Me.Sublevel = ""
        Me.UserData = ""
        Me.Operation = ""
    End Sub

    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr("ListID")) Then Me.ListID = "" Else Me.ListID = dr("ListID")
            ' Set right after ListID so that a failure on any later column is logged against this
            ' record.
            gIDKEYUpdating = Me.ListID
            If IsDBNull(dr("TimeCreated")) Then Me.TimeCreated = "" Else Me.TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then Me.TimeModified = "" Else Me.TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then Me.EditSequence = "" Else Me.EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Me.Name = "" Else Me.Name = dr("Name")
            If IsDBNull(dr("FullName")) Then Me.FullName = "" Else Me.FullName = dr("FullName")
            If IsDBNull(dr("IsActive")) Then Me.IsActive = "" Else Me.IsActive = dr("IsActive")
            If IsDBNull(dr("ParentRef_ListID")) Then Me.ParentRef_ListID = "" Else Me.ParentRef_ListID = dr("ParentRef_ListID")
            If IsDBNull(dr("ParentRef_FullName")) Then Me.ParentRef_FullName = "" Else Me.ParentRef_FullName = dr("ParentRef_FullName")
            If IsDBNull(dr("Sublevel")) Then Me.Sublevel = "" Else Me.Sublevel = dr("Sublevel")
            If IsDBNull(dr("UserData")) Then Me.UserData = "" Else Me.UserData = dr("UserData")
            ' Operation is kept in lower case, so a stored Add becomes add.
            If IsDBNull(dr("Operation")) Then Me.Operation = "" Else Me.Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' On failure, fields read before the bad column keep their new values and the rest
            ' keep their old ones.
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. JobType: " + gIDKEYUpdating, gMyName)
            NewError("JobType", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub

    Public Function CheckBeforeSend_AddRq() As String

        Try
            Dim myError As String = ""

            ' Only an exactly empty name fails; a name made of spaces passes.
            If Name = "" Then
                myError &= "To add a JobType record, you need to enter a name."
            End If

            Return myError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CheckBeforeSend_AddRq. JobType: " + gIDKEYUpdating, gMyName)
            NewError("JobType", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try

    End Function

    Public Function BuildXml_AddRq() As String
        Try
            ' Elements are appended to the shared gXmlBuilder in the order below, so moving a
            ' block changes the request's element order.
            With gXmlBuilder

                'Name: required
                If Name <> "" Then .CreateElement("Name", Name)

                'IsActive: optional
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                'ParentRef: optional
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")

                    'ParentRef_ListID: optional
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)

                    'ParentRef_FullName: optional
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)

                    .EndAggregate("ParentRef")
                End If

            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXmlAddRq. JobType: " + gIDKEYUpdating, gMyName)
            NewError("JobType", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try

    End Function

End Class
