''' <summary>
''' Holds one inventory-transfer line as plain string fields, where an empty string means "no
''' value", and moves it between a database row and request XML. SetDataFromDB fills the fields from
''' a row. CheckBeforeSend_ModRq and the two BuildXml methods then read those fields. The build
''' methods write their elements into the shared gXmlBuilder, each opening and closing its own line
''' aggregate. No method rethrows: each one catches exceptions, writes them to glog, and all but the
''' SeqNum conversion also record them through NewError under TableNameQB.
''' </summary>
Public Class TransferInventoryLineRet
    Public Const TableNameQB As String = "TransferInventoryLineRet"
    Public Const TableNameDB As String = "transferinventorylineret"
#Region ">>> T A B L E   F I E L D S   M A P   T H U   S Q L   S E R V E R"
    ''' <summary>
    ''' Every text field defaults to "" so that the build methods can test for emptiness rather than
    ''' Nothing, and skip any element whose field is empty.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public QuantityTransferred As String = ""
    Public SerialNumber As String = ""
    Public LotNumber As String = ""
    Public FromInvSiteLocRef_ListID As String = ""
    Public FromInvSiteLocRef_FullName As String = ""
    Public ToInvSiteLocRef_ListID As String = ""
    Public ToInvSiteLocRef_FullName As String = ""
    ''' <summary>
    ''' PARENT_IDKEY is loaded from the row but never written by either build method.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 marks "no sequence number"; it is the default and the value stored for a DBNull column.
    ''' </summary>
    Public SeqNum As Integer = -1
#End Region

    ''' <summary>
    ''' dr is late-bound and indexed by column name, so a missing column throws into the outer
    ''' catch. The fields assigned before that column keep their new values, and the fields after it
    ''' keep their old ones. Non-null values are converted implicitly to String on assignment.
    ''' </summary>
    Public Overloads Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnLineID")) = True Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If IsDBNull(dr("ItemRef_ListID")) = True Then ItemRef_ListID = "" Else ItemRef_ListID = dr("ItemRef_ListID")
            If IsDBNull(dr("ItemRef_FullName")) = True Then ItemRef_FullName = "" Else ItemRef_FullName = dr("ItemRef_FullName")
            If IsDBNull(dr("QuantityTransferred")) = True Then QuantityTransferred = "" Else QuantityTransferred = dr("QuantityTransferred")
            If IsDBNull(dr("SerialNumber")) = True Then SerialNumber = "" Else SerialNumber = dr("SerialNumber")
            If IsDBNull(dr("LotNumber")) = True Then LotNumber = "" Else LotNumber = dr("LotNumber")
            If IsDBNull(dr("FromInvSiteLocRef_ListID")) = True Then FromInvSiteLocRef_ListID = "" Else FromInvSiteLocRef_ListID = dr("FromInvSiteLocRef_ListID")
            If IsDBNull(dr("FromInvSiteLocRef_FullName")) = True Then FromInvSiteLocRef_FullName = "" Else FromInvSiteLocRef_FullName = dr("FromInvSiteLocRef_FullName")
            If IsDBNull(dr("ToInvSiteLocRef_ListID")) = True Then ToInvSiteLocRef_ListID = "" Else ToInvSiteLocRef_ListID = dr("ToInvSiteLocRef_ListID")
            If IsDBNull(dr("ToInvSiteLocRef_FullName")) = True Then ToInvSiteLocRef_FullName = "" Else ToInvSiteLocRef_FullName = dr("ToInvSiteLocRef_FullName")
            If IsDBNull(dr("PARENT_IDKEY")) = True Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            ' The inner Try keeps a bad SeqNum from reaching the outer catch, so it is only logged
            ' and not passed to NewError. For example, "12" becomes 12, while "12.5" makes
            ' Integer.Parse throw and leaves SeqNum at its previous value.
            Try
                If IsDBNull(dr("SeqNum")) = True Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. TransferInventoryLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' The message is appended to BeforeSend, not assigned, so text already in it from other checks
    ''' is kept. When TxnLineID is non-empty, BeforeSend is left untouched.
    ''' </summary>
    Public Overloads Sub CheckBeforeSend_ModRq(ByRef [BeforeSend] As String)
        Try
            If TxnLineID = "" Then [BeforeSend] = [BeforeSend] & "To update a TransferInventoryLine record, you have to provide a valid TxnLineID."
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. TransferInventoryLineRet", gMyName, False)
            [BeforeSend] = [BeforeSend] & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' The add request carries no TxnLineID. Each reference aggregate is emitted only if its ListID
    ''' or FullName is set.
    ''' </summary>
    Public Overloads Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("TransferInventoryLineAdd", "", "", "")
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    ' ListID wins over FullName: when both are set only ListID is written, and
                    ' FullName appears only when ListID is empty.
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If FromInvSiteLocRef_ListID <> "" Or FromInvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("FromInventorySiteLocationRef", "", "", "")
                    If FromInvSiteLocRef_ListID <> "" Then .CreateElement("ListID", FromInvSiteLocRef_ListID)
                    If FromInvSiteLocRef_FullName <> "" And FromInvSiteLocRef_ListID = "" Then .CreateElement("FullName", FromInvSiteLocRef_FullName)
                    .EndAggregate("FromInventorySiteLocationRef")
                End If
                If ToInvSiteLocRef_ListID <> "" Or ToInvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("ToInventorySiteLocationRef", "", "", "")
                    If ToInvSiteLocRef_ListID <> "" Then .CreateElement("ListID", ToInvSiteLocRef_ListID)
                    If ToInvSiteLocRef_FullName <> "" And ToInvSiteLocRef_ListID = "" Then .CreateElement("FullName", ToInvSiteLocRef_FullName)
                    .EndAggregate("ToInventorySiteLocationRef")
                End If
                ' Decimal.Parse uses the current culture. A non-numeric quantity throws, so the
                ' serial/lot elements and the closing EndAggregate call are skipped and control
                ' goes to the catch.
                If QuantityTransferred <> "" Then .CreateElement("QuantityToTransfer", .QBFormatDecimal(Decimal.Parse(QuantityTransferred)))
                ' SerialNumber and LotNumber are written as alternatives. If both are filled, only
                ' SerialNumber is sent, and LotNumber is sent only when SerialNumber is empty.
                If SerialNumber <> "" Then
                    .CreateElement("SerialNumber", SerialNumber)
                Else
                    If LotNumber <> "" Then .CreateElement("LotNumber", LotNumber)
                End If
                .EndAggregate("TransferInventoryLineAdd")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. TransferInventoryLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the modify aggregate with the same reference, quantity and serial/lot rules as
    ''' BuildXml_AddRq, preceded by the line's TxnLineID.
    ''' </summary>
    Public Overloads Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("TransferInventoryLineMod", "", "", "")
                ' An empty TxnLineID is silently omitted here; CheckBeforeSend_ModRq is the method
                ' that reports that case.
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If FromInvSiteLocRef_ListID <> "" Or FromInvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("FromInventorySiteLocationRef", "", "", "")
                    If FromInvSiteLocRef_ListID <> "" Then .CreateElement("ListID", FromInvSiteLocRef_ListID)
                    If FromInvSiteLocRef_FullName <> "" And FromInvSiteLocRef_ListID = "" Then .CreateElement("FullName", FromInvSiteLocRef_FullName)
                    .EndAggregate("FromInventorySiteLocationRef")
                End If
                If ToInvSiteLocRef_ListID <> "" Or ToInvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("ToInventorySiteLocationRef", "", "", "")
                    If ToInvSiteLocRef_ListID <> "" Then .CreateElement("ListID", ToInvSiteLocRef_ListID)
                    If ToInvSiteLocRef_FullName <> "" And ToInvSiteLocRef_ListID = "" Then .CreateElement("FullName", ToInvSiteLocRef_FullName)
                    .EndAggregate("ToInventorySiteLocationRef")
                End If
                ' As in the add request, the field QuantityTransferred is written under the
                ' element name QuantityToTransfer after decimal formatting by the builder.
                If QuantityTransferred <> "" Then .CreateElement("QuantityToTransfer", .QBFormatDecimal(Decimal.Parse(QuantityTransferred)))
                If SerialNumber <> "" Then
                    .CreateElement("SerialNumber", SerialNumber)
                Else
                    If LotNumber <> "" Then .CreateElement("LotNumber", LotNumber)
                End If
                .EndAggregate("TransferInventoryLineMod")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. TransferInventoryLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
