''' <summary>
''' Holds one unit-of-measure set as strings, with child related-unit and default-unit items, and
''' prepares it for an add request. SetDataFromDB fills the fields from a database row and records
''' ListID in the shared gIDKEYUpdating. Every error message in the class then names that ID.
''' CheckBeforeSend_AddRq should run before BuildXml_AddRq: the check returns missing-field
''' messages, where an empty string means the record is ready. BuildXml_AddRq then writes elements
''' into the shared gXmlBuilder, parent fields first and children after. Errors are logged and
''' passed to NewError rather than thrown.
''' </summary>
Public Class UnitOfMeasureSet

    ''' <summary>
    ''' Both lists are created empty in the constructor, so the validation and build loops never
    ''' meet Nothing.
    ''' </summary>
    Public relatedUnitRetList As List(Of RelatedUnitRet)
    Public defaultUnitRetList As List(Of DefaultUnitRet)

    Public ListID As String
    Public TimeCreated As String                                 'DATETIMETYPE
    Public TimeModified As String                                'DATETIMETYPE
    Public EditSequence As String                                'STRTYPE
    Public Name As String                                       'STRTYPE - Required.
    Public IsActive As String                                   'BOOLTYPE
    Public UnitOfMeasureType As String                   'ENUMTYPE - Required.  One of UnitOfMeasureType
    Public BaseUnitName As String     'STRTYPE - Only an option for UnitOfMeasureSetAdd and UnitOfMeasureSetModRq. 
    Public BaseUnitAbbreviation As String     'STRTYPE - Only an option for UnitOfMeasureSetAdd and UnitOfMeasureSetModRq. 

    Public UserData As String
    Public Operation As String                   'Marks the record for an operation (AddRs, ModRs)

    Public Sub New()
        ListID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        Name = ""
        IsActive = ""
        UnitOfMeasureType = ""

        BaseUnitName = ""
        BaseUnitAbbreviation = ""

        UserData = ""
        Operation = ""

        relatedUnitRetList = New List(Of RelatedUnitRet)
        defaultUnitRetList = New List(Of DefaultUnitRet)
    End Sub

    ''' <summary>
    ''' The row is late-bound and read column by column. If a column is missing, the exception stops
    ''' the method, so earlier fields hold the new values and later fields keep their previous
    ''' values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            ListID = If(IsDBNull(dr("ListID")), "", CStr(dr("ListID")))
            ' Set at once so that any failure from here on, in this method or later ones, is
            ' logged under this record's ID.
            gIDKEYUpdating = ListID

            TimeCreated = If(IsDBNull(dr("TimeCreated")), "", CStr(dr("TimeCreated")))
            TimeModified = If(IsDBNull(dr("TimeModified")), "", CStr(dr("TimeModified")))
            EditSequence = If(IsDBNull(dr("EditSequence")), "", CStr(dr("EditSequence")))
            Name = If(IsDBNull(dr("Name")), "", CStr(dr("Name")))
            IsActive = If(IsDBNull(dr("IsActive")), "", CStr(dr("IsActive")))
            UnitOfMeasureType = If(IsDBNull(dr("UnitOfMeasureType")), "", CStr(dr("UnitOfMeasureType")))

            BaseUnitName = If(IsDBNull(dr("BaseUnitName")), "", CStr(dr("BaseUnitName")))
            BaseUnitAbbreviation = If(IsDBNull(dr("BaseUnitAbbreviation")), "", CStr(dr("BaseUnitAbbreviation")))
            UserData = If(IsDBNull(dr("UserData")), "", CStr(dr("UserData")))
            ' Only Operation is lowercased, so a stored "AddRs" becomes "addrs".
            Operation = If(IsDBNull(dr("Operation")), "", LCase(dr("Operation")))

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. UnitOfMeasureSet: " & gIDKEYUpdating, gMyName, False)
            NewError("UnitOfMeasureSet", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Messages are joined with no separator. For example, an empty Name and an empty BaseUnitName
    ''' give two sentences run together. An exception returns its message, so any non-empty result
    ''' means the record should not be sent.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim ErrorMsg As String

            ErrorMsg = ""

            If Name = "" Then
                ErrorMsg = ErrorMsg & "To add an UnitOfMeasureSet record, you need to enter a name."
            End If

            If UnitOfMeasureType = "" Then
                ErrorMsg = ErrorMsg & "To add an UnitOfMeasureSet record, you need to enter an UnitOfMeasureType."
            End If

            'Requires BaseUnitName. 
            If BaseUnitName = "" Then
                ErrorMsg = ErrorMsg & "To add an UnitOfMeasureSet record, you need to enter a BaseUnitName."
            End If

            'Requires BaseUnitAbbreviation. 
            If BaseUnitAbbreviation = "" Then
                ErrorMsg = ErrorMsg & "To add an UnitOfMeasureSet record, you need to enter a BaseUnitAbbreviation."
            End If


            For Each Item As RelatedUnitRet In relatedUnitRetList
                ' The accumulated ErrorMsg is handed to each child's own check.
                Item.CheckBeforeSend_AddRq(ErrorMsg)
            Next

            For Each Item As DefaultUnitRet In defaultUnitRetList
                Item.CheckBeforeSend_AddRq(ErrorMsg)
            Next

            CheckBeforeSend_AddRq = ErrorMsg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. UnitOfMeasureSet: " & gIDKEYUpdating, gMyName, False)
            NewError("UnitOfMeasureSet", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            CheckBeforeSend_AddRq = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The XML goes into the shared gXmlBuilder, not into the return value. The return is an empty
    ''' string on success or the exception message on failure. Elements left blank are skipped, not
    ''' written empty.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            Dim lBldr As XMLBLDR

            lBldr = gXmlBuilder

            'Maintains order of XML elements.

            If Name <> "" Then lBldr.CreateElement("Name", Name)

            If IsActive <> "" Then lBldr.CreateElement("IsActive", IsActive)

            If UnitOfMeasureType <> "" Then lBldr.CreateElement("UnitOfMeasureType", UnitOfMeasureType)

            ' BaseUnit is opened only when at least one part is present. If only
            ' BaseUnitAbbreviation is set, the aggregate holds just Abbreviation.
            If BaseUnitName <> "" Or BaseUnitAbbreviation <> "" Then
                lBldr.OpenAggregateOnly("BaseUnit", "", "", "")

                If BaseUnitName <> "" Then lBldr.CreateElement("Name", BaseUnitName)

                If BaseUnitAbbreviation <> "" Then lBldr.CreateElement("Abbreviation", BaseUnitAbbreviation)

                lBldr.EndAggregate("BaseUnit")
            End If

            ' The list is sorted before its loop so children come out in SeqNum order. Otherwise
            ' they keep the order in which they were added.
            If gSortRecordsBySeqNum = True Then SortRelatedUnitRetBySeqNum()
            For Each Item As RelatedUnitRet In relatedUnitRetList
                Item.BuildXml_AddRq()
            Next

            If gSortRecordsBySeqNum = True Then SortDefaultUnitRetBySeqNum()
            For Each Item As DefaultUnitRet In defaultUnitRetList
                Item.BuildXml_AddRq()
            Next

            ' Only the local reference is cleared; gXmlBuilder keeps its content.
            lBldr = Nothing
            BuildXml_AddRq = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. UnitOfMeasureSet: " & gIDKEYUpdating, gMyName, False)
            NewError("UnitOfMeasureSet", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            BuildXml_AddRq = ex.Message
        End Try
    End Function

    Private Sub SortDefaultUnitRetBySeqNum()
        Try
            ' OrderBy is stable, so items with equal SeqNum keep their relative order. The field
            ' is replaced only after ToList succeeds, so a failed sort leaves the list unchanged.
            defaultUnitRetList = defaultUnitRetList.OrderBy(Function(DefaultUnitRet) DefaultUnitRet.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortDefaultUnitRetBySeqNum. UnitOfMeasureSet: " & gIDKEYUpdating, gMyName, False)
            NewError("UnitOfMeasureSet", "SortDefaultUnitRetBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    Private Sub SortRelatedUnitRetBySeqNum()
        Try
            ' Works the same way as the default-unit sort: a stable order by SeqNum, and a new
            ' list assigned only on success.
            relatedUnitRetList = relatedUnitRetList.OrderBy(Function(RelatedUnitRet) RelatedUnitRet.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortRelatedUnitRetBySeqNum. UnitOfMeasureSet: " & gIDKEYUpdating, gMyName, False)
            NewError("UnitOfMeasureSet", "SortRelatedUnitRetBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

End Class
