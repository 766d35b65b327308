''' <summary>
''' Holds one deposit line as plain strings, so it can be loaded from a database row, checked, and
''' written into a QuickBooks add or modify request through the shared gXmlBuilder. An empty string
''' marks a field as unset, and the XML builders skip every unset field.
''' </summary>
Public Class DepositLineRet
    ''' <summary>
    ''' Name passed to NewError when this class reports a failure, so logged errors can be traced
    ''' back to the deposit line model.
    ''' </summary>
    Public Const TableNameQB As String = "DepositLineRet"
    Public Const TableNameDB As String = "depositlineret"

    ''' <summary>
    ''' In BuildXml_AddRq a non-empty TxnID is written as PaymentTxnID and switches the add request
    ''' into payment-link mode.
    ''' </summary>
    Public TxnID As String = ""                     'Length=36; Type=UUIDTYPE
    Public TxnType As String = ""                   'Length=; Type=
    Public TxnLineID As String = ""                 'Length=36; Type=UUIDTYPE
    Public PaymentTxnLineID As String = ""          'Length=36; Type=UUIDTYPE
    Public EntityRef_ListID As String = ""          'Length=36; Type=IDTYPE
    Public EntityRef_FullName As String = ""        'Length=41; Type=STRTYPE
    Public AccountRef_ListID As String = ""         'Length=36; Type=IDTYPE
    Public AccountRef_FullName As String = ""       'Length=209; Type=STRTYPE
    Public Memo As String = ""                      'Length=4095; Type=STRTYPE
    Public CheckNumber As String = ""               'Length=25; Type=STRTYPE
    Public PaymentMethodRef_ListID As String = ""   'Length=36; Type=IDTYPE
    Public PaymentMethodRef_FullName As String = "" 'Length=31; Type=STRTYPE
    Public ClassRef_ListID As String = ""           'Length=36; Type=IDTYPE
    Public ClassRef_FullName As String = ""         'Length=159; Type=STRTYPE
    ''' <summary>
    ''' Kept as text and only turned into a number by Decimal.Parse when XML is built, so a
    ''' non-numeric value fails there rather than when the field is set.
    ''' </summary>
    Public Amount As String = ""                    'Length=; Type=AMTTYPE
    Public PARENT_IDKEY As String = ""              'Length=8; Type=IDKEY
    ''' <summary>
    ''' Minus one means no sequence number, whether the column was null or never loaded.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Copies each column of the row into the matching field, turning DBNull into an empty string.
    ''' The row is late-bound and read by column name, so a missing column throws. The fields
    ''' already copied keep their new values, and the rest keep their old ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            If IsDBNull(dr("TxnType")) Then TxnType = "" Else TxnType = dr("TxnType")
            If IsDBNull(dr("TxnLineID")) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If IsDBNull(dr("PaymentTxnLineID")) Then PaymentTxnLineID = "" Else PaymentTxnLineID = dr("PaymentTxnLineID")
            If IsDBNull(dr("EntityRef_ListID")) Then EntityRef_ListID = "" Else EntityRef_ListID = dr("EntityRef_ListID")
            If IsDBNull(dr("EntityRef_FullName")) Then EntityRef_FullName = "" Else EntityRef_FullName = dr("EntityRef_FullName")
            If IsDBNull(dr("AccountRef_ListID")) Then AccountRef_ListID = "" Else AccountRef_ListID = dr("AccountRef_ListID")
            If IsDBNull(dr("AccountRef_FullName")) Then AccountRef_FullName = "" Else AccountRef_FullName = dr("AccountRef_FullName")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("CheckNumber")) Then CheckNumber = "" Else CheckNumber = dr("CheckNumber")
            If IsDBNull(dr("PaymentMethodRef_ListID")) Then PaymentMethodRef_ListID = "" Else PaymentMethodRef_ListID = dr("PaymentMethodRef_ListID")
            If IsDBNull(dr("PaymentMethodRef_FullName")) Then PaymentMethodRef_FullName = "" Else PaymentMethodRef_FullName = dr("PaymentMethodRef_FullName")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            ' The inner handler keeps a bad SeqNum from reaching NewError. A failed parse is only
            ' logged, and SeqNum keeps whatever value it had before.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    ' Goes through CStr so numeric and text columns both parse. For example "7"
                    ' gives 7, while "7.5" or "abc" throws into the handler below.
                    SeqNum = Integer.Parse(CStr(dr("SeqNum")))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. DepositLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Appends a message to BeforeSend rather than replacing it, so one string can gather problems
    ''' from several checks. The test passes if TxnID is set, or if either AccountRef field is set.
    ''' The message calls TxnID PaymentTxnID because that is the element BuildXml_AddRq writes it
    ''' as.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            ' With TxnID empty and only AccountRef_FullName set, the test is False and nothing is
            ' added.
            If TxnID = "" And (AccountRef_ListID = "" And AccountRef_FullName = "") Then BeforeSend += "To add a DepositLineRet, you need to enter either PaymentTxnID or (AccountRef ListID or FullName)."
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. DepositLineRet", gMyName, False)
            ' An exception in the check is also appended, so the caller sees the failure as text
            ' in BeforeSend.
            BeforeSend += ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Modify requests must name the existing line, so TxnLineID is the only required field here.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            If TxnLineID = "" Then BeforeSend += "To update a DepositLineRet, you need to enter TxnLineID."
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. DepositLineRet", gMyName, False)
            BeforeSend += ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a DepositLineAdd aggregate into the shared gXmlBuilder at its current position, so
    ''' the caller must already have opened the enclosing deposit aggregate. The Open and End calls
    ''' for each aggregate must stay paired.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("DepositLineAdd", "", "", "")
                ' Payment-link mode writes PaymentTxnID and an optional PaymentTxnLineID, and
                ' ignores every other field, Amount included. The Else branch builds a stand-alone
                ' line from the reference and value fields.
                If TxnID <> "" Then
                    .CreateElement("PaymentTxnID", TxnID)
                    If PaymentTxnLineID <> "" Then .CreateElement("PaymentTxnLineID", PaymentTxnLineID)
                Else
                    ' The same pattern repeats for each reference: write the aggregate only if
                    ' ListID or FullName is set, and prefer ListID. If both are set, only ListID
                    ' is written, so the two never appear together.
                    If EntityRef_ListID <> "" Or EntityRef_FullName <> "" Then
                        .OpenAggregateOnly("EntityRef", "", "", "")
                        If EntityRef_ListID <> "" Then .CreateElement("ListID", EntityRef_ListID)
                        If EntityRef_FullName <> "" And EntityRef_ListID = "" Then .CreateElement("FullName", EntityRef_FullName)
                        .EndAggregate("EntityRef")
                    End If
                    If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                        .OpenAggregateOnly("AccountRef", "", "", "")
                        If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                        If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
                        .EndAggregate("AccountRef")
                    End If
                    ' These elements are written in a fixed order: EntityRef, AccountRef, Memo,
                    ' CheckNumber, PaymentMethodRef, ClassRef, then Amount. Changing the order
                    ' changes the XML produced.
                    If Memo <> "" Then .CreateElement("Memo", Memo)
                    If CheckNumber <> "" Then .CreateElement("CheckNumber", CheckNumber)
                    If PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "" Then
                        .OpenAggregateOnly("PaymentMethodRef", "", "", "")
                        If PaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PaymentMethodRef_ListID)
                        If PaymentMethodRef_FullName <> "" And PaymentMethodRef_ListID = "" Then .CreateElement("FullName", PaymentMethodRef_FullName)
                        .EndAggregate("PaymentMethodRef")
                    End If
                    If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                        .OpenAggregateOnly("ClassRef", "", "", "")
                        If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                        If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                        .EndAggregate("ClassRef")
                    End If
                    ' The amount is parsed and then formatted by the builder's
                    ' QBFormatDecimalTotal. For example "12.5" parses to 12.5 and is formatted by
                    ' that method.
                    If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                End If
                .EndAggregate("DepositLineAdd")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. DepositLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a DepositLineMod aggregate with TxnLineID first, then the same optional elements and
    ''' ordering as the stand-alone add branch, with no payment-link branch. Because empty fields
    ''' are skipped, this request cannot set a field to empty. Leaving a field empty just leaves it
    ''' out of the request.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("DepositLineMod", "", "", "")
                ' CheckBeforeSend_ModRq should run first, since this line still builds a request
                ' without TxnLineID if it is empty.
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
                If EntityRef_ListID <> "" Or EntityRef_FullName <> "" Then
                    .OpenAggregateOnly("EntityRef", "", "", "")
                    If EntityRef_ListID <> "" Then .CreateElement("ListID", EntityRef_ListID)
                    If EntityRef_FullName <> "" And EntityRef_ListID = "" Then .CreateElement("FullName", EntityRef_FullName)
                    .EndAggregate("EntityRef")
                End If
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If
                If Memo <> "" Then .CreateElement("Memo", Memo)
                If CheckNumber <> "" Then .CreateElement("CheckNumber", CheckNumber)
                If PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("PaymentMethodRef", "", "", "")
                    If PaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PaymentMethodRef_ListID)
                    If PaymentMethodRef_FullName <> "" And PaymentMethodRef_ListID = "" Then .CreateElement("FullName", PaymentMethodRef_FullName)
                    .EndAggregate("PaymentMethodRef")
                End If
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                ' Same parsing as in the add request: a non-numeric Amount goes to the handler
                ' below.
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                .EndAggregate("DepositLineMod")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. DepositLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
''' <summary>
''' Holds one row for the error table. The fields map to its columns by name, and every value, the
''' timestamp included, is stored as a string.
''' </summary>
Public Class ErrorClass
    Public Const TableNameDB As String = "error_table"

    ''' <summary>
    ''' Kept as text, so whatever writes the row must supply it in a form the column accepts.
    ''' </summary>
    Public TimeCreated As String = ""                       'length=; type=DATETIMETYPE; col4=
    Public IDKEY As String = ""                             'length=; type=AUTOINCREMENT; col4=Yes
    Public TableName As String = ""                         'length=50; type=STRTYPE; col4=
    Public FunctionFail As String = ""                      'length=50; type=STRTYPE; col4=
    ''' <summary>
    ''' Sized at 500 characters, so exception text longer than that may need trimming before it is
    ''' stored.
    ''' </summary>
    Public ErrorMessage As String = ""                      'length=500; type=STRTYPE; col4=

End Class
