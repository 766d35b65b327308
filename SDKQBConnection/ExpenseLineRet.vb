''' <summary>
''' One expense line of a bill, check, credit card charge or credit, item receipt or vendor credit.
''' Every field is text and "" means not set, so the builders leave empty fields out.
''' </summary>
Public Class ExpenseLineRet

    ''' <summary>
    ''' Identifies an existing line in QuickBooks. Only BuildXml_ModRq writes it, and
    ''' CheckBeforeSend_ModRq rejects the line when it is empty. BuildXml_AddRq never writes it.
    ''' </summary>
    Public TxnLineID As String = ""
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    ''' <summary>
    ''' Held as text and turned into a number only when XML is built, by Decimal.Parse followed by
    ''' QBFormatDecimal.
    ''' </summary>
    Public Amount As String = ""
    Public Memo As String = ""
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public BillableStatus As String = ""
    Public SalesRepRef_ListID As String = ""
    Public SalesRepRef_FullName As String = ""
    ''' <summary>
    ''' CustomField1 to CustomField15 are filled by SetDataFromDB, but neither builder writes them
    ''' into the request.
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
    ''' Read from the row with the other columns; nothing in this class uses it after that, and it
    ''' is not written to XML.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 marks a null SeqNum column. SetDataFromDB is the only method here that sets it, and
    ''' neither builder writes it.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Copies one database row into the fields, reading each column by name through late binding. A
    ''' null column becomes "" (or -1 for SeqNum), which the builders treat as not set. Each column
    ''' must be present: the first read that throws stops the copy, so the fields after it keep the
    ''' values they had before the call.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' Non-null values are converted to String by Visual Basic's implicit conversion on
            ' assignment, so a numeric column arrives as its text form.
            If IsDBNull(dr("TxnLineID")) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If IsDBNull(dr("AccountRef_ListID")) Then AccountRef_ListID = "" Else AccountRef_ListID = dr("AccountRef_ListID")
            If IsDBNull(dr("AccountRef_FullName")) Then AccountRef_FullName = "" Else AccountRef_FullName = dr("AccountRef_FullName")
            If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("BillableStatus")) Then BillableStatus = "" Else BillableStatus = dr("BillableStatus")
            If IsDBNull(dr("SalesRepRef_ListID")) Then SalesRepRef_ListID = "" Else SalesRepRef_ListID = dr("SalesRepRef_ListID")
            If IsDBNull(dr("SalesRepRef_FullName")) Then SalesRepRef_FullName = "" Else SalesRepRef_FullName = dr("SalesRepRef_FullName")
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
            ' Integer.Parse receives the column value as text. For example, 3 gives 3, while a
            ' value such as 2.5 throws and lands in the Catch.
            If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
        Catch ex As Exception
            ' This class never sets gIDKEYUpdating, so the log entry and the error record carry
            ' whatever key was last stored there by the code handling the parent record.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ExpenseLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("ExpenseLineRet", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Appends a message to BeforeSend when the line cannot be sent in a modify request.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        ' The result goes back through BeforeSend rather than being returned. That way one string
        ' can collect messages from the parent record and from all of its lines before the caller
        ' decides whether to send.
        Try
            ' Only the line key is required for a modify, so a line with a TxnLineID and nothing
            ' else passes. Messages are appended with no separator, so several failures run
            ' together in BeforeSend.
            If TxnLineID = "" Then BeforeSend &= "To update an ExpenseLine, you need to enter its TxnLineID."
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. ExpenseLineRet: " & gIDKEYUpdating, gMyName, False)
            ' Appending the exception text makes BeforeSend non-empty, so a check that crashed
            ' still blocks the send.
            BeforeSend &= ex.Message
            NewError("ExpenseLineRet", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one ExpenseLineAdd into the shared gXmlBuilder, inside the request the parent has opened.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        ' Writes nothing outside the ExpenseLineAdd element, so the parent must already have
        ' opened its add request in gXmlBuilder and must close it afterwards. There is no return
        ' value, so a failure shows only in the log and through NewError.
        Try
            With gXmlBuilder
                .OpenAggregateOnly("ExpenseLineAdd")
                ' Each reference aggregate is opened only when its ListID or FullName is set, so
                ' no empty AccountRef is written; when both are set, both child elements go out.
                ' The elements follow the order qbXML expects, so a new field must be inserted at
                ' its schema position, not at the end.
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    If AccountRef_FullName <> "" Then .CreateElement("FullName", AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If
                ' Decimal.Parse reads Amount with the current culture's number format. Text that
                ' does not parse throws and jumps to the Catch, skipping every element after this
                ' one.
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Amount)))
                If Memo <> "" Then .CreateElement("Memo", Memo)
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
                ' BillableStatus is copied unchanged, so the stored text must already be a value
                ' QuickBooks accepts.
                If BillableStatus <> "" Then .CreateElement("BillableStatus", BillableStatus)
                If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepRef")
                    If SalesRepRef_ListID <> "" Then .CreateElement("ListID", SalesRepRef_ListID)
                    If SalesRepRef_FullName <> "" Then .CreateElement("FullName", SalesRepRef_FullName)
                    .EndAggregate("SalesRepRef")
                End If
                ' Each OpenAggregateOnly must be matched by an EndAggregate with the same name,
                ' innermost first, for the builder to produce well-formed XML.
                .EndAggregate("ExpenseLineAdd")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ExpenseLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("ExpenseLineRet", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one ExpenseLineMod. TxnLineID names the line being changed.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                ' Uses the same element order and conditions as BuildXml_AddRq, with TxnLineID
                ' placed first so QuickBooks knows which existing line is being changed.
                .OpenAggregateOnly("ExpenseLineMod")
                ' Written only when set. CheckBeforeSend_ModRq is what guarantees that it is set,
                ' so run that check before this builder.
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
                ' Because "" means not set, a field cannot be cleared through this builder: an
                ' empty value is left out instead of being sent as an empty element.
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    If AccountRef_FullName <> "" Then .CreateElement("FullName", AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If
                ' Parsed the same way as in BuildXml_AddRq, using the current culture, and a
                ' non-numeric Amount ends the build in the Catch.
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Amount)))
                If Memo <> "" Then .CreateElement("Memo", Memo)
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
                If BillableStatus <> "" Then .CreateElement("BillableStatus", BillableStatus)
                If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepRef")
                    If SalesRepRef_ListID <> "" Then .CreateElement("ListID", SalesRepRef_ListID)
                    If SalesRepRef_FullName <> "" Then .CreateElement("FullName", SalesRepRef_FullName)
                    .EndAggregate("SalesRepRef")
                End If
                ' Closes the line element only; the enclosing modify request stays open for the
                ' parent and any further lines.
                .EndAggregate("ExpenseLineMod")
            End With
        Catch ex As Exception
            ' Logged under the same gIDKEYUpdating key as the other methods, and reported through
            ' NewError with the method name so the two builders can be told apart.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ExpenseLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("ExpenseLineRet", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
