' Holds one price level row and its per-item price rows, and turns them into request XML.
' SetDataFromDB fills the fields from a database row and records the ListID in gIDKEYUpdating,
' which every later error message in the class uses; priceLevelPerItemRetList is filled outside
' this class. The CheckBeforeSend methods gather validation text for the level and for each item.
' The BuildXml methods write child elements into the shared gXmlBuilder, and a fixed percentage
' takes the place of per-item prices and currency. Each public method logs and reports its own
' exceptions, and the functions return the message, where an empty string means success.
Imports System.Xml
''' <summary>
'''     Price Level List object
''' </summary>
''' <remarks></remarks>
Public Class PriceLevel
#Region "Fields of the object: PriceLevel"
    ''' <summary>
    ''' Created empty in New and only read in this class. The sort may replace it with a new,
    ''' ordered list, so any reference held to the old list does not see the new order.
    ''' </summary>
    Public priceLevelPerItemRetList As List(Of PriceLevelPerItemRet)
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public IsActive As String = ""
    Public PriceLevelType As String = ""
    Public PriceLevelFixedPercentage As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public UserData As String = "" 'SDK-933
    Public Operation As String = ""
#End Region


    Public Sub New()

        priceLevelPerItemRetList = New List(Of PriceLevelPerItemRet)

    End Sub
    ''' <summary>
    ''' Set Data from DB
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' A missing column or a failed conversion stops the copy at that field, so later fields
        ' keep their previous values. The error is logged and reported under whatever
        ' gIDKEYUpdating holds at that moment.
        Try
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' Set before the remaining fields so that any error below is reported under this
            ' record's ListID. The value stays after the method returns and is used in the other
            ' methods' error messages.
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
            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = dr("Name")
            End If
            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If
            If IsDBNull(dr("PriceLevelType")) Then
                PriceLevelType = ""
            Else
                PriceLevelType = dr("PriceLevelType")
            End If
            If IsDBNull(dr("PriceLevelFixedPercentage")) Then
                PriceLevelFixedPercentage = ""
            Else
                PriceLevelFixedPercentage = dr("PriceLevelFixedPercentage")
            End If
            If IsDBNull(dr("CurrencyRef_ListID")) Then
                CurrencyRef_ListID = ""
            Else
                CurrencyRef_ListID = dr("CurrencyRef_ListID")
            End If
            If IsDBNull(dr("CurrencyRef_FullName")) Then
                CurrencyRef_FullName = ""
            Else
                CurrencyRef_FullName = dr("CurrencyRef_FullName")
            End If
            'SDK-933
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. PriceLevel: " + gIDKEYUpdating, gMyName, False)
            Call NewError("PriceLevel", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    '''  Check Required Fields before sending to QB
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function CheckBeforeSend_AddRq() As String
        Try
            Dim errortext As String = ""
            ' Name is the only level field required for an add. Each item then appends its own
            ' messages to the same text.
            If Name = "" Then
                errortext += "To add a PriceLevel record, you need to enter a name."
            End If
            For Each item As PriceLevelPerItemRet In priceLevelPerItemRetList
                item.CheckBeforeSend_AddRq(errortext)
            Next
            Return errortext 'if CheckBeforeSend_AddRq is ok => errortext = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CheckBeforeSend_AddRq. PriceLevel: " + gIDKEYUpdating, gMyName, False)
            Call NewError("PriceLevel", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            ' Returning the exception message gives the caller a non-empty result, the same as a
            ' failed check would.
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    '''  Check Required Fields before sending to QB
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function CheckBeforeSend_ModRq() As String
        Try
            Dim errortext As String = ""
            ' Messages are appended with no separator, so a record missing both ListID and
            ' EditSequence gets both sentences run together in one string.
            If ListID = "" Then errortext += "To update a PriceLevel record, you have to provide a valid ListID."
            If EditSequence = "" Then errortext += "To update a PriceLevel record, you have to provide a valid EditSequence."
            For Each item As PriceLevelPerItemRet In priceLevelPerItemRetList
                ' Each item is given the text gathered so far for its own modify checks.
                item.CheckBeforeSend_ModRq(errortext)
            Next
            Return errortext 'if CheckBeforeSend_ModRq is ok => errortext = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ".Method : CheckBeforeSend_ModRq. PriceLevel: " + gIDKEYUpdating, gMyName, False)
            Call NewError("PriceLevel", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Build xml for adding a new record in QB
    ''' 
    ''' </summary>
    ''' <returns>lErrorText (as string). If empty no error.</returns>
    ''' <remarks></remarks>
    Public Function BuildXml_AddRq() As String
        ' Only child elements are written here; the enclosing PriceLevel aggregate is opened and
        ' closed outside this method. The order of the calls below is the order of the elements in
        ' the output.
        Try
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)

                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                ' A fixed percentage and per-item prices are exclusive: when
                ' PriceLevelFixedPercentage has text, no item rows and no CurrencyRef are written.
                ' Text that Decimal.Parse rejects ends in the Catch below, and its message is
                ' returned.
                If PriceLevelFixedPercentage <> "" Then
                    .CreateElement("PriceLevelFixedPercentage", .QBFormatDecimal(Decimal.Parse(PriceLevelFixedPercentage)))
                Else
                    '''''''''' ''''''' PER ITEM RET
                    'Add PriceLevelPerItemRet from the list
                    If priceLevelPerItemRetList.Count > 0 Then
                        'Sort the list based on SeqNum (ascending).
                        If gSortRecordsBySeqNum Then SortPriceLevelPerItemRetBySeqNum()
                        'For each item of the list BuildXml_AddRq. PriceLevelPerItemRet.vb
                        For Each item As PriceLevelPerItemRet In priceLevelPerItemRetList
                            ' Each item writes its own elements into gXmlBuilder after the
                            ' optional sort. With sorting on, items with SeqNum 3, -1 and 1 are
                            ' written in the order -1, 1, 3.
                            item.BuildXml_AddRq()
                        Next
                    End If
                    '''''''''' ''''''' END PER ITEM RET ''''''''''''''''''

                    If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                        .OpenAggregateOnly("CurrencyRef", "", "", "")
                        If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                        ' ListID wins over FullName: with ListID "A" and FullName "B", only ListID
                        ' is written. FullName appears only when ListID is empty.
                        If CurrencyRef_FullName <> "" And CurrencyRef_ListID = "" Then .CreateElement("FullName", CurrencyRef_FullName)
                        .EndAggregate("CurrencyRef")
                    End If
                End If
            End With
            ' An empty string tells the caller the XML was built without error.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXmlAddRq. PriceLevel: " + gIDKEYUpdating, gMyName, False)
            Call NewError("PriceLevel", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Build xml for modifying a record in QB
    ''' </summary>
    ''' <returns>lErrorText (as string). If empty no error.</returns>
    ''' <remarks></remarks>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' Same layout as BuildXml_AddRq, with ListID and EditSequence written first when
                ' present. CheckBeforeSend_ModRq is what requires both; this method does not.
                If ListID <> "" Then .CreateElement("ListID", ListID) '// Its good if we have the RecID.Otherwise we wil use Name 
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence) ' // It is good to have it.
                If Name <> "" Then .CreateElement("Name", Name)

                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                If PriceLevelFixedPercentage <> "" Then
                    .CreateElement("PriceLevelFixedPercentage", .QBFormatDecimal(Decimal.Parse(PriceLevelFixedPercentage)))
                Else
                    ''''''''''' ''''''' PER ITEM RET (Update on table perItemRet . IF We dont have Fixed or Percentag)
                    'Add PriceLevelPerItemRet from the list
                    If priceLevelPerItemRetList.Count > 0 Then
                        'Sort the list based on SeqNum (ascending).
                        If gSortRecordsBySeqNum Then SortPriceLevelPerItemRetBySeqNum()
                        'For each item of the list BuildXml_ModRq. PriceLevelPerItemRet.vb
                        For Each item As PriceLevelPerItemRet In priceLevelPerItemRetList
                            ' Items use their modify builder here, so the same list produces
                            ' different item XML for an add and for a modify.
                            item.BuildXml_ModRq()
                        Next
                    End If
                    ''''''''''' ''''''' END PER ITEM RET ''''''''''''''''''

                    If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                        .OpenAggregateOnly("CurrencyRef", "", "", "")
                        If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                        If CurrencyRef_FullName <> "" And CurrencyRef_ListID = "" Then .CreateElement("FullName", CurrencyRef_FullName)
                        .EndAggregate("CurrencyRef")
                    End If
                End If
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_ModRq. PriceLevel: " + gIDKEYUpdating, gMyName, False)
            Call NewError("PriceLevel", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Order By in a LINQ query is a stable sort, so items that share a SeqNum keep their list
    ''' order. The default of -1 puts items with no sequence number first.
    ''' </summary>
    Private Sub SortPriceLevelPerItemRetBySeqNum()
        Try
            'Sort the list based on SeqNum (ascending). 
            Dim sortedList = (From item In priceLevelPerItemRetList Order By item.SeqNum Ascending).ToList()
            ' The field is replaced with a new list rather than sorted in place. On failure, the
            ' original list and its order stay as they were.
            priceLevelPerItemRetList = sortedList
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SortPriceLevelPerItemRetBySeqNum. PriceLevel", gMyName, False)
            Call NewError("PriceLevel", "SortPriceLevelPerItemRetBySeqNum", ex.Message, "", Nothing)
        End Try
   
    End Sub
 
End Class
