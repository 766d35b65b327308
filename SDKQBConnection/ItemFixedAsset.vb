''' <summary>
''' One fixed asset item. Every field is text and "" means not set, so the builders leave empty
''' fields out.
''' </summary>
Public Class ItemFixedAsset

    ''' <summary>
    ''' Key of the record. CheckBeforeSend_ModRq requires it, BuildXml_ModRq writes it first, and
    ''' SetDataFromDB copies it into gIDKEYUpdating so that every log entry and NewError call names
    ''' this record.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Required together with ListID for an update. BuildXml_AddRq never writes it, so its value
    ''' does not matter when adding.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    Public BarCodeValue As String = ""
    ''' <summary>
    ''' AssignEvenIfUsed and AllowOverride are written only inside the BarCode aggregate, so both
    ''' are dropped from the request whenever BarCodeValue is empty, even if they are set.
    ''' </summary>
    Public AssignEvenIfUsed As String = ""
    Public AllowOverride As String = ""
    ''' <summary>
    ''' Flag-like fields such as IsActive stay as text here and are turned into the request's
    ''' boolean form by QBFormatBoolean only when written.
    ''' </summary>
    Public IsActive As String = ""
    ''' <summary>
    ''' Written as it stands. The add check only tests that it is not empty, not which value it
    ''' holds, so any text reaches the request.
    ''' </summary>
    Public AcquiredAs As String = ""
    Public PurchaseDesc As String = ""
    ''' <summary>
    ''' The ClassRef pair: the aggregate is written when at least one of the two is set, and it
    ''' holds both elements when both are set.
    ''' </summary>
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    ''' <summary>
    ''' Dates stay as text and are reformatted by QBFormatDate when written. If that returns "", the
    ''' element is left out without any error, although the add check has already accepted the
    ''' non-empty text.
    ''' </summary>
    Public PurchaseDate As String = ""
    ''' <summary>
    ''' Money fields go through Decimal.Parse in the builders. The add check only tests for a
    ''' non-empty value, so a PurchaseCost of "abc" passes the check and then fails in
    ''' BuildXml_AddRq.
    ''' </summary>
    Public PurchaseCost As String = ""
    Public VendorOrPayeeName As String = ""
    ''' <summary>
    ''' The add check accepts either half of this pair. For example, with only
    ''' AssetAccountRef_FullName set, the check passes and the AssetAccountRef aggregate holds just
    ''' a FullName element.
    ''' </summary>
    Public AssetAccountRef_ListID As String = ""
    Public AssetAccountRef_FullName As String = ""
    ''' <summary>
    ''' The four FixedAssetSalesInfo fields share one aggregate. It is opened when any one of them
    ''' is set and holds only the ones that are set.
    ''' </summary>
    Public FixedAssetSalesInfo_SalesDesc As String = ""
    Public FixedAssetSalesInfo_SalesDate As String = ""
    Public FixedAssetSalesInfo_SalesPrice As String = ""
    Public FixedAssetSalesInfo_SalesExpense As String = ""
    Public AssetDesc As String = ""
    Public Location As String = ""
    Public PONumber As String = ""
    Public SerialNumber As String = ""
    Public WarrantyExpDate As String = ""
    Public Notes As String = ""
    Public AssetNumber As String = ""
    Public CostBasis As String = ""
    Public YearEndAccumulatedDepreciation As String = ""
    Public YearEndBookValue As String = ""
    ''' <summary>
    ''' Only BuildXml_AddRq writes ExternalGUID. An update never sends it.
    ''' </summary>
    Public ExternalGUID As String = ""
    ''' <summary>
    ''' SetDataFromDB fills the custom fields and UserData, but neither builder writes them to the
    ''' request.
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
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' dr is late bound, so any row object indexable by column name works, such as a DataRow. Every
    ''' column read below must exist. DBNull becomes "", which the builders treat as not set, and
    ''' other values are turned into String by the assignment.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' If a column is missing or a conversion fails, the copy stops at that field. Fields
        ' before it hold the new row's values, fields after it keep their earlier values, and the
        ' exception is not rethrown, so the caller carries on.
        Try
            ' If reading ListID itself fails, gIDKEYUpdating still holds the previous record's
            ' key, and the error is logged under that key.
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set straight after the key so that a failure below is logged against this record.
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("BarCodeValue")) Then BarCodeValue = "" Else BarCodeValue = dr("BarCodeValue")
            If IsDBNull(dr("AssignEvenIfUsed")) Then AssignEvenIfUsed = "" Else AssignEvenIfUsed = dr("AssignEvenIfUsed")
            If IsDBNull(dr("AllowOverride")) Then AllowOverride = "" Else AllowOverride = dr("AllowOverride")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("AcquiredAs")) Then AcquiredAs = "" Else AcquiredAs = dr("AcquiredAs")
            If IsDBNull(dr("PurchaseDesc")) Then PurchaseDesc = "" Else PurchaseDesc = dr("PurchaseDesc")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("PurchaseDate")) Then PurchaseDate = "" Else PurchaseDate = dr("PurchaseDate")
            If IsDBNull(dr("PurchaseCost")) Then PurchaseCost = "" Else PurchaseCost = dr("PurchaseCost")
            If IsDBNull(dr("VendorOrPayeeName")) Then VendorOrPayeeName = "" Else VendorOrPayeeName = dr("VendorOrPayeeName")
            If IsDBNull(dr("AssetAccountRef_ListID")) Then AssetAccountRef_ListID = "" Else AssetAccountRef_ListID = dr("AssetAccountRef_ListID")
            If IsDBNull(dr("AssetAccountRef_FullName")) Then AssetAccountRef_FullName = "" Else AssetAccountRef_FullName = dr("AssetAccountRef_FullName")
            If IsDBNull(dr("FixedAssetSalesInfo_SalesDesc")) Then FixedAssetSalesInfo_SalesDesc = "" Else FixedAssetSalesInfo_SalesDesc = dr("FixedAssetSalesInfo_SalesDesc")
            If IsDBNull(dr("FixedAssetSalesInfo_SalesDate")) Then FixedAssetSalesInfo_SalesDate = "" Else FixedAssetSalesInfo_SalesDate = dr("FixedAssetSalesInfo_SalesDate")
            If IsDBNull(dr("FixedAssetSalesInfo_SalesPrice")) Then FixedAssetSalesInfo_SalesPrice = "" Else FixedAssetSalesInfo_SalesPrice = dr("FixedAssetSalesInfo_SalesPrice")
            If IsDBNull(dr("FixedAssetSalesInfo_SalesExpense")) Then FixedAssetSalesInfo_SalesExpense = "" Else FixedAssetSalesInfo_SalesExpense = dr("FixedAssetSalesInfo_SalesExpense")
            If IsDBNull(dr("AssetDesc")) Then AssetDesc = "" Else AssetDesc = dr("AssetDesc")
            If IsDBNull(dr("Location")) Then Location = "" Else Location = dr("Location")
            If IsDBNull(dr("PONumber")) Then PONumber = "" Else PONumber = dr("PONumber")
            If IsDBNull(dr("SerialNumber")) Then SerialNumber = "" Else SerialNumber = dr("SerialNumber")
            If IsDBNull(dr("WarrantyExpDate")) Then WarrantyExpDate = "" Else WarrantyExpDate = dr("WarrantyExpDate")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("AssetNumber")) Then AssetNumber = "" Else AssetNumber = dr("AssetNumber")
            If IsDBNull(dr("CostBasis")) Then CostBasis = "" Else CostBasis = dr("CostBasis")
            If IsDBNull(dr("YearEndAccumulatedDepreciation")) Then YearEndAccumulatedDepreciation = "" Else YearEndAccumulatedDepreciation = dr("YearEndAccumulatedDepreciation")
            If IsDBNull(dr("YearEndBookValue")) Then YearEndBookValue = "" Else YearEndBookValue = dr("YearEndBookValue")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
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
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Lowercased so that "Add" and "add" select the same operation.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' The log entry and NewError both carry the class name, the method and the current
            ' key, so a failure can be traced to one row.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemFixedAsset: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemFixedAsset", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record may be sent, else the failed rules run together with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        ' Every rule runs, so one call reports all missing fields together rather than only the
        ' first one.
        Try
            ' Messages are appended with no separator. For example, if Name and PurchaseCost are
            ' both empty, the result is "To add an ItemFixedAsset record, you need to enter a
            ' name.To add an ItemFixedAsset record, you need to enter a PurchaseCost."
            Dim ret As String = ""
            If Name = "" Then ret &= "To add an ItemFixedAsset record, you need to enter a name."
            If AcquiredAs = "" Then ret &= "To add an ItemFixedAsset record, you need to enter AcquiredAs (New or Old)."
            If PurchaseDesc = "" Then ret &= "To add an ItemFixedAsset record, you need to enter a PurchaseDesc."
            If PurchaseDate = "" Then ret &= "To add an ItemFixedAsset record, you need to enter a PurchaseDate."
            If PurchaseCost = "" Then ret &= "To add an ItemFixedAsset record, you need to enter a PurchaseCost."
            ' Uses And, so this rule fails only when both the ListID and the FullName of the asset
            ' account are empty. Either one alone satisfies it.
            If AssetAccountRef_ListID = "" And AssetAccountRef_FullName = "" Then ret &= "To add an ItemFixedAsset record, you need to enter an asset account ListID or FullName."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemFixedAsset: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemFixedAsset", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception text replaces the rule list, so the caller reads a non-empty result
            ' and treats the record as not ready to send.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when the update may be sent. Only the key and EditSequence are required; every
    ''' other field may be empty.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ret As String = ""
            ' Both rules are tested, so a record missing both gets the two messages run together.
            If ListID = "" Then ret &= "To update an ItemFixedAsset record, you have to provide a valid ListID."
            If EditSequence = "" Then ret &= "To update an ItemFixedAsset record, you have to provide a valid EditSequence."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. ItemFixedAsset: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemFixedAsset", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the add body into the shared gXmlBuilder in qbXML order
    ''' and returns "" on success or the exception text. Only fields that are set are written.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' Any exception inside the With block jumps to the Catch. Elements appended before the
        ' failure stay in gXmlBuilder, because nothing here removes them.
        Try
            ' Only elements are appended to the shared builder. No outer request aggregate is
            ' opened or closed here, so the caller wraps this body, and the order of the
            ' statements below sets the order of the elements.
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                If BarCodeValue <> "" Then
                    ' Each OpenAggregateOnly is paired with an EndAggregate inside the same
                    ' branch, so the aggregate is always closed whenever it is opened.
                    .OpenAggregateOnly("BarCode")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    ' QBFormatBoolean converts the stored text into the form the request expects.
                    ' The raw field text is never written for these flags.
                    If AssignEvenIfUsed <> "" Then .CreateElement("AssignEvenIfUsed", .QBFormatBoolean(AssignEvenIfUsed))
                    If AllowOverride <> "" Then .CreateElement("AllowOverride", .QBFormatBoolean(AllowOverride))
                    .EndAggregate("BarCode")
                End If
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                ' Uses Or, so a ClassRef holding only a FullName still produces the aggregate,
                ' with just that one element inside it.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If AcquiredAs <> "" Then .CreateElement("AcquiredAs", AcquiredAs)
                If PurchaseDesc <> "" Then .CreateElement("PurchaseDesc", PurchaseDesc)
                ' QBFormatDate is called twice: once to test and once to write. When it returns
                ' "", no PurchaseDate element is written and no error is raised.
                If PurchaseDate <> "" Then If .QBFormatDate(PurchaseDate) <> "" Then .CreateElement("PurchaseDate", .QBFormatDate(PurchaseDate))
                ' Decimal.Parse reads the text using the current culture, and QBFormatDecimal
                ' formats the result. Text that is not numeric throws here, and the Catch below
                ' returns the exception message.
                If PurchaseCost <> "" Then .CreateElement("PurchaseCost", .QBFormatDecimal(Decimal.Parse(PurchaseCost)))
                If VendorOrPayeeName <> "" Then .CreateElement("VendorOrPayeeName", VendorOrPayeeName)
                If AssetAccountRef_ListID <> "" Or AssetAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AssetAccountRef")
                    If AssetAccountRef_ListID <> "" Then .CreateElement("ListID", AssetAccountRef_ListID)
                    If AssetAccountRef_FullName <> "" Then .CreateElement("FullName", AssetAccountRef_FullName)
                    .EndAggregate("AssetAccountRef")
                End If
                ' The sales-info aggregate is opened if any one of its four fields is set. A
                ' single SalesDesc is enough to produce it.
                If FixedAssetSalesInfo_SalesDesc <> "" Or FixedAssetSalesInfo_SalesDate <> "" Or FixedAssetSalesInfo_SalesPrice <> "" Or FixedAssetSalesInfo_SalesExpense <> "" Then
                    .OpenAggregateOnly("FixedAssetSalesInfo")
                    If FixedAssetSalesInfo_SalesDesc <> "" Then .CreateElement("SalesDesc", FixedAssetSalesInfo_SalesDesc)
                    ' Same double QBFormatDate call as PurchaseDate. If the date cannot be
                    ' formatted, the aggregate can still be written without a SalesDate.
                    If FixedAssetSalesInfo_SalesDate <> "" Then If .QBFormatDate(FixedAssetSalesInfo_SalesDate) <> "" Then .CreateElement("SalesDate", .QBFormatDate(FixedAssetSalesInfo_SalesDate))
                    If FixedAssetSalesInfo_SalesPrice <> "" Then .CreateElement("SalesPrice", .QBFormatDecimal(Decimal.Parse(FixedAssetSalesInfo_SalesPrice)))
                    If FixedAssetSalesInfo_SalesExpense <> "" Then .CreateElement("SalesExpense", .QBFormatDecimal(Decimal.Parse(FixedAssetSalesInfo_SalesExpense)))
                    .EndAggregate("FixedAssetSalesInfo")
                End If
                If AssetDesc <> "" Then .CreateElement("AssetDesc", AssetDesc)
                If Location <> "" Then .CreateElement("Location", Location)
                If PONumber <> "" Then .CreateElement("PONumber", PONumber)
                If SerialNumber <> "" Then .CreateElement("SerialNumber", SerialNumber)
                If WarrantyExpDate <> "" Then If .QBFormatDate(WarrantyExpDate) <> "" Then .CreateElement("WarrantyExpDate", .QBFormatDate(WarrantyExpDate))
                If Notes <> "" Then .CreateElement("Notes", Notes)
                If AssetNumber <> "" Then .CreateElement("AssetNumber", AssetNumber)
                ' The three money values below are also parsed with Decimal.Parse. If any of them
                ' is not numeric, the build stops, and the elements already appended above stay in
                ' the builder.
                If CostBasis <> "" Then .CreateElement("CostBasis", .QBFormatDecimal(Decimal.Parse(CostBasis)))
                If YearEndAccumulatedDepreciation <> "" Then .CreateElement("YearEndAccumulatedDepreciation", .QBFormatDecimal(Decimal.Parse(YearEndAccumulatedDepreciation)))
                If YearEndBookValue <> "" Then .CreateElement("YearEndBookValue", .QBFormatDecimal(Decimal.Parse(YearEndBookValue)))
                ' ExternalGUID is the last element of the add body and does not appear in the
                ' update body.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
            End With
            ' "" tells the caller that the body was appended in full.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ItemFixedAsset: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemFixedAsset", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
            ' The caller receives the exception text in place of "", while gXmlBuilder keeps the
            ' partial body.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_ModRq first. The key and EditSequence come first; an empty field leaves
    ''' that part of the stored record unchanged. Returns "" on success or the exception text.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        ' Same error handling as BuildXml_AddRq. An exception leaves the elements already written
        ' inside gXmlBuilder.
        Try
            With gXmlBuilder
                ' ListID and EditSequence open the body. They are guarded by If, so without the
                ' check first they would be silently left out rather than reported.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                ' From here on, the elements follow the same order and the same rules as in
                ' BuildXml_AddRq, except that ExternalGUID is not written.
                If Name <> "" Then .CreateElement("Name", Name)
                If BarCodeValue <> "" Then
                    .OpenAggregateOnly("BarCode")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    If AssignEvenIfUsed <> "" Then .CreateElement("AssignEvenIfUsed", .QBFormatBoolean(AssignEvenIfUsed))
                    If AllowOverride <> "" Then .CreateElement("AllowOverride", .QBFormatBoolean(AllowOverride))
                    .EndAggregate("BarCode")
                End If
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If AcquiredAs <> "" Then .CreateElement("AcquiredAs", AcquiredAs)
                If PurchaseDesc <> "" Then .CreateElement("PurchaseDesc", PurchaseDesc)
                ' As in the add body, a date that QBFormatDate turns into "" is simply not sent,
                ' so the stored date is left as it was.
                If PurchaseDate <> "" Then If .QBFormatDate(PurchaseDate) <> "" Then .CreateElement("PurchaseDate", .QBFormatDate(PurchaseDate))
                ' A non-numeric PurchaseCost throws here. The update check does not test it, so
                ' that failure first shows up at this point.
                If PurchaseCost <> "" Then .CreateElement("PurchaseCost", .QBFormatDecimal(Decimal.Parse(PurchaseCost)))
                If VendorOrPayeeName <> "" Then .CreateElement("VendorOrPayeeName", VendorOrPayeeName)
                If AssetAccountRef_ListID <> "" Or AssetAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AssetAccountRef")
                    If AssetAccountRef_ListID <> "" Then .CreateElement("ListID", AssetAccountRef_ListID)
                    If AssetAccountRef_FullName <> "" Then .CreateElement("FullName", AssetAccountRef_FullName)
                    .EndAggregate("AssetAccountRef")
                End If
                ' If all four sales-info fields are empty, no FixedAssetSalesInfo aggregate is
                ' sent at all.
                If FixedAssetSalesInfo_SalesDesc <> "" Or FixedAssetSalesInfo_SalesDate <> "" Or FixedAssetSalesInfo_SalesPrice <> "" Or FixedAssetSalesInfo_SalesExpense <> "" Then
                    .OpenAggregateOnly("FixedAssetSalesInfo")
                    If FixedAssetSalesInfo_SalesDesc <> "" Then .CreateElement("SalesDesc", FixedAssetSalesInfo_SalesDesc)
                    If FixedAssetSalesInfo_SalesDate <> "" Then If .QBFormatDate(FixedAssetSalesInfo_SalesDate) <> "" Then .CreateElement("SalesDate", .QBFormatDate(FixedAssetSalesInfo_SalesDate))
                    If FixedAssetSalesInfo_SalesPrice <> "" Then .CreateElement("SalesPrice", .QBFormatDecimal(Decimal.Parse(FixedAssetSalesInfo_SalesPrice)))
                    If FixedAssetSalesInfo_SalesExpense <> "" Then .CreateElement("SalesExpense", .QBFormatDecimal(Decimal.Parse(FixedAssetSalesInfo_SalesExpense)))
                    .EndAggregate("FixedAssetSalesInfo")
                End If
                If AssetDesc <> "" Then .CreateElement("AssetDesc", AssetDesc)
                If Location <> "" Then .CreateElement("Location", Location)
                If PONumber <> "" Then .CreateElement("PONumber", PONumber)
                If SerialNumber <> "" Then .CreateElement("SerialNumber", SerialNumber)
                If WarrantyExpDate <> "" Then If .QBFormatDate(WarrantyExpDate) <> "" Then .CreateElement("WarrantyExpDate", .QBFormatDate(WarrantyExpDate))
                If Notes <> "" Then .CreateElement("Notes", Notes)
                If AssetNumber <> "" Then .CreateElement("AssetNumber", AssetNumber)
                If CostBasis <> "" Then .CreateElement("CostBasis", .QBFormatDecimal(Decimal.Parse(CostBasis)))
                If YearEndAccumulatedDepreciation <> "" Then .CreateElement("YearEndAccumulatedDepreciation", .QBFormatDecimal(Decimal.Parse(YearEndAccumulatedDepreciation)))
                If YearEndBookValue <> "" Then .CreateElement("YearEndBookValue", .QBFormatDecimal(Decimal.Parse(YearEndBookValue)))
            End With
            ' "" means that the key, EditSequence and every set field were appended.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemFixedAsset: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemFixedAsset", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' Returns the exception text, so the caller can tell a failed build from a successful
            ' one by whether the result is empty.
            Return ex.Message
        End Try
    End Function

End Class
