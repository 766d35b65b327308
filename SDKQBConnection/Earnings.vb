''' <summary>
''' One earnings (payroll wage) item of an employee, keyed to the employee by PARENT_IDKEY.
''' </summary>
Public Class Earnings

    Public PayrollItemWageRef_ListID As String = ""
    Public PayrollItemWageRef_FullName As String = ""
    Public Rate As String = ""
    Public RatePercent As String = ""
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Copies one child row. DBNull becomes "" (SeqNum -1). On a missing column or a bad SeqNum the error
    ''' is logged and the fields already read keep their new values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("PayrollItemWageRef_ListID")) Then PayrollItemWageRef_ListID = "" Else PayrollItemWageRef_ListID = dr("PayrollItemWageRef_ListID")
            If IsDBNull(dr("PayrollItemWageRef_FullName")) Then PayrollItemWageRef_FullName = "" Else PayrollItemWageRef_FullName = dr("PayrollItemWageRef_FullName")
            If IsDBNull(dr("Rate")) Then Rate = "" Else Rate = dr("Rate")
            If IsDBNull(dr("RatePercent")) Then RatePercent = "" Else RatePercent = dr("RatePercent")
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Earnings", gMyName, False)
            NewError("Earnings", "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one Earnings aggregate of the employee payroll info into gXmlBuilder. Returns "" on
    ''' success, else the exception message.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                .OpenAggregateOnly("Earnings", "", "", "")
                If PayrollItemWageRef_ListID <> "" Or PayrollItemWageRef_FullName <> "" Then
                    .OpenAggregateOnly("PayrollItemWageRef", "", "", "")
                    If PayrollItemWageRef_ListID <> "" Then .CreateElement("ListID", PayrollItemWageRef_ListID)
                    If PayrollItemWageRef_FullName <> "" Then .CreateElement("FullName", PayrollItemWageRef_FullName)
                    .EndAggregate("PayrollItemWageRef")
                End If
                If Rate <> "" Then .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                If RatePercent <> "" Then .CreateElement("RatePercent", .QBFormatDecimal(Decimal.Parse(RatePercent)))
                .EndAggregate("Earnings")
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. Earnings: " & gIDKEYUpdating, gMyName, False)
            NewError("Earnings", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

End Class
