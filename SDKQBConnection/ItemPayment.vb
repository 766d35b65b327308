''' <summary>
''' One payment item. Every field is text and "" means not set, so the builders leave empty
''' fields out.
''' </summary>
Public Class ItemPayment

    ''' <summary>
    ''' Key of the record. CheckBeforeSend_ModRq requires it and BuildXml_ModRq writes it first,
    ''' while BuildXml_AddRq never writes it.
    ''' </summary>
    Public ListID As String = ""
    ''' <summary>
    ''' TimeCreated and TimeModified are filled by SetDataFromDB, but neither builder writes them.
    ''' </summary>
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Required by CheckBeforeSend_ModRq and written second by BuildXml_ModRq, straight after
    ''' ListID. BuildXml_AddRq leaves it out.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    Public BarCodeValue As String = ""
    ''' <summary>
    ''' Kept as text. Both builders pass it through gXmlBuilder.QBFormatBoolean before writing it.
    ''' </summary>
    Public IsActive As String = ""
    ''' <summary>
    ''' The ListID and FullName halves of a reference are written together inside one aggregate when
    ''' either half is set. The same holds for the DepositToAccountRef and PaymentMethodRef pairs
    ''' below.
    ''' </summary>
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ItemDesc As String = ""
    Public DepositToAccountRef_ListID As String = ""
    Public DepositToAccountRef_FullName As String = ""
    Public PaymentMethodRef_ListID As String = ""
    Public PaymentMethodRef_FullName As String = ""
    ''' <summary>
    ''' Written only by BuildXml_AddRq, because BuildXml_ModRq has no ExternalGUID element.
    ''' </summary>
    Public ExternalGUID As String = ""
    ''' <summary>
    ''' CustomField1 to CustomField15 are loaded by SetDataFromDB, but neither builder writes them.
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
    ''' Loaded from the row but not written by either builder.
    ''' </summary>
    Public UserData As String = ""
    ''' <summary>
    ''' Holds the lowercased text set by SetDataFromDB. Nothing in this class reads it.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' dr is indexed by column name, and each DBNull column becomes "". If any read throws, for
    ''' example on a missing column, the fields already read keep their new values. Fields after
    ''' that point keep whatever they held before the call, which is "" on a new object.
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
            If IsDBNull(dr("BarCodeValue")) Then BarCodeValue = "" Else BarCodeValue = dr("BarCodeValue")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("ItemDesc")) Then ItemDesc = "" Else ItemDesc = dr("ItemDesc")
            If IsDBNull(dr("DepositToAccountRef_ListID")) Then DepositToAccountRef_ListID = "" Else DepositToAccountRef_ListID = dr("DepositToAccountRef_ListID")
            If IsDBNull(dr("DepositToAccountRef_FullName")) Then DepositToAccountRef_FullName = "" Else DepositToAccountRef_FullName = dr("DepositToAccountRef_FullName")
            If IsDBNull(dr("PaymentMethodRef_ListID")) Then PaymentMethodRef_ListID = "" Else PaymentMethodRef_ListID = dr("PaymentMethodRef_ListID")
            If IsDBNull(dr("PaymentMethodRef_FullName")) Then PaymentMethodRef_FullName = "" Else PaymentMethodRef_FullName = dr("PaymentMethodRef_FullName")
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
            ' The failure is logged and recorded through NewError rather than raised, so the
            ' caller gets no sign that the load stopped partway.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemPayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemPayment", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record may be sent, else the failed rules run together with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            ' Only one rule applies here, so the result is either "" or the single name message.
            ' For example, Name "" returns that message and the add should not be sent.
            Dim ret As String = ""
            If Name = "" Then ret &= "To add an ItemPayment record, you need to enter a name."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemPayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemPayment", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception text is non-empty, so a caller that treats any non-empty result as a
            ' failed check also blocks the send here.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when both ListID and EditSequence are set. Name and the other fields are not
    ''' required for an update.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ret As String = ""
            ' Both tests always run and their messages are joined with no separator. With ListID
            ' and EditSequence both "", the result is the ListID message followed directly by the
            ' EditSequence message.
            If ListID = "" Then ret &= "To update an ItemPayment record, you have to provide a valid ListID."
            If EditSequence = "" Then ret &= "To update an ItemPayment record, you have to provide a valid EditSequence."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. ItemPayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemPayment", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the add body into the shared gXmlBuilder in qbXML order
    ''' and returns "" on success or the exception text. Only fields that are set are written.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            ' Elements are appended to the shared builder in call order. The order of these blocks
            ' is therefore the element order in the output, and moving a block changes the XML.
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                If BarCodeValue <> "" Then
                    ' The single value is wrapped in a BarCode aggregate, and the aggregate is
                    ' only opened when there is a value to put in it.
                    .OpenAggregateOnly("BarCode")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                ' The aggregate opens when either half is set, and inside it each half is written
                ' only if set. With only ClassRef_FullName set, the output is a ClassRef holding a
                ' single FullName element.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If ItemDesc <> "" Then .CreateElement("ItemDesc", ItemDesc)
                If DepositToAccountRef_ListID <> "" Or DepositToAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("DepositToAccountRef")
                    If DepositToAccountRef_ListID <> "" Then .CreateElement("ListID", DepositToAccountRef_ListID)
                    If DepositToAccountRef_FullName <> "" Then .CreateElement("FullName", DepositToAccountRef_FullName)
                    .EndAggregate("DepositToAccountRef")
                End If
                If PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("PaymentMethodRef")
                    If PaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PaymentMethodRef_ListID)
                    If PaymentMethodRef_FullName <> "" Then .CreateElement("FullName", PaymentMethodRef_FullName)
                    .EndAggregate("PaymentMethodRef")
                End If
                ' This is the last element of the add body, and it has no counterpart in
                ' BuildXml_ModRq.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
            End With
            ' "" means every set field was written. On an exception, the elements written before
            ' the failure stay in gXmlBuilder, because nothing here removes them.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ItemPayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemPayment", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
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
                ' These are guarded like the other fields, so they appear only when set. Running
                ' CheckBeforeSend_ModRq first is what ensures both are present.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                ' From here on, the element order matches BuildXml_AddRq except that ExternalGUID
                ' is absent.
                If Name <> "" Then .CreateElement("Name", Name)
                If BarCodeValue <> "" Then
                    .OpenAggregateOnly("BarCode")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If
                ' IsActive is formatted the same way as on add, so "" leaves the stored active
                ' state unchanged.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If ItemDesc <> "" Then .CreateElement("ItemDesc", ItemDesc)
                If DepositToAccountRef_ListID <> "" Or DepositToAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("DepositToAccountRef")
                    If DepositToAccountRef_ListID <> "" Then .CreateElement("ListID", DepositToAccountRef_ListID)
                    If DepositToAccountRef_FullName <> "" Then .CreateElement("FullName", DepositToAccountRef_FullName)
                    .EndAggregate("DepositToAccountRef")
                End If
                If PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("PaymentMethodRef")
                    If PaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PaymentMethodRef_ListID)
                    If PaymentMethodRef_FullName <> "" Then .CreateElement("FullName", PaymentMethodRef_FullName)
                    .EndAggregate("PaymentMethodRef")
                End If
            End With
            ' A return of "" here means the whole body was written. A caller that got "" from
            ' BuildXml_ModRq can go on to send the request.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemPayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemPayment", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' As in the add builder, the returned message is not "", and any elements already
            ' written for this record stay in gXmlBuilder.
            Return ex.Message
        End Try
    End Function

End Class
