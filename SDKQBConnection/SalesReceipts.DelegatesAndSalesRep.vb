' Holds event handler signatures for the SalesReceipts process, and defines SalesRep, which
' carries one sales-rep record from a database row into XML request elements. A caller fills a
' SalesRep with SetDataFromDB, checks it with CheckBeforeSend_AddRq or CheckBeforeSend_ModRq, then
' appends its elements through BuildXml_AddRq or BuildXml_ModRq. These steps share the global
' gIDKEYUpdating, which tags every log and error entry with the record's ListID, and the global
' gXmlBuilder, which receives the output. Every check and build method returns an empty string on
' success and a message otherwise, and none rethrows an exception.
Partial Public Class SalesReceipts

    Public Delegate Sub CancelEventEventHandler()
    ''' <summary>
    ''' Carries progress as a count of records sent so far and a total count.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)

End Class

''' <summary>
''' Every field is a string, and an empty string means "not set", so the build methods skip empty
''' fields.
''' </summary>
Public Class SalesRep
#Region "Variables"
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Initial As String = ""
    Public IsActive As String = ""
    Public SalesRepEntityRef_ListID As String = ""
    Public SalesRepEntityRef_FullName As String = ""
    Public UserData As String = ""
    Public Operation As String = ""
#End Region
#Region "Main"

    ''' <summary>
    ''' Each column is read by name, and a DBNull becomes "". A missing column throws and ends the
    ''' load at that field, so fields after it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If

            ' Set right after ListID so that any error on a later column is logged against this
            ' record; the value stays in the global until the next load replaces it.
            gIDKEYUpdating = ListID

            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If

            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If

            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If

            If IsDBNull(dr("Initial")) Then
                Initial = ""
            Else
                Initial = dr("Initial")
            End If

            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If

            If IsDBNull(dr("SalesRepEntityRef_ListID")) Then
                SalesRepEntityRef_ListID = ""
            Else
                SalesRepEntityRef_ListID = dr("SalesRepEntityRef_ListID")
            End If

            If IsDBNull(dr("SalesRepEntityRef_FullName")) Then
                SalesRepEntityRef_FullName = ""
            Else
                SalesRepEntityRef_FullName = dr("SalesRepEntityRef_FullName")
            End If

            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Stored in lower case, so "Add" becomes "add".
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            ' The error is logged and recorded but not rethrown, so the caller gets no sign that
            ' the load failed.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesRep: " & gIDKEYUpdating, gMyName)

            NewError("SalesRep", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Joins the messages with no separator. With Initial empty and both entity-ref fields empty,
    ''' the result is both sentences run together; an empty result means the record can be added.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim _Result As String = ""

            If Initial = "" Then _Result = _Result & "To add a SalesRep record, you need to enter an Initial."
            ' Either identifier alone is enough to meet this rule.
            If SalesRepEntityRef_ListID = "" And SalesRepEntityRef_FullName = "" Then _Result = _Result & "To add a SalesRep, you need to enter a SalesRepEntityRef ListID or FullName."

            Return _Result
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. SalesRep: " & gIDKEYUpdating, gMyName)

            NewError("SalesRep", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception text is non-empty, so the caller reads it as a failed check.
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' An update needs both the ListID and the EditSequence that the record was loaded with; other
    ''' fields are optional.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim _Result As String = ""

            If ListID = "" Then _Result = _Result & "To update a SalesRep record, you have to provide a valid ListID."
            If EditSequence = "" Then _Result = _Result & "To update a SalesRep record, you have to provide a valid EditSequence."

            Return _Result
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. SalesRep: " & gIDKEYUpdating, gMyName)

            NewError("SalesRep", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Writes elements into gXmlBuilder at its current position, so the caller must already have
    ''' opened the enclosing request aggregate. The elements come out in the order of these calls.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder

                If Initial <> "" Then .CreateElement("Initial", Initial)
                ' Passes the stored text through QBFormatBoolean before writing it.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                If SalesRepEntityRef_ListID <> "" Or SalesRepEntityRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepEntityRef", "", "", "")
                    If SalesRepEntityRef_ListID <> "" Then .CreateElement("ListID", SalesRepEntityRef_ListID)
                    ' ListID takes precedence: if both are set, only ListID is written; FullName
                    ' is used only when ListID is empty.
                    If SalesRepEntityRef_FullName <> "" And SalesRepEntityRef_ListID = "" Then .CreateElement("FullName", SalesRepEntityRef_FullName)
                    .EndAggregate("SalesRepEntityRef")
                End If
            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. SalesRep: " & gIDKEYUpdating, gMyName)

            NewError("SalesRep", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)

            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Writes ListID and EditSequence first, then the same optional fields as the add request, in
    ''' the same order.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder

                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)

                If Initial <> "" Then .CreateElement("Initial", Initial)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                If SalesRepEntityRef_ListID <> "" Or SalesRepEntityRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepEntityRef", "", "", "")
                    If SalesRepEntityRef_ListID <> "" Then .CreateElement("ListID", SalesRepEntityRef_ListID)
                    If SalesRepEntityRef_FullName <> "" And SalesRepEntityRef_ListID = "" Then .CreateElement("FullName", SalesRepEntityRef_FullName)
                    .EndAggregate("SalesRepEntityRef")
                End If
            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesRep: " & gIDKEYUpdating, gMyName)

            NewError("SalesRep", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)

            Return ex.Message
        End Try

    End Function

#End Region

End Class
