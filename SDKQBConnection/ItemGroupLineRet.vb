''' <summary>
''' One item group line: in a transaction it holds the item lines of the group, and in an item
''' group record (ItemGroup) it names one item of the group. Every field is text and "" means not set.
''' </summary>
Public Class ItemGroupLineRet

    ''' <summary>
    ''' Neither build method of this class reads this list, so the lines held here are not written
    ''' by BuildXml_AddRq or BuildXml_ModRq.
    ''' </summary>
    Public itemLineRetList As New List(Of ItemLineRet)
    Public TxnLineID As String = ""
    ''' <summary>
    ''' Of the fields below, the build methods read only ItemRef_ListID, ItemRef_FullName, Quantity
    ''' and UnitOfMeasure; the others are carried but never written to XML here.
    ''' </summary>
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public ItemGroupRef_ListID As String = ""
    Public ItemGroupRef_FullName As String = ""
    Public Desc As String = ""
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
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
    ''' <summary>
    ''' PARENT_IDKEY is carried here but not read by either build method.
    ''' </summary>
    Public CustomField15 As String = ""
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' SeqNum is the one non-text field, and -1 plays the part that "" plays for the strings.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Writes one ItemGroupLine of an item group add request.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("ItemGroupLine")
                ' ItemRef is opened only when at least one of its two fields is set; with ListID
                ' "" and FullName "Kit A" it holds just a FullName element.
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                ' Decimal.Parse reads Quantity in the current culture and throws on text such as
                ' "two"; the Catch then skips UnitOfMeasure and the closing EndAggregate.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                .EndAggregate("ItemGroupLine")
            End With
        Catch ex As Exception
            ' The error is logged with the record key being updated and recorded through NewError,
            ' and is not rethrown, so the caller carries on.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ItemGroupLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemGroupLineRet", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one ItemGroupLine of an item group modify request, which lists the same elements.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        ' Every step matches BuildXml_AddRq, so both methods write the same XML for the same field
        ' values.
        Try
            With gXmlBuilder
                .OpenAggregateOnly("ItemGroupLine")
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                .EndAggregate("ItemGroupLine")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemGroupLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemGroupLineRet", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
