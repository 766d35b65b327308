''' <summary>
''' One item-group line of a credit memo with the lines QuickBooks expanded it into.
''' </summary>
Public Class CreditMemoLineGroupRet

    ''' <summary>
    ''' The group's child lines. Only BuildXml_ModRq reads this list, writing each line inside the
    ''' group aggregate in list order; BuildXml_AddRq ignores it.
    ''' </summary>
    Public creditMemoLineRetList As New List(Of CreditMemoLineRet)
    ''' <summary>
    ''' "" means absent for every string field here. Each build method tests a field against "" and
    ''' leaves that element out, so an empty field sends nothing rather than an empty element.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemGroupRef_ListID As String = ""
    Public ItemGroupRef_FullName As String = ""
    Public Desc As String = ""
    ''' <summary>
    ''' Kept as text and parsed with Decimal.Parse under the current culture only when a request is
    ''' built. A value such as "two" therefore fails the whole build at that point, not when it is
    ''' stored.
    ''' </summary>
    Public Quantity As String = ""
    Public IsPrintItemsInGroup As String = ""
    Public TotalAmount As String = ""
    Public ServiceDate As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    Public UnitOfMeasure As String = ""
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
    ''' Writes one CreditMemoLineGroupAdd aggregate. QuickBooks expands the item group into its lines itself, so
    ''' the lines are not written here. Returns "" or the exception message.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            ' Both build methods write into the shared gXmlBuilder rather than returning XML. The
            ' aggregates they open therefore nest inside whatever request the builder already has
            ' open.
            With gXmlBuilder
                .OpenAggregateOnly("CreditMemoLineGroupAdd", "", "", "")
                ' ItemGroupRef is opened only when ListID or FullName is set, and both are
                ' written, ListID first, when both are set. With neither set, the group aggregate
                ' carries no item group reference.
                If ItemGroupRef_ListID <> "" Or ItemGroupRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemGroupRef", "", "", "")
                    If ItemGroupRef_ListID <> "" Then .CreateElement("ListID", ItemGroupRef_ListID)
                    If ItemGroupRef_FullName <> "" Then .CreateElement("FullName", ItemGroupRef_FullName)
                    .EndAggregate("ItemGroupRef")
                End If
                ' A Decimal.Parse failure here jumps to Catch after CreditMemoLineGroupAdd was
                ' opened, so the builder still holds that open aggregate. The returned message is
                ' what tells the caller.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                .EndAggregate("CreditMemoLineGroupAdd")
            End With
            Return ""
        Catch ex As Exception
            ' Logs the error and records it against gIDKEYUpdating, then returns the message
            ' instead of rethrowing. A non-empty return is the caller's failure signal.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. CreditMemoLineGroupRet: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditMemoLineGroupRet", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes one CreditMemoLineGroupMod aggregate with its lines; TxnLineID "-1" adds the group.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                .OpenAggregateOnly("CreditMemoLineGroupMod", "", "", "")
                ' An empty TxnLineID writes no TxnLineID element. "-1" and existing QuickBooks
                ' line IDs are passed through unchanged.
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
                If ItemGroupRef_ListID <> "" Or ItemGroupRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemGroupRef", "", "", "")
                    If ItemGroupRef_ListID <> "" Then .CreateElement("ListID", ItemGroupRef_ListID)
                    If ItemGroupRef_FullName <> "" Then .CreateElement("FullName", ItemGroupRef_FullName)
                    .EndAggregate("ItemGroupRef")
                End If
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                ' OverrideUOMSetRef follows the same either-or rule as ItemGroupRef. Only the
                ' modify request writes it.
                If OverrideUOMSetRef_ListID <> "" Or OverrideUOMSetRef_FullName <> "" Then
                    .OpenAggregateOnly("OverrideUOMSetRef", "", "", "")
                    If OverrideUOMSetRef_ListID <> "" Then .CreateElement("ListID", OverrideUOMSetRef_ListID)
                    If OverrideUOMSetRef_FullName <> "" Then .CreateElement("FullName", OverrideUOMSetRef_FullName)
                    .EndAggregate("OverrideUOMSetRef")
                End If
                ' List order: lines QuickBooks has come first in its order, new "-1" lines after them.
                For Each line As CreditMemoLineRet In creditMemoLineRetList
                    ' Each line writes into the same gXmlBuilder, so its CreditMemoLineMod nests
                    ' inside this CreditMemoLineGroupMod.
                    Dim lineError As String = line.BuildXml_ModRq()
                    ' A line failure is returned at once without logging here, because the line's
                    ' own Catch has already logged it. CreditMemoLineGroupMod is left unclosed,
                    ' and lines after the failing one are not written.
                    If lineError <> "" Then Return lineError
                Next
                .EndAggregate("CreditMemoLineGroupMod")
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. CreditMemoLineGroupRet: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditMemoLineGroupRet", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

End Class
