''' <summary>
''' One line of an inventory adjustment: the item and the change of its quantity or value. Every
''' field is text and "" means not set.
''' </summary>
Public Class InventoryAdjustmentLineRet

    Public TxnLineID As String = ""
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public NewQuantity As String = ""
    Public QuantityDifference As String = ""
    Public NewValue As String = ""
    Public ValueDifference As String = ""

    ''' <summary>
    ''' Appends a message to BeforeSend for each missing part of the line.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            If ItemRef_ListID = "" And ItemRef_FullName = "" Then BeforeSend &= "To add an InventoryAdjustmentLine, you need to enter an item ListID or FullName."
            If NewQuantity = "" And QuantityDifference = "" And NewValue = "" And ValueDifference = "" Then BeforeSend &= "To add an InventoryAdjustmentLine, you need to enter a new quantity or value, or a difference."
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. InventoryAdjustmentLineRet: " & gIDKEYUpdating, gMyName, False)
            BeforeSend &= ex.Message
            NewError("InventoryAdjustmentLineRet", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one InventoryAdjustmentLineAdd. A line that sets a value is a value adjustment, which
    ''' may also change the quantity; otherwise it is a quantity adjustment. In each part the new
    ''' amount wins over the difference, because qbXML takes one of the two.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("InventoryAdjustmentLineAdd")
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If NewValue <> "" Or ValueDifference <> "" Then
                    .OpenAggregateOnly("ValueAdjustment")
                Else
                    .OpenAggregateOnly("QuantityAdjustment")
                End If
                If NewQuantity <> "" Then
                    .CreateElement("NewQuantity", .QBFormatDecimal(Decimal.Parse(NewQuantity)))
                ElseIf QuantityDifference <> "" Then
                    .CreateElement("QuantityDifference", .QBFormatDecimal(Decimal.Parse(QuantityDifference)))
                End If
                If NewValue <> "" Then
                    .CreateElement("NewValue", .QBFormatDecimal(Decimal.Parse(NewValue)))
                    .EndAggregate("ValueAdjustment")
                ElseIf ValueDifference <> "" Then
                    .CreateElement("ValueDifference", .QBFormatDecimal(Decimal.Parse(ValueDifference)))
                    .EndAggregate("ValueAdjustment")
                Else
                    .EndAggregate("QuantityAdjustment")
                End If
                .EndAggregate("InventoryAdjustmentLineAdd")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. InventoryAdjustmentLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("InventoryAdjustmentLineRet", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one InventoryAdjustmentLineMod. TxnLineID names the line being changed; a modify
    ''' request carries only the differences.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("InventoryAdjustmentLineMod")
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If QuantityDifference <> "" Then .CreateElement("QuantityDifference", .QBFormatDecimal(Decimal.Parse(QuantityDifference)))
                If ValueDifference <> "" Then .CreateElement("ValueDifference", .QBFormatDecimal(Decimal.Parse(ValueDifference)))
                .EndAggregate("InventoryAdjustmentLineMod")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. InventoryAdjustmentLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("InventoryAdjustmentLineRet", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
