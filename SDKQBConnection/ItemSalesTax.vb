''' <summary>
''' Carries one sales-tax item as string fields, fills them from a database row, validates them and
''' writes them as child elements into the shared gXmlBuilder for an add or a modify request.
''' SetDataFromDB also sets the shared gIDKEYUpdating, and every error path in the class tags its
''' log entry with that value. The value stays whatever the last SetDataFromDB call anywhere set,
''' until another call changes it. An empty string means "not set": the build methods skip such
''' fields. Each method catches its own exceptions, logs them through glog and NewError, and returns
''' the exception message instead of throwing.
''' </summary>
Public Class ItemSalesTax
#Region "Table Properties"
    'TABLE FIELDS
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' The modify check requires this and ListID. BuildXml_ModRq writes it second, right after
    ''' ListID.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    Public BarCodeValue As String = ""
    Public IsActive As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ItemDesc As String = ""
    Public IsUsedOnPurchaseTransaction As String = ""
    ''' <summary>
    ''' Kept as text and only parsed with Decimal.Parse when XML is built, so a non-numeric value is
    ''' accepted here and fails later.
    ''' </summary>
    Public TaxRate As String = ""
    Public TaxVendorRef_ListID As String = ""
    Public TaxVendorRef_FullName As String = ""
    Public SalesTaxReturnLineRef_ListID As String = ""
    Public SalesTaxReturnLineRef_FullName As String = ""
    ''' <summary>
    ''' Only BuildXml_AddRq writes this; BuildXml_ModRq never sends it.
    ''' </summary>
    Public ExternalGUID As String = ""
    'FOR LOCAL INPUT
    Public UserData As String = ""
    ''' <summary>
    ''' Defaults to empty, unlike Item.Operation, which starts as "add". SetDataFromDB stores it in
    ''' lower case.
    ''' </summary>
    Public Operation As String = ""
#End Region

#Region "Methods"
    'GET ALL INFO FROM GIVEN ROW
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' dr is read late-bound by column name, so the row must contain every column listed here.
        ' If one is missing, the access throws and the catch logs it. Fields assigned before the
        ' failure keep their new values, and the rest keep whatever they held before. A DBNull
        ' becomes an empty string; any other value is converted implicitly to String.
        Try
            'TABLE FIELDS
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' Set right after ListID so that any later failure in this or the other methods is
            ' logged under this record's ID. If reading ListID throws, this line is never reached,
            ' and the global keeps the previous record's ID.
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If
            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If
            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If
            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = dr("Name")
            End If
            If IsDBNull(dr("BarCodeValue")) Then
                BarCodeValue = ""
            Else
                BarCodeValue = dr("BarCodeValue")
            End If
            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If
            If IsDBNull(dr("ClassRef_ListID")) Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr("ClassRef_ListID")
            End If
            If IsDBNull(dr("ClassRef_FullName")) Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr("ClassRef_FullName")
            End If
            If IsDBNull(dr("ItemDesc")) Then
                ItemDesc = ""
            Else
                ItemDesc = dr("ItemDesc")
            End If
            If IsDBNull(dr("IsUsedOnPurchaseTransaction")) Then
                IsUsedOnPurchaseTransaction = ""
            Else
                IsUsedOnPurchaseTransaction = dr("IsUsedOnPurchaseTransaction")
            End If
            If IsDBNull(dr("TaxRate")) Then
                TaxRate = ""
            Else
                TaxRate = dr("TaxRate")
            End If
            If IsDBNull(dr("TaxVendorRef_ListID")) Then
                TaxVendorRef_ListID = ""
            Else
                TaxVendorRef_ListID = dr("TaxVendorRef_ListID")
            End If
            If IsDBNull(dr("TaxVendorRef_FullName")) Then
                TaxVendorRef_FullName = ""
            Else
                TaxVendorRef_FullName = dr("TaxVendorRef_FullName")
            End If
            If IsDBNull(dr("SalesTaxReturnLineRef_ListID")) Then
                SalesTaxReturnLineRef_ListID = ""
            Else
                SalesTaxReturnLineRef_ListID = dr("SalesTaxReturnLineRef_ListID")
            End If
            If IsDBNull(dr("SalesTaxReturnLineRef_FullName")) Then
                SalesTaxReturnLineRef_FullName = ""
            Else
                SalesTaxReturnLineRef_FullName = dr("SalesTaxReturnLineRef_FullName")
            End If
            If IsDBNull(dr("ExternalGUID")) Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr("ExternalGUID")
            End If
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Lower-cased so that "ADD" and "add" in the row end up as the same stored value.
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            ' Errors go to both the log and NewError. The method then returns normally, so the
            ' caller cannot tell from the call alone that loading stopped partway.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemSalesTax: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSalesTax", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Name is the only required field for an add. An empty return means the record passed;
    ''' otherwise the text explains what is missing.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim errmsg As String = ""
            If Name = "" Then
                errmsg = errmsg & "To add an ItemSalesTax record, you need to enter a name."
            End If
            Return errmsg

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemSalesTax: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSalesTax", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Both checks run, and their messages are joined with no separator. If ListID and EditSequence
    ''' are both empty, the two sentences come back run together in one string.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim errmsg As String = ""
            If ListID = "" Then
                errmsg = errmsg & "To update an ItemSalesTax record, you have to provide a valid ListID."
            End If
            If EditSequence = "" Then
                errmsg = errmsg & "To update an ItemSalesTax record, you have to provide a valid EditSequence."
            End If
            Return errmsg

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemSalesTax: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSalesTax", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Writes only child elements into whatever aggregate the caller already has open on
    ''' gXmlBuilder; it neither opens nor closes the request itself. Elements are written in a fixed
    ''' order, so moving a block changes the order of the output.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try

            'ADD ITEM
            With gXmlBuilder
                ' An empty field is left out of the request rather than sent as an empty element.
                ' This pattern repeats for every field below.
                If Name = "" Then
                Else
                    .CreateElement("Name", Name)
                End If
                If BarCodeValue = "" Then
                Else
                    ' The bar code value goes inside its own BarCode aggregate; the three extra
                    ' arguments are passed empty.
                    .OpenAggregateOnly("BarCode", "", "", "")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If
                If IsActive = "" Then
                Else
                    ' The stored text is converted by QBFormatBoolean rather than written as it
                    ' stands.
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                End If
                ' The reference aggregate is opened when either part is set. ListID wins when both
                ' are present.
                If ClassRef_ListID = "" And ClassRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", ClassRef_ListID)
                    End If
                    ' FullName is written only when ListID is empty. Example: ListID "A1" with
                    ' FullName "Retail" produces only the ListID element. Empty ListID with
                    ' "Retail" produces only FullName.
                    If ClassRef_FullName = "" Or ClassRef_ListID <> "" Then
                    Else
                        .CreateElement("FullName", ClassRef_FullName)
                    End If
                    .EndAggregate("ClassRef")
                End If
                If ItemDesc = "" Then
                Else
                    .CreateElement("ItemDesc", ItemDesc)
                End If
                If TaxRate = "" Then
                Else
                    ' Decimal.Parse follows the current culture. "7.5" becomes 7.5 and is
                    ' formatted by QBFormatDecimal; "abc" throws. The catch then returns the
                    ' message, but the elements already written stay in gXmlBuilder.
                    .CreateElement("TaxRate", .QBFormatDecimal(Decimal.Parse(TaxRate)))
                End If
                ' Same ListID-over-FullName rule as ClassRef.
                If TaxVendorRef_ListID = "" And TaxVendorRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("TaxVendorRef", "", "", "")
                    If TaxVendorRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", TaxVendorRef_ListID)
                    End If
                    If TaxVendorRef_FullName = "" Or TaxVendorRef_ListID <> "" Then
                    Else
                        .CreateElement("FullName", TaxVendorRef_FullName)
                    End If
                    .EndAggregate("TaxVendorRef")
                End If
                ' Same ListID-over-FullName rule, applied to the sales tax return line reference.
                If SalesTaxReturnLineRef_ListID = "" And SalesTaxReturnLineRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("SalesTaxReturnLineRef", "", "", "")
                    If SalesTaxReturnLineRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", SalesTaxReturnLineRef_ListID)
                    End If
                    If SalesTaxReturnLineRef_FullName = "" Or SalesTaxReturnLineRef_ListID <> "" Then
                    Else
                        .CreateElement("FullName", SalesTaxReturnLineRef_FullName)
                    End If
                    .EndAggregate("SalesTaxReturnLineRef")
                End If
                If ExternalGUID = "" Then
                Else
                    .CreateElement("ExternalGUID", ExternalGUID)
                End If
            End With

            ' An empty return means every element was written.
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemSalesTax: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSalesTax", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Writes ListID and EditSequence first, then the same fields and rules as the add build,
    ''' without ExternalGUID.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' Empty identifiers are skipped here, not rejected. CheckBeforeSend_ModRq is the
                ' step that reports them as missing.
                If ListID = "" Then
                Else
                    .CreateElement("ListID", ListID)
                End If
                If EditSequence = "" Then
                Else
                    .CreateElement("EditSequence", EditSequence)
                End If
                If Name = "" Then
                Else
                    .CreateElement("Name", Name)
                End If
                If BarCodeValue = "" Then
                Else
                    .OpenAggregateOnly("BarCode", "", "", "")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If
                If IsActive = "" Then
                Else
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                End If


                If ClassRef_ListID = "" And ClassRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", ClassRef_ListID)
                    End If
                    If ClassRef_FullName = "" Or ClassRef_ListID <> "" Then
                    Else
                        .CreateElement("FullName", ClassRef_FullName)
                    End If
                    .EndAggregate("ClassRef")
                End If


                If ItemDesc = "" Then
                Else
                    .CreateElement("ItemDesc", ItemDesc)
                End If


                If TaxRate = "" Then
                Else
                    ' Same parse as the add build: text that cannot be parsed throws and leaves a
                    ' partly written request in gXmlBuilder.
                    .CreateElement("TaxRate", .QBFormatDecimal(Decimal.Parse(TaxRate)))
                End If


                If TaxVendorRef_ListID = "" And TaxVendorRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("TaxVendorRef", "", "", "")
                    If TaxVendorRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", TaxVendorRef_ListID)
                    End If
                    If TaxVendorRef_FullName = "" Or TaxVendorRef_ListID <> "" Then
                    Else
                        .CreateElement("FullName", TaxVendorRef_FullName)
                    End If
                    .EndAggregate("TaxVendorRef")
                End If


                If SalesTaxReturnLineRef_ListID = "" And SalesTaxReturnLineRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("SalesTaxReturnLineRef", "", "", "")
                    If SalesTaxReturnLineRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", SalesTaxReturnLineRef_ListID)
                    End If
                    If SalesTaxReturnLineRef_FullName = "" Or SalesTaxReturnLineRef_ListID <> "" Then
                    Else
                        .CreateElement("FullName", SalesTaxReturnLineRef_FullName)
                    End If
                    .EndAggregate("SalesTaxReturnLineRef")
                End If
            End With

            ' Empty return signals success, as in BuildXml_AddRq.
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemSalesTax: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSalesTax", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function
#End Region

End Class
