' Holds one item-group record as strings, loads it from a database row, checks it before an add or
' modify request, and writes its request XML through the shared gXmlBuilder. SetDataFromDB copies
' each column and turns DBNull into an empty string. It also stores ListID in gIDKEYUpdating,
' which every later error log and NewError call in the class cites. The check and build functions
' read the fields that SetDataFromDB fills. They return an empty string on success and a message
' otherwise. Each BuildXml function writes the group's own elements first, can sort the line list
' by SeqNum, and then has each line append its own XML to the same builder.
Imports Enumerations

''' <summary>
''' Every field defaults to an empty string, and the builders treat an empty string as absent, so a
''' field left empty is left out of the XML instead of being sent blank.
''' </summary>
Public Class ItemGroup
    '--- Aggregates ---
    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)
    '--- member properties ---
    Public ListID As String = ""
    ''' <summary>
    ''' Neither TimeCreated nor TimeModified is written by either builder; they are only loaded.
    ''' </summary>
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    ''' <summary>
    ''' IsActive is kept as text and passed through x.QBFormatBoolean only when it is written to the
    ''' XML.
    ''' </summary>
    Public IsActive As String = ""
    Public BarCodeValue As String = ""
    Public UnitOfMeasureSetRef_ListID As String = ""
    Public UnitOfMeasureSetRef_FullName As String = ""
    Public ItemDesc As String = ""
    Public IsPrintItemsInGroup As String = ""
    Public SpecialItemType As String = ""
    ''' <summary>
    ''' Only BuildXml_AddRq writes ExternalGUID; BuildXml_ModRq leaves it out.
    ''' </summary>
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Operation is stored lower-case and is not read by any method in this class.
    ''' </summary>
    Public Operation As String = ""

    '** Database Functions **************************************************************************************
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' If a column is missing or fails to convert, the catch logs the error; fields assigned
        ' before the failure keep their new values, and the rest keep their old ones.
        Try
            '<ItemGroupRet>
            '<ListID >80000047-1501208175</ListID > [OR100]
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' gIDKEYUpdating is set right after ListID so that any error from a later column, or
            ' from the other methods, names this record.
            gIDKEYUpdating = ListID
            '<TimeCreated>2017-07-27T11:36:15+08:00</TimeCreated> [OR100]
            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If
            '<TimeModified>2017-07-27T11:36:15+08:00</TimeModified> [OR100]
            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If
            '<EditSequence>1501208175</EditSequence> [OR100]
            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If
            '<Name>Accessories</Name> [OR100]
            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = dr("Name")
            End If
            '<IsActive>true</IsActive> [OR100]
            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If
            '<BarCodeValue>999999999999</BarCodeValue> [OR100]
            If IsDBNull(dr("BarCodeValue")) Then
                BarCodeValue = ""
            Else
                BarCodeValue = dr("BarCodeValue")
            End If
            '      <UnitOfMeasureSetRef>
            '<ListID>1234567</ListID>
            '      </UnitOfMeasureSetRef> [OR100]
            If IsDBNull(dr("UnitOfMeasureSetRef_ListID")) Then
                UnitOfMeasureSetRef_ListID = ""
            Else
                UnitOfMeasureSetRef_ListID = dr("UnitOfMeasureSetRef_ListID")
            End If
            '      <UnitOfMeasureSetRef>
            '<FullName>Case</FullName>
            '      </UnitOfMeasureSetRef> [OR211]
            If IsDBNull(dr("UnitOfMeasureSetRef_FullName")) Then
                UnitOfMeasureSetRef_FullName = ""
            Else
                UnitOfMeasureSetRef_FullName = dr("UnitOfMeasureSetRef_FullName")
            End If
            '<ItemDesc>Accessories for both desktop and laptop computers</ItemDesc> [OR100]
            If IsDBNull(dr("ItemDesc")) Then
                ItemDesc = ""
            Else
                ItemDesc = dr("ItemDesc")
            End If
            '<IsPrintItemsInGroup>true</IsPrintItemsInGroup> [OR100]
            If IsDBNull(dr("IsPrintItemsInGroup")) Then
                IsPrintItemsInGroup = ""
            Else
                IsPrintItemsInGroup = dr("IsPrintItemsInGroup")
            End If
            '<SpecialItemType>Shipping</SpecialItemType> [OR70]
            If IsDBNull(dr("SpecialItemType")) Then
                SpecialItemType = ""
            Else
                SpecialItemType = dr("SpecialItemType")
            End If
            '<ExternalGUID>fdf79cb0-7ec7-4dee -be32-ab55fcce37e0</ExternalGUID> [NC130]
            If IsDBNull(dr("ExternalGUID")) Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr("ExternalGUID")
            End If
            '<UserData></UserData> [OR100]
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If
            'Local only data
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' LCase normalises the value, so "ADD" and "Add" are both stored as "add".
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            ' The error is both logged and passed to NewError, which receives the class, method,
            ' message and record key.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemGroup", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim error_in_record As String = ""
            ' The result is an empty string when the record can be added, so the caller can test
            ' it for emptiness.
            If Name = "" Then error_in_record &= "To add an ItemGroup record, you need to enter a name."
            Return error_in_record
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemGroup", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception text is returned in place of a validation message, so a failure here
            ' still reads as a failed check.
            Return ex.Message
        End Try
    End Function
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim error_in_record As String = ""
            If ListID = "" Then error_in_record &= "To update an ItemGroup record, you have to provide a valid ListID."
            ' Both messages are appended with no separator, so a record missing both values gets
            ' one run-on string.
            If EditSequence = "" Then error_in_record &= "To update an ItemGroup record, you have to provide a valid EditSequence."
            Return error_in_record
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemGroup", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    '** XML Functions ********************************************************************************************
    Public Function BuildXml_AddRq() As String
        Try
            ' x is only a local name for the global builder, so every element lands in whatever
            ' the builder is writing at that moment.
            Dim x = gXmlBuilder
            If Name <> "" Then x.CreateElement("Name", Name)
            If BarCodeValue <> "" Then
                ' BarCodeValue is wrapped in a BarCode aggregate, opened with three empty extra
                ' arguments and closed by name.
                x.OpenAggregateOnly("BarCode", "", "", "")
                x.CreateElement("BarCodeValue", BarCodeValue)
                x.EndAggregate("BarCode")
            End If
            If IsActive <> "" Then x.CreateElement("IsActive", x.QBFormatBoolean(IsActive))
            If ItemDesc <> "" Then x.CreateElement("ItemDesc", ItemDesc)
            ' The reference aggregate is opened if either field is set, but it holds only one
            ' child. For example, ListID "1234567" with FullName "Case" writes only the ListID,
            ' and FullName is written only when ListID is empty.
            If UnitOfMeasureSetRef_ListID <> "" Or UnitOfMeasureSetRef_FullName <> "" Then
                x.OpenAggregateOnly("UnitOfMeasureSetRef", "", "", "")
                If UnitOfMeasureSetRef_ListID <> "" Then x.CreateElement("ListID", UnitOfMeasureSetRef_ListID)
                If UnitOfMeasureSetRef_FullName <> "" And UnitOfMeasureSetRef_ListID = "" Then x.CreateElement("FullName", UnitOfMeasureSetRef_FullName)
                x.EndAggregate("UnitOfMeasureSetRef")
            End If
            If IsPrintItemsInGroup <> "" Then x.CreateElement("IsPrintItemsInGroup", x.QBFormatBoolean(IsPrintItemsInGroup))
            If ExternalGUID <> "" Then x.CreateElement("ExternalGUID", ExternalGUID)

            ' Sorting happens before the lines are written, so their XML follows SeqNum order and
            ' not load order.
            If gSortRecordsBySeqNum = True Then
                SortItemGroupLineRetBySeqNum()
            End If
            ' Each line appends to the same builder after the group's own elements, so the line
            ' XML always follows the header fields.
            For Each ItemGroupLineRet In itemGroupLineRetList
                ItemGroupLineRet.BuildXml_AddRq()
            Next
            ' This clears only the local reference; gXmlBuilder itself and its contents are
            ' untouched.
            x = Nothing
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemGroup", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    Public Function BuildXml_ModRq() As String
        Try
            Dim x = gXmlBuilder
            ' ListID and EditSequence come first here, before the fields that the add request
            ' shares.
            If ListID <> "" Then x.CreateElement("ListID", ListID)
            If EditSequence <> "" Then x.CreateElement("EditSequence", EditSequence)
            If Name <> "" Then x.CreateElement("Name", Name)
            If BarCodeValue <> "" Then
                x.OpenAggregateOnly("BarCode", "", "", "")
                x.CreateElement("BarCodeValue", BarCodeValue)
                x.EndAggregate("BarCode")
            End If
            If IsActive <> "" Then x.CreateElement("IsActive", x.QBFormatBoolean(IsActive))
            If ItemDesc <> "" Then x.CreateElement("ItemDesc", ItemDesc)
            If UnitOfMeasureSetRef_ListID <> "" Or UnitOfMeasureSetRef_FullName <> "" Then
                x.OpenAggregateOnly("UnitOfMeasureSetRef", "", "", "")
                If UnitOfMeasureSetRef_ListID <> "" Then x.CreateElement("ListID", UnitOfMeasureSetRef_ListID)
                If UnitOfMeasureSetRef_FullName <> "" And UnitOfMeasureSetRef_ListID = "" Then x.CreateElement("FullName", UnitOfMeasureSetRef_FullName)
                x.EndAggregate("UnitOfMeasureSetRef")
            End If
            ' Unlike the add request, no ExternalGUID element is written here.
            If IsPrintItemsInGroup <> "" Then x.CreateElement("IsPrintItemsInGroup", x.QBFormatBoolean(IsPrintItemsInGroup))

            If gSortRecordsBySeqNum = True Then
                SortItemGroupLineRetBySeqNum()
            End If
            For Each ItemGroupLineRet In itemGroupLineRetList
                ItemGroupLineRet.BuildXml_ModRq()
            Next
            x = Nothing
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemGroup", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    '** Private to this class ********************************************************************************************
    Private Sub SortItemGroupLineRetBySeqNum()
        Try
            ' OrderBy keeps lines with equal SeqNum in their existing order. ToList builds a new
            ' list and assigns it to the field, so any reference to the old list held elsewhere
            ' keeps the unsorted order.
            itemGroupLineRetList = itemGroupLineRetList.OrderBy(Function(ItemGroupLineRet)
                                                                    Return ItemGroupLineRet.SeqNum
                                                                End Function).ToList()
        Catch ex As Exception
            ' The field is reassigned only after ToList finishes, so a failure while reading
            ' SeqNum leaves the list as it was.
            glog.LogEntry(gError, ex.Message & ". Method: SortItemGroupLineRetBySeqNum. ItemGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemGroup", "SortItemGroupLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
