''' <summary>
''' One sales tax code. Every field is text and "" means not set, so the builders leave empty
''' fields out.
''' </summary>
Public Class SalesTaxCode

    ''' <summary>
    ''' Key of the record. CheckBeforeSend_ModRq rejects an empty value, and BuildXml_ModRq writes
    ''' it first.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Needed with ListID for a modify and written straight after it. Neither this nor ListID
    ''' appears in the add body.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    ''' <summary>
    ''' Kept as the database text. The builders pass it through QBFormatBoolean rather than writing
    ''' it as it stands, and they do the same for IsTaxable.
    ''' </summary>
    Public IsActive As String = ""
    Public IsTaxable As String = ""
    Public Desc As String = ""
    Public ItemPurchaseTaxRef_ListID As String = ""
    Public ItemPurchaseTaxRef_FullName As String = ""
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Read from the row but never written into either request body.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' dr is late-bound, so each column is looked up by name at run time. A DBNull column becomes
    ''' "" and is therefore left out by the builders. A missing column throws. The fields read
    ''' before it keep their new values, and the rest keep what they held.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set straight after the key so that a failure below is logged against this record.
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("IsTaxable")) Then IsTaxable = "" Else IsTaxable = dr("IsTaxable")
            ' The description column is Desc on Access, SQL Server and Azure, and Description on MySQL
            ' and Oracle, as the table writers name it.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.MySQL, Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case Else
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
            End Select
            ' The reference columns come in ListID and FullName pairs. Each side is copied on its
            ' own, so a row may carry one without the other.
            If IsDBNull(dr("ItemPurchaseTaxRef_ListID")) Then ItemPurchaseTaxRef_ListID = "" Else ItemPurchaseTaxRef_ListID = dr("ItemPurchaseTaxRef_ListID")
            If IsDBNull(dr("ItemPurchaseTaxRef_FullName")) Then ItemPurchaseTaxRef_FullName = "" Else ItemPurchaseTaxRef_FullName = dr("ItemPurchaseTaxRef_FullName")
            If IsDBNull(dr("ItemSalesTaxRef_ListID")) Then ItemSalesTaxRef_ListID = "" Else ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID")
            If IsDBNull(dr("ItemSalesTaxRef_FullName")) Then ItemSalesTaxRef_FullName = "" Else ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Lowercased so that "Add" and "add" select the same operation.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' gIDKEYUpdating names this record only if ListID was read before the failure. A
            ' failure on the ListID column itself logs the key left by the previous record.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesTaxCode: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesTaxCode", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record may be sent, else the failed rules run together with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        ' Any exception is logged against gIDKEYUpdating and its message is returned, so a failure
        ' also reads as a failed check.
        Try
            Dim ret As String = ""
            ' Name is the only required field for an add; every other field may be empty.
            If Name = "" Then ret &= "To add a SalesTaxCode record, you need to enter a name."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. SalesTaxCode: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesTaxCode", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ret As String = ""
            ' Both rules are tested, so a row missing both gets two messages run together, the
            ' second starting straight after the full stop of the first.
            If ListID = "" Then ret &= "To update a SalesTaxCode record, you have to provide a valid ListID."
            If EditSequence = "" Then ret &= "To update a SalesTaxCode record, you have to provide a valid EditSequence."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. SalesTaxCode: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesTaxCode", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the add body into the shared gXmlBuilder in qbXML order
    ''' and returns "" on success or the exception text. Only fields that are set are written.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            ' Elements are appended to the shared builder, so the caller must open the request
            ' header before this call and close it with the footer after.
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If IsTaxable <> "" Then .CreateElement("IsTaxable", .QBFormatBoolean(IsTaxable))
                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' The aggregate is opened when either part is set. Example: ListID "" and FullName
                ' set gives an ItemPurchaseTaxRef holding only FullName.
                If ItemPurchaseTaxRef_ListID <> "" Or ItemPurchaseTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemPurchaseTaxRef")
                    If ItemPurchaseTaxRef_ListID <> "" Then .CreateElement("ListID", ItemPurchaseTaxRef_ListID)
                    If ItemPurchaseTaxRef_FullName <> "" Then .CreateElement("FullName", ItemPurchaseTaxRef_FullName)
                    .EndAggregate("ItemPurchaseTaxRef")
                End If
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef")
                    If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    If ItemSalesTaxRef_FullName <> "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    .EndAggregate("ItemSalesTaxRef")
                End If
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. SalesTaxCode: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesTaxCode", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
            ' Elements written before the failure stay in gXmlBuilder. Callers treat any non-empty
            ' return as a reason to stop before sending.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_ModRq first. The key and EditSequence come first; an empty field leaves
    ''' that part of the stored record unchanged. Returns "" on success or the exception text.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' Guarded like every other field. CheckBeforeSend_ModRq is what makes sure both
                ' key fields are present.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If IsTaxable <> "" Then .CreateElement("IsTaxable", .QBFormatBoolean(IsTaxable))
                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' The references follow the same order and rules as in the add body, after the key
                ' fields.
                If ItemPurchaseTaxRef_ListID <> "" Or ItemPurchaseTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemPurchaseTaxRef")
                    If ItemPurchaseTaxRef_ListID <> "" Then .CreateElement("ListID", ItemPurchaseTaxRef_ListID)
                    If ItemPurchaseTaxRef_FullName <> "" Then .CreateElement("FullName", ItemPurchaseTaxRef_FullName)
                    .EndAggregate("ItemPurchaseTaxRef")
                End If
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef")
                    If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    If ItemSalesTaxRef_FullName <> "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    .EndAggregate("ItemSalesTaxRef")
                End If
            End With
            ' Success is signalled by "", the same convention as the add builder and the check
            ' methods.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesTaxCode: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesTaxCode", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
