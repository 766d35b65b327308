' Copies sales-tax group records from an XML response into an Oracle database.
' WalkItemSalesTaxGroupQueryRs loads the response, finds the response element and hands each
' ItemSalesTaxGroupRet element to WalkItemSalesTaxGroupRet, which builds an ItemSalesTaxGroup with
' its ItemSalesTaxRef entries and appends it to the caller's list. OraclePopulate then takes such
' a list through three passes: update or insert each group row, replace its child rows in
' itemsalestaxrefret, and replace its row in the items table. All passes share the command field
' commandOracle and the connection oConnOracle, report progress through events and stop once
' gCancel is set. An error is logged and recorded, and work goes on with the next record or group.
Partial Public Class ItemSalesTaxGroups

#Region "Oracle"
    ''' <summary>
    ''' The passes run in order over the same list: all group rows first, then child rows if
    ''' enabled, then all items rows. A cancel in any pass exits the whole method, so later passes
    ''' are skipped for every record, and commands already executed are not undone here.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _itemSalesTaxGroupList As List(Of ItemSalesTaxGroup))
        Dim Query As String = ""
        Dim SQLcmd As String = ""
        Dim SQLFields As String = ""
        Dim SQLValues As String = ""
        ' Declared Object to hold whatever ExecuteScalar returns; the Count > 0 test below
        ' compares it by late binding.
        Dim Count As Object = 0
        For Each ItemSalesTaxGroup As ItemSalesTaxGroup In _itemSalesTaxGroupList
            Try
                ' Checked before each record; Exit Sub inside the Try still runs the Finally
                ' block.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                Else
                    ' Incremented before the write, so records that later fail are counted too;
                    ' RecordEvent reports this running count against gtotalRecord.
                    gRecordSent += 1
                    SQLcmd = ""
                    RaiseEvent StatusEvent("Sending to database: ItemSalesTaxGroup")
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    ' The existence check runs only when user data fields are supported, nothing
                    ' is being appended or a refresh is writing. Count starts at 0, so when the check is skipped on the
                    ' first record, that record is inserted.
                    If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                        'check if there is a record
                        Query = "SELECT COUNT(*) FROM itemsalestaxgroup WHERE ListID = :ListID"
                        ' ListID goes in as a bind parameter, so its text is never spliced into
                        ' the SQL.
                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(Query, oConnOracle)
                        commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", ItemSalesTaxGroup.ListID))
                        Count = commandOracle.ExecuteScalar
                        commandOracle.Dispose()
                    End If
                    ' A count above zero means a row with this ListID exists and is updated; zero
                    ' leads to an INSERT.
                    If Count > 0 Then
                        SQLcmd = "UPDATE itemsalestaxgroup Set "
                        ' ODP.NET binds parameters by position unless BindByName is set, so each
                        ' Add below must follow the order in which its placeholder appears in
                        ' SQLcmd.
                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                        With commandOracle
                            .Parameters.Clear()
                            ' Only non-empty values are written, so an empty source field leaves
                            ' the stored column unchanged rather than clearing it.
                            ' Convert.ToDateTime throws on text it cannot parse, which sends the
                            ' record to the Catch block.
                            If ItemSalesTaxGroup.TimeCreated <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(ItemSalesTaxGroup.TimeCreated)))
                                SQLcmd = SQLcmd & "TimeCreated=:TimeCreated"
                            End If
                            ' Every later column starts with a comma on the assumption that an
                            ' earlier column came first; the Replace below removes the comma when
                            ' none did.
                            If ItemSalesTaxGroup.TimeModified <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(ItemSalesTaxGroup.TimeModified)))
                                SQLcmd = SQLcmd & ",TimeModified=:TimeModified"
                            End If
                            If ItemSalesTaxGroup.EditSequence <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", ItemSalesTaxGroup.EditSequence))
                                SQLcmd = SQLcmd & ",EditSequence=:EditSequence"
                            End If
                            If ItemSalesTaxGroup.Name <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", ItemSalesTaxGroup.Name))
                                SQLcmd = SQLcmd & ",Name=:Name"
                            End If
                            If ItemSalesTaxGroup.BarCodeValue <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BarCodeValue", ItemSalesTaxGroup.BarCodeValue))
                                SQLcmd = SQLcmd & ",BarCodeValue=:BarCodeValue"
                            End If
                            If ItemSalesTaxGroup.IsActive <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", ItemSalesTaxGroup.IsActive))
                                SQLcmd = SQLcmd & ",IsActive=:IsActive"
                            End If
                            If ItemSalesTaxGroup.ItemDesc <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemDesc", ItemSalesTaxGroup.ItemDesc))
                                SQLcmd = SQLcmd & ",ItemDesc=:ItemDesc"
                            End If
                            If ItemSalesTaxGroup.ExternalGUID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", ItemSalesTaxGroup.ExternalGUID))
                                SQLcmd = SQLcmd & ",ExternalGUID=:ExternalGUID"
                            End If
                            ' LSData is always written as an empty string, so the SET list has at
                            ' least one column even when every optional field is empty, as in "Set
                            ' ,LSData=:LSData".
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                            SQLcmd = SQLcmd & ",LSData=:LSData"
                            ' Example: TimeCreated empty and TimeModified set gives "UPDATE
                            ' itemsalestaxgroup Set ,TimeModified=:TimeModified,LSData=:LSData",
                            ' which becomes "Set TimeModified=:TimeModified,LSData=:LSData".
                            SQLcmd = SQLcmd.Replace("UPDATE itemsalestaxgroup Set ,", "UPDATE itemsalestaxgroup Set ")
                            ' Appended after the Replace; it always follows LSData, so its leading
                            ' comma is correct.
                            If ItemSalesTaxGroup.UserData <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", ItemSalesTaxGroup.UserData))
                                SQLcmd = SQLcmd & ",UserData=:UserData"
                            End If
                            ' Added last to match the WHERE placeholder, which is the last one in
                            ' the text. If(…, "") passes an empty string when ListID is Nothing.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(ItemSalesTaxGroup.ListID, "")))
                            SQLcmd = SQLcmd & " WHERE ListID=:ListID"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = SQLcmd
                        End With
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        ' Incremented whenever the UPDATE runs without throwing; the number of
                        ' rows it affected is not checked.
                        gRowsUpdated += 1
                    Else
                        ' These strings are shared by every record and pass, so they are cleared
                        ' before each statement is built.
                        SQLFields = ""
                        SQLValues = ""
                        SQLcmd = "INSERT INTO itemsalestaxgroup ( "

                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                        With commandOracle
                            .Parameters.Clear()
                            ' ListID is the only field without a leading comma; when it is empty,
                            ' the TrimStart below strips the comma of the first field that is
                            ' present.
                            If ItemSalesTaxGroup.ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", ItemSalesTaxGroup.ListID))
                                SQLFields = SQLFields & "ListID"
                                SQLValues = SQLValues & ":ListID"
                            End If
                            If ItemSalesTaxGroup.TimeCreated <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(ItemSalesTaxGroup.TimeCreated)))
                                SQLFields = SQLFields & ",TimeCreated"
                                SQLValues = SQLValues & ",:TimeCreated"
                            End If
                            If ItemSalesTaxGroup.TimeModified <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(ItemSalesTaxGroup.TimeModified)))
                                SQLFields = SQLFields & ",TimeModified"
                                SQLValues = SQLValues & ",:TimeModified"
                            End If
                            If ItemSalesTaxGroup.EditSequence <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", ItemSalesTaxGroup.EditSequence))
                                SQLFields = SQLFields & ",EditSequence"
                                SQLValues = SQLValues & ",:EditSequence"
                            End If
                            If ItemSalesTaxGroup.Name <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", ItemSalesTaxGroup.Name))
                                SQLFields = SQLFields & ",Name"
                                SQLValues = SQLValues & ",:Name"
                            End If
                            If ItemSalesTaxGroup.BarCodeValue <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BarCodeValue", ItemSalesTaxGroup.BarCodeValue))
                                SQLFields = SQLFields & ",BarCodeValue"
                                SQLValues = SQLValues & ",:BarCodeValue"
                            End If
                            If ItemSalesTaxGroup.IsActive <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", ItemSalesTaxGroup.IsActive))
                                SQLFields = SQLFields & ",IsActive"
                                SQLValues = SQLValues & ",:IsActive"
                            End If
                            If ItemSalesTaxGroup.ItemDesc <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemDesc", ItemSalesTaxGroup.ItemDesc))
                                SQLFields = SQLFields & ",ItemDesc"
                                SQLValues = SQLValues & ",:ItemDesc"
                            End If
                            If ItemSalesTaxGroup.ExternalGUID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", ItemSalesTaxGroup.ExternalGUID))
                                SQLFields = SQLFields & ",ExternalGUID"
                                SQLValues = SQLValues & ",:ExternalGUID"
                            End If
                            If ItemSalesTaxGroup.UserData <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", ItemSalesTaxGroup.UserData))
                                SQLFields = SQLFields & ",UserData"
                                SQLValues = SQLValues & ",:UserData"
                            End If

                            ' Example: ListID empty, Name and IsActive set gives SQLFields
                            ' ",Name,IsActive", trimmed to "Name,IsActive", and SQLValues
                            ' ":Name,:IsActive" in the same way.
                            SQLcmd = SQLcmd & SQLFields.TrimStart(","c) & " ) VALUES ( " & SQLValues.TrimStart(","c) & " )"

                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = SQLcmd
                        End With
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        ' Counts INSERTs that ran without throwing.
                        gRowsAdded += 1
                    End If
                End If
            Catch ex As Exception
                ' The log line carries the ListID and the SQL text but not the parameter values;
                ' after logging, the loop moves on to the next record.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" + ItemSalesTaxGroup.ListID + ". " + SQLcmd + " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
            Finally
                ' Covers the exception path, where the Dispose after the Execute call was not
                ' reached.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
            End Try
        Next


        ' When the flag is off, itemsalestaxrefret is not touched at all, not even by the deletes.
        If gSupportSubTablesPopulate = True Then
            For Each ItemSalesTaxGroup As ItemSalesTaxGroup In _itemSalesTaxGroupList
                If ItemSalesTaxGroup.itemSalesTaxRefRetList.Count > 0 Then
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        Else
                            ' Existing child rows for this group are removed before the inserts,
                            ' so running the same data again does not duplicate them. Groups with
                            ' no ItemSalesTaxRef entries get only the delete, so their old child
                            ' rows are removed.
                            DeleteChildRecordFromDB("itemsalestaxrefret", ItemSalesTaxGroup.ListID)
                            RaiseEvent StatusEvent("Sending to database: ItemSalesTaxRef")

                            ' Counter and Total are per group, so RecordEvent restarts at 1 for
                            ' each group, unlike gRecordSent in the first pass.
                            Dim Counter As Long = 0
                            Dim Total As Long = ItemSalesTaxGroup.itemSalesTaxRefRetList.Count
                            For Each ItemSalesTaxRefRet As ItemSalesTaxRefRet In ItemSalesTaxGroup.itemSalesTaxRefRetList
                                Counter += 1
                                RaiseEvent RecordEvent(Counter, Total)
                                SQLFields = ""
                                SQLValues = ""
                                SQLcmd = "INSERT INTO itemsalestaxrefret ( "

                                commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' Same leading-comma and TrimStart scheme as the group INSERT.
                                    If ItemSalesTaxRefRet.ItemSalesTaxRef_ListID <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_ListID", ItemSalesTaxRefRet.ItemSalesTaxRef_ListID))
                                        SQLFields = SQLFields & "ItemSalesTaxRef_ListID"
                                        SQLValues = SQLValues & ":ItemSalesTaxRef_ListID"
                                    End If
                                    If ItemSalesTaxRefRet.ItemSalesTaxRef_FullName <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_FullName", ItemSalesTaxRefRet.ItemSalesTaxRef_FullName))
                                        SQLFields = SQLFields & ",ItemSalesTaxRef_FullName"
                                        SQLValues = SQLValues & ",:ItemSalesTaxRef_FullName"
                                    End If

                                    If ItemSalesTaxRefRet.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", ItemSalesTaxRefRet.PARENT_IDKEY))
                                        SQLFields = SQLFields & ",PARENT_IDKEY"
                                        SQLValues = SQLValues & ",:PARENT_IDKEY"
                                    End If
                                    ' -1 marks an unset sequence number; entries built by
                                    ' WalkItemSalesTaxGroupRet get 1 or more, so they always
                                    ' include SeqNum. The value is bound as text.
                                    If ItemSalesTaxRefRet.SeqNum <> -1 Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", ItemSalesTaxRefRet.SeqNum.ToString))
                                        SQLFields = SQLFields & ",SeqNum"
                                        SQLValues = SQLValues & ",:SeqNum"
                                    End If

                                    ' Example: both ref fields empty gives SQLFields
                                    ' ",PARENT_IDKEY,SeqNum", trimmed to "PARENT_IDKEY,SeqNum".
                                    SQLcmd = SQLcmd & SQLFields.TrimStart(","c) & " ) VALUES ( " & SQLValues.TrimStart(","c) & " )"

                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = SQLcmd
                                End With
                                ' No row counter is incremented for child rows.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()
                            Next
                        End If
                    Catch ex As Exception
                        ' A failure ends the remaining child inserts of this group only; rows
                        ' already inserted after the delete stay, and the next group is processed.
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" + ItemSalesTaxGroup.ListID + ". " + SQLcmd + " " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    Finally
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    End Try
                Else
                    DeleteChildRecordFromDB("itemsalestaxrefret", ItemSalesTaxGroup.ListID)
                End If
            Next
        End If

        ' This pass runs whatever gSupportSubTablesPopulate is, stopping only on cancel.
        For Each ItemSalesTaxGroup As ItemSalesTaxGroup In _itemSalesTaxGroupList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                Else
                    ' Removes the items row for this ListID before the insert, so repeated runs
                    ' replace the row rather than adding another one.
                    DeleteListRecordFromDB("items", ItemSalesTaxGroup.ListID, False)

                    SQLFields = ""
                    SQLValues = ""
                    SQLcmd = "INSERT INTO items ( "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If ItemSalesTaxGroup.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", ItemSalesTaxGroup.ListID))
                            SQLFields = SQLFields & "ListID"
                            SQLValues = SQLValues & ":ListID"
                        End If

                        ' The group's Name is stored in the items column FullName.
                        If ItemSalesTaxGroup.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", ItemSalesTaxGroup.Name))
                            SQLFields = SQLFields & ",FullName"
                            SQLValues = SQLValues & ",:FullName"
                        End If

                        ' TableName is always included, so the field list is never empty. Example:
                        ' ListID and Name both empty gives ",TableName", trimmed to "TableName".
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TableName", TableNameDB))
                        SQLFields = SQLFields & ",TableName"
                        SQLValues = SQLValues & ",:TableName"

                        If ItemSalesTaxGroup.BarCodeValue <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BarCodeValue", ItemSalesTaxGroup.BarCodeValue))
                            SQLFields = SQLFields & ",BarCodeValue"
                            SQLValues = SQLValues & ",:BarCodeValue"
                        End If
                        If ItemSalesTaxGroup.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", ItemSalesTaxGroup.ExternalGUID))
                            SQLFields = SQLFields & ",ExternalGUID"
                            SQLValues = SQLValues & ",:ExternalGUID"
                        End If

                        SQLcmd = SQLcmd & SQLFields.TrimStart(","c) & " ) VALUES ( " & SQLValues.TrimStart(","c) & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLcmd
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                End If
            Catch ex As Exception
                ' Same handling as the first pass: log the ListID and SQL, record the error, and
                ' continue with the next group.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" + ItemSalesTaxGroup.ListID + ". " + SQLcmd + " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            Finally
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
            End Try
        Next

    End Sub
#End Region

    ''' <summary>
    ''' Parses a response into the caller's list and writes nothing to the database. A non-empty
    ''' _Response is used instead of gResponse; _AddRs takes precedence over _ModRs, and with
    ''' neither set the QueryRs element is sought.
    ''' </summary>
    Private Sub WalkItemSalesTaxGroupQueryRs(ByVal _itemSalesTaxGroupList As List(Of ItemSalesTaxGroup), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        If gCancel = True Then
            Exit Sub
        End If
        Try
            Dim doc As New Xml.XmlDocument

            If _Response <> "" Then
                doc.LoadXml(_Response)
            Else
                doc.LoadXml(gResponse)
            End If

            Dim nodeList As Xml.XmlNodeList
            If _AddRs = True Then
                nodeList = doc.GetElementsByTagName("ItemSalesTaxGroupAddRs")
            ElseIf _ModRs = True Then
                nodeList = doc.GetElementsByTagName("ItemSalesTaxGroupModRs")
            Else
                nodeList = doc.GetElementsByTagName("ItemSalesTaxGroupQueryRs")
            End If
            ' Only the first matching response element is used; with none, the method returns and
            ' the list is unchanged.
            If nodeList.Count > 0 Then
                ' gResponseNode is shared state and keeps this element after the method returns.
                gResponseNode = nodeList.Item(0)
                ' Proceeds only for a non-negative status code; text that Convert.ToInt32 cannot
                ' parse throws and is caught below.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' A path starting with "//" is evaluated from the document root, so this finds
                    ' ItemSalesTaxGroupRet elements anywhere in the document, not only under
                    ' gResponseNode.
                    Dim List As Xml.XmlNodeList = gResponseNode.SelectNodes("//ItemSalesTaxGroupRet")
                    Dim Counter As Integer
                    For Counter = 0 To List.Count - 1
                        ' A cancel between elements leaves the groups already added in the list.
                        If gCancel = True Then
                            Exit Sub
                        End If
                        Dim Node As Xml.XmlNode = List.Item(Counter)

                        ' Each element is handled on its own; WalkItemSalesTaxGroupRet catches its
                        ' own errors, so one bad element does not stop the rest.
                        WalkItemSalesTaxGroupRet(Node, _itemSalesTaxGroupList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ItemSalesTaxGroup Table." + ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemSalesTaxGroupQueryRs", ex.Message, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one ItemSalesTaxGroup from the element's direct children; any child element that is
    ''' missing leaves that property at the object's default. The group reaches the list only if
    ''' every step succeeds.
    ''' </summary>
    Public Sub WalkItemSalesTaxGroupRet(ByVal ItemSalesTaxGroupRet As Xml.XmlNode, ByRef _itemSalesTaxGroupList As List(Of ItemSalesTaxGroup))
        Dim NodeEL As Xml.XmlNode
        Dim NodeL As Xml.XmlNodeList
        Try
            If gCancel = True Then
                Exit Sub
            End If
            If ItemSalesTaxGroupRet Is Nothing Then
                Exit Sub
            End If
            Dim _ItemSalesTaxGroup As New ItemSalesTaxGroup
            With _ItemSalesTaxGroup
                ' Each value is the child element's InnerText, taken as a string with no
                ' conversion; the dates are only converted later by OraclePopulate.
                If Not ItemSalesTaxGroupRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = ItemSalesTaxGroupRet.SelectSingleNode("./ListID").InnerText
                End If
                If Not ItemSalesTaxGroupRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    .TimeCreated = ItemSalesTaxGroupRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If Not ItemSalesTaxGroupRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = ItemSalesTaxGroupRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If Not ItemSalesTaxGroupRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = ItemSalesTaxGroupRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If Not ItemSalesTaxGroupRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = ItemSalesTaxGroupRet.SelectSingleNode("./Name").InnerText
                End If
                If Not ItemSalesTaxGroupRet.SelectSingleNode("./BarCodeValue") Is Nothing Then
                    .BarCodeValue = ItemSalesTaxGroupRet.SelectSingleNode("./BarCodeValue").InnerText
                End If
                If Not ItemSalesTaxGroupRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = ItemSalesTaxGroupRet.SelectSingleNode("./IsActive").InnerText
                End If
                If Not ItemSalesTaxGroupRet.SelectSingleNode("./ItemDesc") Is Nothing Then
                    .ItemDesc = ItemSalesTaxGroupRet.SelectSingleNode("./ItemDesc").InnerText
                End If
                If Not ItemSalesTaxGroupRet.SelectSingleNode("./ExternalGUID") Is Nothing Then
                    .ExternalGUID = ItemSalesTaxGroupRet.SelectSingleNode("./ExternalGUID").InnerText
                End If

                ' The "./" path takes only direct ItemSalesTaxRef children of this element, in
                ' document order.
                NodeL = ItemSalesTaxGroupRet.SelectNodes("./ItemSalesTaxRef")
                If Not NodeL Is Nothing Then
                    Dim NodeCounter As Integer = 0
                    Dim ItemSalesTaxRefRet As New ItemSalesTaxRefRet
                    For NodeCounter = 0 To NodeL.Count - 1
                        ' A new instance per node keeps each list entry a separate object; the
                        ' instance created before the loop is replaced at once.
                        ItemSalesTaxRefRet = New ItemSalesTaxRefRet
                        NodeEL = NodeL.Item(NodeCounter)
                        With ItemSalesTaxRefRet
                            If Not NodeEL.SelectSingleNode("./ListID") Is Nothing Then
                                .ItemSalesTaxRef_ListID = NodeEL.SelectSingleNode("./ListID").InnerText
                            End If
                            If Not NodeEL.SelectSingleNode("./FullName") Is Nothing Then
                                .ItemSalesTaxRef_FullName = NodeEL.SelectSingleNode("./FullName").InnerText
                            End If
                        End With

                        ' Links the entry to its group through the ListID read above; this is the
                        ' PARENT_IDKEY value OraclePopulate writes to itemsalestaxrefret.
                        ItemSalesTaxRefRet.PARENT_IDKEY = _ItemSalesTaxGroup.ListID
                        ' 1-based position in document order: the first ItemSalesTaxRef gets 1 and
                        ' the third gets 3, so these values never equal the -1 that OraclePopulate
                        ' skips.
                        ItemSalesTaxRefRet.SeqNum = NodeCounter + 1
                        .itemSalesTaxRefRetList.Add(ItemSalesTaxRefRet)

                    Next
                End If
                .Operation = "update"
            End With 'With _ItemSalesTaxGroup
            ' Reached only after every field is read; an exception earlier drops this group and
            ' records the error instead.
            _itemSalesTaxGroupList.Add(_ItemSalesTaxGroup)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gAppName, False)
            NewError(TableNameQB, "WalkItemSalesTaxGroupRet", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Handler signatures for the class's events: CancelEvent takes no arguments, ErrorEvent and
    ''' StatusEvent take a message text, and RecordEvent takes a count sent and a total.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ErrorEventEventHandler(ByVal _Message As String)
    ''' <summary>
    ''' In the child pass of OraclePopulate, Counter and Total are Long and are passed to these
    ''' Integer parameters.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)

End Class
