''' <summary>
''' One item-group line of a sales order with the lines QuickBooks expanded it into.
''' </summary>
Public Class SalesOrderLineGroupRet

    ''' <summary>
    ''' Filled by the caller, not by SetDataFromDB; BuildXml_ModRq walks it in list order, while
    ''' BuildXml_AddRq never reads it.
    ''' </summary>
    Public salesOrderLineRetList As New List(Of SalesOrderLineRet)
    ''' <summary>
    ''' When empty, no TxnLineID element is written on modify; any other value is sent as it stands,
    ''' so "-1" reaches QuickBooks unchanged.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemGroupRef_ListID As String = ""
    Public ItemGroupRef_FullName As String = ""
    Public Desc As String = ""
    ''' <summary>
    ''' Kept as text and parsed only when XML is built; a value such as "abc" makes Decimal.Parse
    ''' throw there, not at load.
    ''' </summary>
    Public Quantity As String = ""
    Public IsPrintItemsInGroup As String = ""
    Public TotalAmount As String = ""
    Public CustomField1 As String = ""
    Public CustomField2 As String = ""
    Public CustomField3 As String = ""
    Public CustomField4 As String = ""
    Public CustomField5 As String = ""
    Public CustomField6 As String = ""
    Public CustomField7 As String = ""
    Public CustomField8 As String = ""
    Public CustomField9 As String = ""
    Public CustomField10 As String = ""
    Public CustomField11 As String = ""
    Public CustomField12 As String = ""
    Public CustomField13 As String = ""
    Public CustomField14 As String = ""
    Public CustomField15 As String = ""
    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Copies one salesorderlinegroupret row. DBNull becomes "" (SeqNum -1); a failure is logged.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' Every column is read by name through late binding on dr, so the row must carry each
        ' column below; the first missing one throws, and every later field keeps its earlier
        ' value.
        Try
            ' A non-null value is converted to String by Visual Basic's implicit conversion, so a
            ' numeric column arrives as its text form.
            If IsDBNull(dr("TxnLineID")) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If IsDBNull(dr("ItemGroupRef_ListID")) Then ItemGroupRef_ListID = "" Else ItemGroupRef_ListID = dr("ItemGroupRef_ListID")
            If IsDBNull(dr("ItemGroupRef_FullName")) Then ItemGroupRef_FullName = "" Else ItemGroupRef_FullName = dr("ItemGroupRef_FullName")
            ' The description column name depends on the database type: MySQL and Oracle read
            ' Description, and every other type reads Desc, the same split SalesOrderLineRet uses.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.MySQL, Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case Else
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
            End Select
            If IsDBNull(dr("Quantity")) Then Quantity = "" Else Quantity = dr("Quantity")
            If IsDBNull(dr("IsPrintItemsInGroup")) Then IsPrintItemsInGroup = "" Else IsPrintItemsInGroup = dr("IsPrintItemsInGroup")
            If IsDBNull(dr("TotalAmount")) Then TotalAmount = "" Else TotalAmount = dr("TotalAmount")
            If IsDBNull(dr("CustomField1")) Then CustomField1 = "" Else CustomField1 = dr("CustomField1")
            If IsDBNull(dr("CustomField2")) Then CustomField2 = "" Else CustomField2 = dr("CustomField2")
            If IsDBNull(dr("CustomField3")) Then CustomField3 = "" Else CustomField3 = dr("CustomField3")
            If IsDBNull(dr("CustomField4")) Then CustomField4 = "" Else CustomField4 = dr("CustomField4")
            If IsDBNull(dr("CustomField5")) Then CustomField5 = "" Else CustomField5 = dr("CustomField5")
            If IsDBNull(dr("CustomField6")) Then CustomField6 = "" Else CustomField6 = dr("CustomField6")
            If IsDBNull(dr("CustomField7")) Then CustomField7 = "" Else CustomField7 = dr("CustomField7")
            If IsDBNull(dr("CustomField8")) Then CustomField8 = "" Else CustomField8 = dr("CustomField8")
            If IsDBNull(dr("CustomField9")) Then CustomField9 = "" Else CustomField9 = dr("CustomField9")
            If IsDBNull(dr("CustomField10")) Then CustomField10 = "" Else CustomField10 = dr("CustomField10")
            If IsDBNull(dr("CustomField11")) Then CustomField11 = "" Else CustomField11 = dr("CustomField11")
            If IsDBNull(dr("CustomField12")) Then CustomField12 = "" Else CustomField12 = dr("CustomField12")
            If IsDBNull(dr("CustomField13")) Then CustomField13 = "" Else CustomField13 = dr("CustomField13")
            If IsDBNull(dr("CustomField14")) Then CustomField14 = "" Else CustomField14 = dr("CustomField14")
            If IsDBNull(dr("CustomField15")) Then CustomField15 = "" Else CustomField15 = dr("CustomField15")
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            If IsDBNull(dr("GroupPARENT_IDKEY")) Then GroupPARENT_IDKEY = "" Else GroupPARENT_IDKEY = dr("GroupPARENT_IDKEY")
            ' SeqNum is read last, so if Integer.Parse throws on text such as "x", all other
            ' fields are already set and SeqNum keeps its prior value, -1 for a fresh object.
            If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
        Catch ex As Exception
            ' The exception ends here after logging and NewError; the Sub returns normally, so the
            ' caller cannot tell a partly filled object from a complete one.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesOrderLineGroupRet", gMyName, False)
            NewError("SalesOrderLineGroupRet", "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one SalesOrderLineGroupAdd aggregate. QuickBooks expands the item group into its lines itself, so
    ''' the lines are not written here. Returns "" or the exception message.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' Everything is appended to the shared gXmlBuilder inside whatever request the
                ' caller has open, so this has to run between the caller's opening and closing of
                ' that request.
                .OpenAggregateOnly("SalesOrderLineGroupAdd", "", "", "")
                ' The ItemGroupRef aggregate is written only when ListID or FullName is set; when
                ' both are set, both are sent, ListID first.
                If ItemGroupRef_ListID <> "" Or ItemGroupRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemGroupRef", "", "", "")
                    If ItemGroupRef_ListID <> "" Then .CreateElement("ListID", ItemGroupRef_ListID)
                    If ItemGroupRef_FullName <> "" Then .CreateElement("FullName", ItemGroupRef_FullName)
                    .EndAggregate("ItemGroupRef")
                End If
                ' Besides the group reference, Quantity is the only value sent; Desc, TotalAmount
                ' and the custom fields are not written. A Quantity that does not parse throws
                ' into the Catch below.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                .EndAggregate("SalesOrderLineGroupAdd")
            End With
            Return ""
        Catch ex As Exception
            ' gIDKEYUpdating is read at the moment of failure to tag both the log entry and the
            ' error record.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. SalesOrderLineGroupRet: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesOrderLineGroupRet", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes one SalesOrderLineGroupMod aggregate with its lines; TxnLineID "-1" adds the group.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' The order of TxnLineID, ItemGroupRef, Quantity and then the lines follows the
                ' element sequence the qbXML schema fixes for this aggregate, so these calls
                ' should not be reordered.
                .OpenAggregateOnly("SalesOrderLineGroupMod", "", "", "")
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
                If ItemGroupRef_ListID <> "" Or ItemGroupRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemGroupRef", "", "", "")
                    If ItemGroupRef_ListID <> "" Then .CreateElement("ListID", ItemGroupRef_ListID)
                    If ItemGroupRef_FullName <> "" Then .CreateElement("FullName", ItemGroupRef_FullName)
                    .EndAggregate("ItemGroupRef")
                End If
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                ' List order: lines QuickBooks has come first in its order, new "-1" lines after them.
                For Each line As SalesOrderLineRet In salesOrderLineRetList
                    ' Each line writes its own SalesOrderLineMod nested inside this aggregate,
                    ' whether it already exists or carries TxnLineID "-1".
                    Dim lineError As String = line.BuildXml_ModRq()
                    ' The first failing line ends the build: its message is returned unchanged,
                    ' and neither the later lines nor this aggregate's closing tag are written.
                    If lineError <> "" Then Return lineError
                Next
                .EndAggregate("SalesOrderLineGroupMod")
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesOrderLineGroupRet: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesOrderLineGroupRet", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

End Class
