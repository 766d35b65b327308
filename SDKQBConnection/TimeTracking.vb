''' <summary>
''' One time sheet entry: who (EntityRef) worked how long (Duration, e.g. "PT1H30M") for which customer
''' and service.
''' </summary>
Public Class TimeTracking

    ''' <summary>
    ''' Every field is text and starts as "". The checks and both XML builders treat "" as not set,
    ''' so an element or aggregate is written only for fields that hold some text. TxnID is never
    ''' part of the add body, but the modify path requires it and sends it first.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Required only for updates. BuildXml_ModRq writes it directly after TxnID, and the add path
    ''' never sends it.
    ''' </summary>
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public TxnDate As String = ""
    Public EntityRef_ListID As String = ""
    Public EntityRef_FullName As String = ""
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public ItemServiceRef_ListID As String = ""
    Public ItemServiceRef_FullName As String = ""
    Public Rate As String = ""
    ''' <summary>
    ''' Duration passes through untouched: nothing here parses it, so any non-empty text satisfies
    ''' CheckBeforeSend_AddRq and is sent exactly as written.
    ''' </summary>
    Public Duration As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public PayrollItemWageRef_ListID As String = ""
    Public PayrollItemWageRef_FullName As String = ""
    Public Notes As String = ""
    ''' <summary>
    ''' IsBillable goes out through QBFormatBoolean, and only when BillableStatus is empty. When
    ''' both are set, IsBillable is dropped from the request.
    ''' </summary>
    Public IsBillable As String = ""
    Public IsBilled As String = ""
    Public BillableStatus As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row of the table. DBNull becomes "", which the XML builders treat as not set. A
    ''' missing column throws: the error is logged and the fields after it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' dr is typed Object, so each dr(name) lookup and its assignment to a String field are
            ' late-bound. A non-text column value becomes its VB string form, for example a
            ' numeric TxnNumber of 42 becomes "42".
            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' Set right after the key, so an error on a later column is logged against this
            ' record.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
            ' TxnDate keeps whatever string form the column gave. The builders reformat it with
            ' QBFormatDate at send time, not here.
            If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("EntityRef_ListID")) Then EntityRef_ListID = "" Else EntityRef_ListID = dr("EntityRef_ListID")
            If IsDBNull(dr("EntityRef_FullName")) Then EntityRef_FullName = "" Else EntityRef_FullName = dr("EntityRef_FullName")
            If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If IsDBNull(dr("ItemServiceRef_ListID")) Then ItemServiceRef_ListID = "" Else ItemServiceRef_ListID = dr("ItemServiceRef_ListID")
            If IsDBNull(dr("ItemServiceRef_FullName")) Then ItemServiceRef_FullName = "" Else ItemServiceRef_FullName = dr("ItemServiceRef_FullName")
            If IsDBNull(dr("Rate")) Then Rate = "" Else Rate = dr("Rate")
            If IsDBNull(dr("Duration")) Then Duration = "" Else Duration = dr("Duration")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("PayrollItemWageRef_ListID")) Then PayrollItemWageRef_ListID = "" Else PayrollItemWageRef_ListID = dr("PayrollItemWageRef_ListID")
            If IsDBNull(dr("PayrollItemWageRef_FullName")) Then PayrollItemWageRef_FullName = "" Else PayrollItemWageRef_FullName = dr("PayrollItemWageRef_FullName")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("IsBillable")) Then IsBillable = "" Else IsBillable = dr("IsBillable")
            If IsDBNull(dr("IsBilled")) Then IsBilled = "" Else IsBilled = dr("IsBilled")
            If IsDBNull(dr("BillableStatus")) Then BillableStatus = "" Else BillableStatus = dr("BillableStatus")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Stored in lowercase, so "Add" becomes "add" for the Operation checks.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' If reading TxnID itself throws, gIDKEYUpdating still holds the key of the previously
            ' read record, so this log entry and NewError name that earlier record.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. TimeTracking: " & gIDKEYUpdating, gMyName, False)
            NewError("TimeTracking", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the entry can be added: it needs the person and the duration.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim msg As String = ""
            ' And evaluates both sides, which is harmless for plain string compares. Either a
            ' ListID or a FullName is enough. Messages are appended with no separator, so an entry
            ' lacking both the entity and Duration returns the two sentences joined in one string.
            If EntityRef_ListID = "" And EntityRef_FullName = "" Then msg &= "To add a TimeTracking record, you need to enter an entity ListID or FullName."
            If Duration = "" Then msg &= "To add a TimeTracking record, you need to enter a Duration."
            ' An empty result means valid. Any text, including an exception message from the
            ' Catch, means the entry fails the check.
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. TimeTracking: " & gIDKEYUpdating, gMyName, False)
            NewError("TimeTracking", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' An update needs the TxnID and the current EditSequence; both messages can be returned together.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim msg As String = ""
            ' Only emptiness is tested, so a TxnID or EditSequence that QuickBooks would reject
            ' still passes here. Both tests always run, and their messages are appended back to
            ' back.
            If TxnID = "" Then msg &= "To update a TimeTracking record, you have to provide a valid TxnID."
            If EditSequence = "" Then msg &= "To update a TimeTracking record, you have to provide a valid EditSequence."
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. TimeTracking: " & gIDKEYUpdating, gMyName, False)
            NewError("TimeTracking", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            ' Returning the message makes the result non-empty, the same outcome as a failed
            ' check.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the body of the add request into the shared gXmlBuilder,
    ''' inside the aggregate BuildXmlTableHeaderAddRq opened, in qbXML schema order; empty fields are left
    ''' out. Returns "" on success, else the exception message (the request is then not sent).
    ''' BillableStatus is sent when set, otherwise the older IsBillable flag.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' QBFormatDate runs twice on the same text. The TxnDate element is written only
                ' when that call yields non-empty output, so a date it cannot format is left out
                ' rather than failing the build.
                If TxnDate <> "" AndAlso .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                ' A ref aggregate is opened only when at least one of its two parts is set, and
                ' ListID comes before FullName inside it. With ListID empty and FullName set, the
                ' result is an EntityRef holding a single FullName element. The same pattern
                ' repeats for each ref below.
                If EntityRef_ListID <> "" Or EntityRef_FullName <> "" Then
                    .OpenAggregateOnly("EntityRef", "", "", "")
                    If EntityRef_ListID <> "" Then .CreateElement("ListID", EntityRef_ListID)
                    If EntityRef_FullName <> "" Then .CreateElement("FullName", EntityRef_FullName)
                    .EndAggregate("EntityRef")
                End If
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If ItemServiceRef_ListID <> "" Or ItemServiceRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemServiceRef", "", "", "")
                    If ItemServiceRef_ListID <> "" Then .CreateElement("ListID", ItemServiceRef_ListID)
                    If ItemServiceRef_FullName <> "" Then .CreateElement("FullName", ItemServiceRef_FullName)
                    .EndAggregate("ItemServiceRef")
                End If
                If Duration <> "" Then .CreateElement("Duration", Duration)
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If PayrollItemWageRef_ListID <> "" Or PayrollItemWageRef_FullName <> "" Then
                    .OpenAggregateOnly("PayrollItemWageRef", "", "", "")
                    If PayrollItemWageRef_ListID <> "" Then .CreateElement("ListID", PayrollItemWageRef_ListID)
                    If PayrollItemWageRef_FullName <> "" Then .CreateElement("FullName", PayrollItemWageRef_FullName)
                    .EndAggregate("PayrollItemWageRef")
                End If
                If Notes <> "" Then .CreateElement("Notes", Notes)
                ' BillableStatus wins: with BillableStatus "Billable" and IsBillable "false", only
                ' the BillableStatus element is written.
                If BillableStatus <> "" Then
                    .CreateElement("BillableStatus", BillableStatus)
                ElseIf IsBillable <> "" Then
                    .CreateElement("IsBillable", .QBFormatBoolean(IsBillable))
                End If
                ' ExternalGUID appears only in the add body. BuildXml_ModRq writes no such
                ' element.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. TimeTracking: " & gIDKEYUpdating, gMyName, False)
            NewError("TimeTracking", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            ' Elements written before the exception stay in gXmlBuilder, possibly inside a ref
            ' aggregate that was opened but not ended. The non-empty return is what marks this
            ' body as incomplete.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same rules as BuildXml_AddRq. The key and EditSequence come first and name the record being
    ''' modified; fields left empty keep their value in QuickBooks.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' Both key elements are written only when non-empty. CheckBeforeSend_ModRq is what
                ' guarantees they are present, so building without it can yield a modify body with
                ' no TxnID.
                If TxnID <> "" Then .CreateElement("TxnID", TxnID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If TxnDate <> "" AndAlso .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If EntityRef_ListID <> "" Or EntityRef_FullName <> "" Then
                    .OpenAggregateOnly("EntityRef", "", "", "")
                    If EntityRef_ListID <> "" Then .CreateElement("ListID", EntityRef_ListID)
                    If EntityRef_FullName <> "" Then .CreateElement("FullName", EntityRef_FullName)
                    .EndAggregate("EntityRef")
                End If
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If ItemServiceRef_ListID <> "" Or ItemServiceRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemServiceRef", "", "", "")
                    If ItemServiceRef_ListID <> "" Then .CreateElement("ListID", ItemServiceRef_ListID)
                    If ItemServiceRef_FullName <> "" Then .CreateElement("FullName", ItemServiceRef_FullName)
                    .EndAggregate("ItemServiceRef")
                End If
                If Duration <> "" Then .CreateElement("Duration", Duration)
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If PayrollItemWageRef_ListID <> "" Or PayrollItemWageRef_FullName <> "" Then
                    .OpenAggregateOnly("PayrollItemWageRef", "", "", "")
                    If PayrollItemWageRef_ListID <> "" Then .CreateElement("ListID", PayrollItemWageRef_ListID)
                    If PayrollItemWageRef_FullName <> "" Then .CreateElement("FullName", PayrollItemWageRef_FullName)
                    .EndAggregate("PayrollItemWageRef")
                End If
                ' Notes and the billable choice close the modify body. Unlike the add body,
                ' nothing follows them.
                If Notes <> "" Then .CreateElement("Notes", Notes)
                If BillableStatus <> "" Then
                    .CreateElement("BillableStatus", BillableStatus)
                ElseIf IsBillable <> "" Then
                    .CreateElement("IsBillable", .QBFormatBoolean(IsBillable))
                End If
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. TimeTracking: " & gIDKEYUpdating, gMyName, False)
            NewError("TimeTracking", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            ' As in the add builder, anything already written stays in gXmlBuilder, and the
            ' returned message is the sign that the body is incomplete.
            Return ex.Message
        End Try
    End Function

End Class
