''' <summary>
''' Holds one default-unit row and moves it between a database row and a request. SetDataFromDB
''' copies four columns from a row-like object, turning database nulls into "" for the strings and
''' -1 for SeqNum, which is parsed with Integer.Parse. CheckBeforeSend_AddRq appends a message to
''' the caller's string for each of UnitUsedFor and Unit that is empty, so problems show as added
''' text. BuildXml_AddRq writes a DefaultUnit aggregate into the shared gXmlBuilder, skipping empty
''' fields; with UnitUsedFor empty and Unit set, only a Unit element is written. Each method catches
''' its own exceptions, logs them through glog and NewError, and does not rethrow.
''' </summary>
Public Class DefaultUnitRet

    Public Const TableNameQB As String = "DefaultUnit"
    Public Const TableNameDB As String = "defaultunitret"

    Public UnitUsedFor As String = ""
    Public Unit As String = ""
    Public PARENT_IDKEY As String = ""
    Public SeqNum As Integer = -1

    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("UnitUsedFor")) Then UnitUsedFor = "" Else UnitUsedFor = dr("UnitUsedFor")
            If IsDBNull(dr("Unit")) Then Unit = "" Else Unit = dr("Unit")
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. DefaultUnitRet", gMyName, False)
            NewError("DefaultUnitRet", "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            If UnitUsedFor = "" Then BeforeSend &= "To add an UnitOfMeasureSet record, you need to enter an UnitUsedFor."
            If Unit = "" Then BeforeSend &= "To add an UnitOfMeasureSet record, you need to enter an Unit."
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. DefaultUnitRet", gMyName, False)
            BeforeSend &= ex.Message
            NewError("DefaultUnitRet", "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly(TableNameQB, "", "", "")
                If UnitUsedFor <> "" Then .CreateElement("UnitUsedFor", UnitUsedFor)
                If Unit <> "" Then .CreateElement("Unit", Unit)
                .EndAggregate(TableNameQB)
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. DefaultUnitRet", gMyName, False)
            NewError("DefaultUnitRet", "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
