''' <summary>
''' Holds one per-item price-level row as strings, loads it from a database row, checks it and
''' writes it as a PriceLevelPerItem XML aggregate. SetDataFromDB fills the fields, and a
''' CheckBeforeSend method reports missing values through its ByRef string. The matching BuildXml
''' method then appends elements to the shared gXmlBuilder, so the caller decides where in the
''' request the aggregate lands. An empty string marks a value as absent throughout. Every method
''' catches its own exceptions and logs them instead of throwing.
''' </summary>
Public Class PriceLevelPerItemRet
    Public Const TableNameQB = "PriceLevelPerItemRet"
    Public Const TableNameDB = "pricelevelperitemret"
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public CustomPrice As String = ""
    Public CustomPricePercent As String = ""
    Public AdjustPercentage As String = ""
    Public AdjustRelativeTo As String = ""
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number, either never loaded or NULL in the database.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Copies each column into its field, turning DBNull into "" (or -1 for SeqNum). A missing
    ''' column throws into the outer catch, so the fields assigned before it keep their new values
    ''' and the later ones keep their old ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ItemRef_ListID")) = True Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = dr("ItemRef_ListID")
            End If
            If IsDBNull(dr("ItemRef_FullName")) = True Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = dr("ItemRef_FullName")
            End If
            If IsDBNull(dr("CustomPrice")) = True Then
                CustomPrice = ""
            Else
                CustomPrice = dr("CustomPrice")
            End If
            If IsDBNull(dr("CustomPricePercent")) = True Then
                CustomPricePercent = ""
            Else
                CustomPricePercent = dr("CustomPricePercent")
            End If
            If IsDBNull(dr("AdjustPercentage")) = True Then
                AdjustPercentage = ""
            Else
                AdjustPercentage = dr("AdjustPercentage")
            End If
            If IsDBNull(dr("AdjustRelativeTo")) = True Then
                AdjustRelativeTo = ""
            Else
                AdjustRelativeTo = dr("AdjustRelativeTo")
            End If
            If IsDBNull(dr("PARENT_IDKEY")) = True Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
            ' SeqNum has its own Try, so a value that does not parse as an Integer is logged while
            ' the string fields already read stay loaded; SeqNum then keeps its previous value.
            Try
                If IsDBNull(dr("SeqNum")) = True Then
                    SeqNum = -1
                Else
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            ' Only the outer failure is also passed to NewError; a SeqNum conversion failure is
            ' only logged.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. PriceLevelPerItemRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub   'SetDataFromDB

    ''' <summary>
    ''' Appends one message per failed rule to BeforeSend without clearing it, so an unchanged
    ''' BeforeSend means this record passed; messages are joined with no separator.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            ' One of the two identifiers is enough, because BuildXml_AddRq writes ListID when
            ' present and FullName only otherwise.
            If ItemRef_ListID = "" And ItemRef_FullName = "" Then
                BeforeSend = BeforeSend & "To add a PriceLevelPerItemRet record, you need to enter the ItemRef ListID or FullName."
            End If
            ' This passes if CustomPrice or CustomPricePercent is filled, or if both AdjustPercentage
            ' and AdjustRelativeTo are filled, matching the branches in BuildXml_AddRq.
            If CustomPrice = "" And CustomPricePercent = "" Then
                If AdjustPercentage = "" Or AdjustRelativeTo = "" Then
                    BeforeSend = BeforeSend & "To add a PriceLevelPerItemRet record, you need to enter the AdjustPercentage and AdjustRelativeTo."
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. PriceLevelPerItemRet", gMyName, False)
            BeforeSend = BeforeSend & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same two rules as CheckBeforeSend_AddRq; only the message wording differs.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            If ItemRef_ListID = "" And ItemRef_FullName = "" Then
                BeforeSend = BeforeSend & "To update a PriceLevelPerItemRet record, you need to enter the ItemRef ListID or FullName."
            End If
            If CustomPrice = "" And CustomPricePercent = "" Then
                If AdjustPercentage = "" Or AdjustRelativeTo = "" Then
                    BeforeSend = BeforeSend & "To update a PriceLevelPerItemRet record, you need to enter the AdjustPercentage and AdjustRelativeTo."
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. PriceLevelPerItemRet", gMyName, False)
            BeforeSend = BeforeSend & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the aggregate into whatever element gXmlBuilder currently has open; the checks above
    ''' should pass first, because this method writes whatever fields are filled without checking
    ''' them.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("PriceLevelPerItem", "", "", "")
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    ' ListID wins. With ListID "80000001" and FullName "Widget", only ListID is
                    ' written; FullName is written only when ListID is "".
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                ' The price fields are exclusive and tried in order. With CustomPrice "12.5" and
                ' CustomPricePercent "10", only CustomPrice is written, formatted by
                ' QBFormatPrice; the adjust fields are then ignored even if filled.
                If CustomPrice <> "" Or CustomPricePercent <> "" Then
                    If CustomPrice <> "" Then
                        ' Decimal.Parse throws on text that is not numeric, which lands in the
                        ' catch below and is logged and passed to NewError.
                        .CreateElement("CustomPrice", .QBFormatPrice(Decimal.Parse(CustomPrice)))
                    Else
                        If CustomPricePercent <> "" Then .CreateElement("CustomPricePercent", .QBFormatDecimal(Decimal.Parse(CustomPricePercent)))
                    End If
                Else
                    ' Each adjust field is written on its own, so this branch can emit just one of
                    ' them if the check step was skipped.
                    If AdjustPercentage <> "" Then .CreateElement("AdjustPercentage", .QBFormatDecimal(Decimal.Parse(AdjustPercentage)))
                    If AdjustRelativeTo <> "" Then .CreateElement("AdjustRelativeTo", AdjustRelativeTo)
                End If
                .EndAggregate("PriceLevelPerItem")
            End With 'gXmlBuilder
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. PriceLevelPerItemRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Produces the same aggregate as BuildXml_AddRq from the same fields; the two differ only in
    ''' the method name used when logging errors.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("PriceLevelPerItem", "", "", "")
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If CustomPrice <> "" Or CustomPricePercent <> "" Then
                    If CustomPrice <> "" Then
                        ' With CustomPrice "12.5" and CustomPricePercent "10", only CustomPrice is
                        ' written here, as in the add request.
                        .CreateElement("CustomPrice", .QBFormatPrice(Decimal.Parse(CustomPrice)))
                    Else
                        If CustomPricePercent <> "" Then .CreateElement("CustomPricePercent", .QBFormatDecimal(Decimal.Parse(CustomPricePercent)))
                    End If
                Else
                    If AdjustPercentage <> "" Then .CreateElement("AdjustPercentage", .QBFormatDecimal(Decimal.Parse(AdjustPercentage)))
                    If AdjustRelativeTo <> "" Then .CreateElement("AdjustRelativeTo", AdjustRelativeTo)
                End If
                .EndAggregate("PriceLevelPerItem")
            End With 'gXmlBuilder
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. PriceLevelPerItemRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "", Nothing)
        End Try
    End Sub

End Class  'PriceLevelPerItemRet
