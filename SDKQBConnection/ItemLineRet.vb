''' <summary>
''' One item line of a bill, check, credit card charge or credit, item receipt or vendor credit,
''' or one line inside an item group line. Every field is text and "" means not set.
''' </summary>
Public Class ItemLineRet

    ''' <summary>
    ''' TxnLineID is written only by BuildXml_ModRq, and CheckBeforeSend_ModRq reports it when
    ''' empty; BuildXml_AddRq leaves it out.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public SalesRepRef_ListID As String = ""
    Public SalesRepRef_FullName As String = ""
    ''' <summary>
    ''' The InvSiteRef and InvSiteLocRef fields become the InventorySiteRef and
    ''' InventorySiteLocationRef elements in both build methods.
    ''' </summary>
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    Public SerialNumber As String = ""
    Public LotNumber As String = ""
    Public Desc As String = ""
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    ''' <summary>
    ''' OverrideUOMSetRef is written only by BuildXml_ModRq; BuildXml_AddRq does not read these two
    ''' fields.
    ''' </summary>
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    Public Cost As String = ""
    Public Amount As String = ""
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public BillableStatus As String = ""
    ''' <summary>
    ''' The linked transaction fields are written only by BuildXml_AddRq, and LinkedTxnLineID only
    ''' when LinkedTxnID is also set.
    ''' </summary>
    Public LinkedTxnID As String = ""
    Public LinkedTxnLineID As String = ""
    ''' <summary>
    ''' The fifteen custom fields are loaded by SetDataFromDB, but neither build method writes them.
    ''' </summary>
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
    ''' <summary>
    ''' PARENT_IDKEY and GroupPARENT_IDKEY are loaded from the database row and never written to XML
    ''' by this class.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number, both as the starting value and when the SeqNum column is null.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' dr is indexed by column name through late binding, so any row object with a string indexer
    ''' works, and each non-null value is converted to String on assignment. A column missing from
    ''' the row throws, and the Catch leaves the fields before it updated and the fields after it
    ''' with their old values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' Each column follows the same rule: DBNull becomes "" and anything else is stored as
            ' its text, so afterwards a null and an empty string look the same.
            If IsDBNull(dr("TxnLineID")) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If IsDBNull(dr("ItemRef_ListID")) Then ItemRef_ListID = "" Else ItemRef_ListID = dr("ItemRef_ListID")
            If IsDBNull(dr("ItemRef_FullName")) Then ItemRef_FullName = "" Else ItemRef_FullName = dr("ItemRef_FullName")
            If IsDBNull(dr("SalesRepRef_ListID")) Then SalesRepRef_ListID = "" Else SalesRepRef_ListID = dr("SalesRepRef_ListID")
            If IsDBNull(dr("SalesRepRef_FullName")) Then SalesRepRef_FullName = "" Else SalesRepRef_FullName = dr("SalesRepRef_FullName")
            If IsDBNull(dr("InvSiteRef_ListID")) Then InvSiteRef_ListID = "" Else InvSiteRef_ListID = dr("InvSiteRef_ListID")
            If IsDBNull(dr("InvSiteRef_FullName")) Then InvSiteRef_FullName = "" Else InvSiteRef_FullName = dr("InvSiteRef_FullName")
            If IsDBNull(dr("InvSiteLocRef_ListID")) Then InvSiteLocRef_ListID = "" Else InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            If IsDBNull(dr("InvSiteLocRef_FullName")) Then InvSiteLocRef_FullName = "" Else InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            If IsDBNull(dr("SerialNumber")) Then SerialNumber = "" Else SerialNumber = dr("SerialNumber")
            If IsDBNull(dr("LotNumber")) Then LotNumber = "" Else LotNumber = dr("LotNumber")
            ' The description column is Desc on Access, SQL Server and Azure, and Description on MySQL
            ' and Oracle, as the table writers name it.
            Select Case gDatabaseSchema.DbType
                ' Only MySQL and Oracle read Description; every other DbType falls to Case Else
                ' and reads Desc.
                Case Enumerations.DatabaseType.MySQL, Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case Else
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
            End Select
            ' Quantity, Cost and Amount are kept as text here and are parsed to Decimal only when
            ' a build method writes them.
            If IsDBNull(dr("Quantity")) Then Quantity = "" Else Quantity = dr("Quantity")
            If IsDBNull(dr("UnitOfMeasure")) Then UnitOfMeasure = "" Else UnitOfMeasure = dr("UnitOfMeasure")
            If IsDBNull(dr("OverrideUOMSetRef_ListID")) Then OverrideUOMSetRef_ListID = "" Else OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            If IsDBNull(dr("OverrideUOMSetRef_FullName")) Then OverrideUOMSetRef_FullName = "" Else OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            If IsDBNull(dr("Cost")) Then Cost = "" Else Cost = dr("Cost")
            If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
            If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("BillableStatus")) Then BillableStatus = "" Else BillableStatus = dr("BillableStatus")
            If IsDBNull(dr("LinkedTxnID")) Then LinkedTxnID = "" Else LinkedTxnID = dr("LinkedTxnID")
            If IsDBNull(dr("LinkedTxnLineID")) Then LinkedTxnLineID = "" Else LinkedTxnLineID = dr("LinkedTxnLineID")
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
            ' SeqNum goes through Integer.Parse, so a value whose text is "3" gives 3, while text
            ' such as "3.5" throws and leaves SeqNum as it was; every other field has been set by
            ' then.
            If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
        Catch ex As Exception
            ' The failure is logged with the record key being updated and recorded through
            ' NewError; it is not rethrown.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemLineRet", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Appends a message to BeforeSend when the line cannot be sent in a modify request.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            ' BeforeSend is appended to and never cleared, with no separator, so two lines that
            ' both lack a TxnLineID put the same sentence into it twice, back to back.
            If TxnLineID = "" Then BeforeSend &= "To update an ItemLine, you need to enter its TxnLineID."
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. ItemLineRet: " & gIDKEYUpdating, gMyName, False)
            ' The exception text is appended too, so a failure here shows up in BeforeSend as well
            ' as in the log.
            BeforeSend &= ex.Message
            NewError("ItemLineRet", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one ItemLineAdd into the shared gXmlBuilder, inside the request the parent has opened.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        ' Any exception inside the With block, from a parse or from gXmlBuilder, is handled by the
        ' Catch below.
        Try
            With gXmlBuilder
                ' Elements are written in the order of the statements below, so moving a block
                ' changes their order inside ItemLineAdd.
                .OpenAggregateOnly("ItemLineAdd")
                ' A reference aggregate is opened only when its ListID or FullName is set, and it
                ' holds just the parts that are set; with ListID "" and FullName "Widget" the
                ' result is an ItemRef with one FullName element. The same rule applies to every
                ' Ref block below.
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteRef")
                    If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                    If InvSiteRef_FullName <> "" Then .CreateElement("FullName", InvSiteRef_FullName)
                    .EndAggregate("InventorySiteRef")
                End If
                ' The site location reference is checked on its own, so it is written even when no
                ' InventorySiteRef is.
                If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteLocationRef")
                    If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                    If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                    .EndAggregate("InventorySiteLocationRef")
                End If
                ' A line carries a serial number or a lot number, never both.
                If SerialNumber <> "" Then
                    ' When both are set, only SerialNumber is written and LotNumber is dropped
                    ' without notice; "S1" and "L1" give only SerialNumber "S1".
                    .CreateElement("SerialNumber", SerialNumber)
                ElseIf LotNumber <> "" Then
                    .CreateElement("LotNumber", LotNumber)
                End If
                ' Desc is written as stored; SetDataFromDB filled it from the Desc or the
                ' Description column, depending on the database type.
                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' A value that Decimal.Parse rejects in the current culture, such as "two", throws
                ' here; the Catch then skips every later element and the closing EndAggregate.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                ' Cost alone goes through QBFormatPrice; Quantity and Amount go through
                ' QBFormatDecimal.
                If Cost <> "" Then .CreateElement("Cost", .QBFormatPrice(Decimal.Parse(Cost)))
                ' Amount is not derived from Quantity and Cost; each is written as stored, so an
                ' Amount of "10" goes out even with Quantity "2" and Cost "3".
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Amount)))
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' BillableStatus is sent as stored, with no check of its text.
                If BillableStatus <> "" Then .CreateElement("BillableStatus", BillableStatus)
                ' LinkedTxnID and LinkedTxnLineID name the purchase order line this line receives.
                If LinkedTxnID <> "" Then
                    ' LinkedTxnLineID alone is ignored: with LinkedTxnID "" and LinkedTxnLineID
                    ' "5", no LinkToTxn element is written.
                    .OpenAggregateOnly("LinkToTxn")
                    .CreateElement("TxnID", LinkedTxnID)
                    If LinkedTxnLineID <> "" Then .CreateElement("TxnLineID", LinkedTxnLineID)
                    .EndAggregate("LinkToTxn")
                End If
                ' SalesRepRef is written last, after LinkToTxn, although SetDataFromDB loads it
                ' right after ItemRef.
                If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepRef")
                    If SalesRepRef_ListID <> "" Then .CreateElement("ListID", SalesRepRef_ListID)
                    If SalesRepRef_FullName <> "" Then .CreateElement("FullName", SalesRepRef_FullName)
                    .EndAggregate("SalesRepRef")
                End If
                ' Closes only ItemLineAdd; the enclosing request element belongs to the caller.
                .EndAggregate("ItemLineAdd")
            End With
        Catch ex As Exception
            ' Recorded the same way as in SetDataFromDB, without rethrowing.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ItemLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemLineRet", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one ItemLineMod. TxnLineID names the line being changed.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                ' The order of elements is the same as in BuildXml_AddRq, except that TxnLineID
                ' comes first, OverrideUOMSetRef follows UnitOfMeasure and LinkToTxn is never
                ' written.
                .OpenAggregateOnly("ItemLineMod")
                ' An empty TxnLineID is left out rather than stopped here; CheckBeforeSend_ModRq
                ' is the method that reports that case.
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteRef")
                    If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                    If InvSiteRef_FullName <> "" Then .CreateElement("FullName", InvSiteRef_FullName)
                    .EndAggregate("InventorySiteRef")
                End If
                If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteLocationRef")
                    If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                    If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                    .EndAggregate("InventorySiteLocationRef")
                End If
                ' A line carries a serial number or a lot number, never both.
                If SerialNumber <> "" Then
                    .CreateElement("SerialNumber", SerialNumber)
                ElseIf LotNumber <> "" Then
                    .CreateElement("LotNumber", LotNumber)
                End If
                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' Parse failures here behave as in BuildXml_AddRq: the rest of the line and the
                ' closing EndAggregate are skipped.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                If OverrideUOMSetRef_ListID <> "" Or OverrideUOMSetRef_FullName <> "" Then
                    ' OverrideUOMSetRef follows the same rule as the other references and is
                    ' opened only when one of its two fields is set.
                    .OpenAggregateOnly("OverrideUOMSetRef")
                    If OverrideUOMSetRef_ListID <> "" Then .CreateElement("ListID", OverrideUOMSetRef_ListID)
                    If OverrideUOMSetRef_FullName <> "" Then .CreateElement("FullName", OverrideUOMSetRef_FullName)
                    .EndAggregate("OverrideUOMSetRef")
                End If
                If Cost <> "" Then .CreateElement("Cost", .QBFormatPrice(Decimal.Parse(Cost)))
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Amount)))
                ' CustomerRef, ClassRef and SalesTaxCodeRef are written in the same order as in
                ' BuildXml_AddRq.
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' LinkedTxnID and LinkedTxnLineID are not read in this method, so a modify request
                ' carries no link to another transaction.
                If BillableStatus <> "" Then .CreateElement("BillableStatus", BillableStatus)
                If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepRef")
                    If SalesRepRef_ListID <> "" Then .CreateElement("ListID", SalesRepRef_ListID)
                    If SalesRepRef_FullName <> "" Then .CreateElement("FullName", SalesRepRef_FullName)
                    .EndAggregate("SalesRepRef")
                End If
                ' Closes ItemLineMod; the caller owns the surrounding modify request.
                .EndAggregate("ItemLineMod")
            End With
        Catch ex As Exception
            ' Logged and recorded as in the other methods, without rethrowing.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemLineRet", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
