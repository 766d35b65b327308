''' <summary>
''' One estimate line, keyed to its estimate by PARENT_IDKEY and, inside a line group, to the group by
''' GroupPARENT_IDKEY.
''' </summary>
Public Class EstimateLineRet

    ''' <summary>
    ''' Line identifier as text. Only BuildXml_ModRq writes it, as the first child of
    ''' EstimateLineMod. BuildXml_AddRq does not send it at all.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public Desc As String = ""
    ''' <summary>
    ''' Numeric values such as Quantity, Rate and Amount are held as text. They are parsed with
    ''' Decimal.Parse only while XML is built, so text that is not a number fails in a builder, not
    ''' when the row is read.
    ''' </summary>
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    ''' <summary>
    ''' Only BuildXml_ModRq writes OverrideUOMSetRef. BuildXml_AddRq has no block for it, so these
    ''' two fields are sent only on a modify. The Access writer stores them in either case.
    ''' </summary>
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    Public Rate As String = ""
    Public RatePercent As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public Amount As String = ""
    ''' <summary>
    ''' SetDataFromDB reads TaxAmount and the Access writer stores it, but neither XML builder
    ''' writes a TaxAmount element.
    ''' </summary>
    Public TaxAmount As String = ""
    ''' <summary>
    ''' Site and site-location references are sent only when gQBVersion is above 9 and the
    ''' multi-location preference is on. Otherwise the builders drop them from the XML without
    ''' raising an error.
    ''' </summary>
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    ''' <summary>
    ''' MarkupRate is formatted with QBFormatPrice, like Rate. MarkupRatePercent uses
    ''' QBFormatDecimal, like RatePercent.
    ''' </summary>
    Public MarkupRate As String = ""
    Public MarkupRatePercent As String = ""
    ''' <summary>
    ''' Other1 and Other2 pass into the XML as plain text, with no parsing or formatting.
    ''' </summary>
    Public Other1 As String = ""
    Public Other2 As String = ""
    ''' <summary>
    ''' CustomField1 to CustomField15 are filled from the database and stored by the Access writer.
    ''' Neither XML builder writes any of them.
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
    ''' Both keys are copied from and back to the database as text. Neither builder puts them into
    ''' the XML.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Copies one child row. DBNull becomes "" (SeqNum -1). On a missing column or a bad SeqNum the error
    ''' is logged and the fields already read keep their new values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' One Try covers every column, so the first missing column or failing conversion stops the
        ' copy. Fields after it keep the values they had before the call, which for a new instance
        ' are the "" and -1 defaults.
        Try
            ' dr is typed Object, so each dr("...") is a late-bound call to its default indexer,
            ' resolved at run time. Any object with a string-keyed indexer and these column names
            ' works, for example a DataRow. A non-null value is converted to String on assignment,
            ' so a numeric column arrives as its text form.
            If IsDBNull(dr("TxnLineID")) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If IsDBNull(dr("ItemRef_ListID")) Then ItemRef_ListID = "" Else ItemRef_ListID = dr("ItemRef_ListID")
            If IsDBNull(dr("ItemRef_FullName")) Then ItemRef_FullName = "" Else ItemRef_FullName = dr("ItemRef_FullName")
            ' MySQL and Oracle tables name the column Description (Desc is a reserved word there);
            ' Access, SQL Server and Azure tables name it Desc.
            Select Case gDatabaseSchema.DbType
                ' The column read depends on the global gDatabaseSchema.DbType, not on the row
                ' itself. A row whose table does not match the configured type has no column of
                ' that name, and the read fails into the Catch.
                Case Enumerations.DatabaseType.MySQL, Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case Else
                    ' Every DbType other than MySQL and Oracle takes this branch and reads the
                    ' column named Desc.
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
            End Select
            If IsDBNull(dr("Quantity")) Then Quantity = "" Else Quantity = dr("Quantity")
            If IsDBNull(dr("UnitOfMeasure")) Then UnitOfMeasure = "" Else UnitOfMeasure = dr("UnitOfMeasure")
            If IsDBNull(dr("OverrideUOMSetRef_ListID")) Then OverrideUOMSetRef_ListID = "" Else OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            If IsDBNull(dr("OverrideUOMSetRef_FullName")) Then OverrideUOMSetRef_FullName = "" Else OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            If IsDBNull(dr("Rate")) Then Rate = "" Else Rate = dr("Rate")
            If IsDBNull(dr("RatePercent")) Then RatePercent = "" Else RatePercent = dr("RatePercent")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
            If IsDBNull(dr("TaxAmount")) Then TaxAmount = "" Else TaxAmount = dr("TaxAmount")
            If IsDBNull(dr("InvSiteRef_ListID")) Then InvSiteRef_ListID = "" Else InvSiteRef_ListID = dr("InvSiteRef_ListID")
            If IsDBNull(dr("InvSiteRef_FullName")) Then InvSiteRef_FullName = "" Else InvSiteRef_FullName = dr("InvSiteRef_FullName")
            If IsDBNull(dr("InvSiteLocRef_ListID")) Then InvSiteLocRef_ListID = "" Else InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            If IsDBNull(dr("InvSiteLocRef_FullName")) Then InvSiteLocRef_FullName = "" Else InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("MarkupRate")) Then MarkupRate = "" Else MarkupRate = dr("MarkupRate")
            If IsDBNull(dr("MarkupRatePercent")) Then MarkupRatePercent = "" Else MarkupRatePercent = dr("MarkupRatePercent")
            If IsDBNull(dr("Other1")) Then Other1 = "" Else Other1 = dr("Other1")
            If IsDBNull(dr("Other2")) Then Other2 = "" Else Other2 = dr("Other2")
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
            ' The column value is converted to text by late binding and then read by Integer.Parse
            ' under the current culture. A stored 3 gives 3, while text such as "3.5" throws and
            ' is logged. A null gives -1, which the Access writer treats as unset.
            If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
        Catch ex As Exception
            ' The Catch does not rethrow, and a Sub returns nothing, so the caller gets no sign of
            ' failure. The failure shows only in the log and in the NewError record.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. EstimateLineRet", gMyName, False)
            NewError("EstimateLineRet", "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one EstimateLineAdd aggregate into gXmlBuilder while the parent add request is open. Returns ""
    ''' on success, else the exception message, which the parent returns so nothing is sent.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' The XML is not returned. It builds up in the global gXmlBuilder, so this method returns
        ' only a status string, and the caller must check it before sending.
        Try
            With gXmlBuilder
                ' Elements are written in a fixed order below. qbXML validates element order, so
                ' moving a block can make the request invalid even when every value is right.
                .OpenAggregateOnly("EstimateLineAdd", "", "", "")
                ' A reference aggregate is opened only when at least one of its two fields is set,
                ' so an empty ItemRef is never written. When both fields are set, ListID comes
                ' before FullName.
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' Decimal.Parse reads the text with the current culture's separators. Text that is
                ' not a number, such as "abc", throws, and the Catch returns its message as the
                ' result.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                ' Each numeric field keeps its own formatter. Rate and MarkupRate use
                ' QBFormatPrice, quantities and percentages use QBFormatDecimal, and Amount uses
                ' QBFormatDecimalTotal.
                If Rate <> "" Then .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                If RatePercent <> "" Then .CreateElement("RatePercent", .QBFormatDecimal(Decimal.Parse(RatePercent)))
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                ' AndAlso short-circuits, so Preferences.IsMultiLocationInventoryEnabled is read
                ' only when gQBVersion exceeds 9. If either test fails, the site reference is left
                ' out even when the line has one.
                If gQBVersion > 9 AndAlso Preferences.IsMultiLocationInventoryEnabled AndAlso (InvSiteRef_ListID <> "" _
                        Or InvSiteRef_FullName <> "") Then
                    .OpenAggregateOnly("InventorySiteRef", "", "", "")
                    If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                    If InvSiteRef_FullName <> "" Then .CreateElement("FullName", InvSiteRef_FullName)
                    .EndAggregate("InventorySiteRef")
                End If
                ' The location reference uses the same two gates as the site reference but is
                ' tested on its own, so a location can be sent without a site.
                If gQBVersion > 9 AndAlso Preferences.IsMultiLocationInventoryEnabled AndAlso (InvSiteLocRef_ListID <> "" _
                        Or InvSiteLocRef_FullName <> "") Then
                    .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                    If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                    If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                    .EndAggregate("InventorySiteLocationRef")
                End If
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If MarkupRate <> "" Then .CreateElement("MarkupRate", .QBFormatPrice(Decimal.Parse(MarkupRate)))
                If MarkupRatePercent <> "" Then .CreateElement("MarkupRatePercent", .QBFormatDecimal(Decimal.Parse(MarkupRatePercent)))
                If Other1 <> "" Then .CreateElement("Other1", Other1)
                If Other2 <> "" Then .CreateElement("Other2", Other2)
                ' The aggregate is closed only on the success path. An exception above leaves
                ' EstimateLineAdd open in gXmlBuilder.
                .EndAggregate("EstimateLineAdd")
            End With
            ' An empty string is the only success value. Callers tell success from failure by
            ' comparing the result with "".
            Return ""
        Catch ex As Exception
            ' gIDKEYUpdating is a global set outside this class. It goes into the log entry and
            ' the error record to identify which record was being built.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. EstimateLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("EstimateLineRet", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes one EstimateLineMod aggregate. TxnLineID "-1" adds the line; a line of the transaction left out of
    ''' the modify is deleted by QuickBooks.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        ' Follows the same pattern as BuildXml_AddRq, with two differences. TxnLineID is written
        ' first, and OverrideUOMSetRef is included after UnitOfMeasure.
        Try
            With gXmlBuilder
                .OpenAggregateOnly("EstimateLineMod", "", "", "")
                ' An empty TxnLineID writes no TxnLineID element at all, so the line carries no
                ' identifier in the request.
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If Desc <> "" Then .CreateElement("Desc", Desc)
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                ' This is the only place where OverrideUOMSetRef reaches the XML. It opens only
                ' when ListID or FullName is set.
                If OverrideUOMSetRef_ListID <> "" Or OverrideUOMSetRef_FullName <> "" Then
                    .OpenAggregateOnly("OverrideUOMSetRef", "", "", "")
                    If OverrideUOMSetRef_ListID <> "" Then .CreateElement("ListID", OverrideUOMSetRef_ListID)
                    If OverrideUOMSetRef_FullName <> "" Then .CreateElement("FullName", OverrideUOMSetRef_FullName)
                    .EndAggregate("OverrideUOMSetRef")
                End If
                If Rate <> "" Then .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                If RatePercent <> "" Then .CreateElement("RatePercent", .QBFormatDecimal(Decimal.Parse(RatePercent)))
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                ' The site and location gates match the add builder, so an add and a modify drop
                ' the same references when the preference is off.
                If gQBVersion > 9 AndAlso Preferences.IsMultiLocationInventoryEnabled AndAlso (InvSiteRef_ListID <> "" _
                        Or InvSiteRef_FullName <> "") Then
                    .OpenAggregateOnly("InventorySiteRef", "", "", "")
                    If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                    If InvSiteRef_FullName <> "" Then .CreateElement("FullName", InvSiteRef_FullName)
                    .EndAggregate("InventorySiteRef")
                End If
                If gQBVersion > 9 AndAlso Preferences.IsMultiLocationInventoryEnabled AndAlso (InvSiteLocRef_ListID <> "" _
                        Or InvSiteLocRef_FullName <> "") Then
                    .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                    If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                    If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                    .EndAggregate("InventorySiteLocationRef")
                End If
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If MarkupRate <> "" Then .CreateElement("MarkupRate", .QBFormatPrice(Decimal.Parse(MarkupRate)))
                If MarkupRatePercent <> "" Then .CreateElement("MarkupRatePercent", .QBFormatDecimal(Decimal.Parse(MarkupRatePercent)))
                If Other1 <> "" Then .CreateElement("Other1", Other1)
                If Other2 <> "" Then .CreateElement("Other2", Other2)
                ' As in the add builder, the close runs only if nothing above threw.
                .EndAggregate("EstimateLineMod")
            End With
            Return ""
        Catch ex As Exception
            ' The log entry names BuildXml_ModRq so it can be told apart from an add failure for
            ' the same gIDKEYUpdating.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. EstimateLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("EstimateLineRet", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

End Class
