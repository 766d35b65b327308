''' <summary>
''' Holds one credit-card credit transaction as string fields plus lists of expense and item lines,
''' and turns it into request XML. SetDataFromDB loads the fields from a database row. The matching
''' CheckBeforeSend function is meant to run before a build: it returns an empty string when the
''' required fields are present and error text otherwise. BuildXml_AddRq or BuildXml_ModRq then
''' appends elements to the shared gXmlBuilder, followed by the sorted child lines. Every method
''' catches its own exceptions and logs them through glog and NewError; the functions return the
''' message instead of throwing.
''' </summary>
Public Class CreditCardCredit
#Region "Class Variables"
    ''' <summary>
    ''' These child collections are emitted by the BuildXml methods after the header fields. The
    ''' sort helpers replace the expense and item lists with new sorted lists, so any outside
    ''' reference to the old list object will not see the new order.
    ''' </summary>
    Public expenseLineRetList As New List(Of ExpenseLineRet)
    Public itemLineRetList As New List(Of ItemLineRet)
    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)

    ''' <summary>
    ''' Every field is a string that defaults to "", and "" means absent. The validators treat it as
    ''' missing and the builders skip it. Dates, amounts and flags stay as text and are parsed only
    ''' while the XML is built.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' TxnID and EditSequence are only written by BuildXml_ModRq, and CheckBeforeSend_ModRq
    ''' requires both of them.
    ''' </summary>
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    Public PayeeEntityRef_ListID As String = ""
    Public PayeeEntityRef_FullName As String = ""
    Public TxnDate As String = ""
    Public Amount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' Parsed with Decimal.Parse at build time, which uses the current culture. Text such as "1.25"
    ''' could therefore fail, or be read differently, under a culture that uses a comma as the
    ''' decimal separator.
    ''' </summary>
    Public ExchangeRate As String = ""
    Public AmountInHomeCurrency As String = ""
    Public RefNumber As String = ""
    Public Memo As String = ""
    ''' <summary>
    ''' Must be text that Boolean.Parse accepts, such as "True" or "false" (case-insensitive). A
    ''' value like "1" or "yes" makes the build throw and return the exception message.
    ''' </summary>
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""

    ''' <summary>
    ''' SetDataFromDB stores this lowercased, so a column value of "Add" is held as "add".
    ''' </summary>
    Public Operation As String = ""
#End Region

#Region "CreditCardCredit Functions"
    ''' <summary>
    ''' The row is late-bound (Object), and each column is looked up by name. DBNull becomes "", and
    ''' any other value is converted to String implicitly. If a column is missing or cannot be
    ''' converted, the exception stops the loading there: fields set earlier keep their new values
    ''' and later fields keep their old ones. The error is only logged, so the caller gets no signal
    ''' that the load was partial.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If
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
            If IsDBNull(dr("TxnNumber")) Then
                TxnNumber = ""
            Else
                TxnNumber = dr("TxnNumber")
            End If
            If IsDBNull(dr("AccountRef_ListID")) Then
                AccountRef_ListID = ""
            Else
                AccountRef_ListID = dr("AccountRef_ListID")
            End If
            If IsDBNull(dr("AccountRef_FullName")) Then
                AccountRef_FullName = ""
            Else
                AccountRef_FullName = dr("AccountRef_FullName")
            End If
            If IsDBNull(dr("PayeeEntityRef_ListID")) Then
                PayeeEntityRef_ListID = ""
            Else
                PayeeEntityRef_ListID = dr("PayeeEntityRef_ListID")
            End If
            If IsDBNull(dr("PayeeEntityRef_FullName")) Then
                PayeeEntityRef_FullName = ""
            Else
                PayeeEntityRef_FullName = dr("PayeeEntityRef_FullName")
            End If
            If IsDBNull(dr("TxnDate")) Then
                TxnDate = ""
            Else
                TxnDate = dr("TxnDate")
            End If
            If IsDBNull(dr("Amount")) Then
                Amount = ""
            Else
                Amount = dr("Amount")
            End If
            If IsDBNull(dr("CurrencyRef_ListID")) Then
                CurrencyRef_ListID = ""
            Else
                CurrencyRef_ListID = dr("CurrencyRef_ListID")
            End If
            If IsDBNull(dr("CurrencyRef_FullName")) Then
                CurrencyRef_FullName = ""
            Else
                CurrencyRef_FullName = dr("CurrencyRef_FullName")
            End If
            If IsDBNull(dr("ExchangeRate")) Then
                ExchangeRate = ""
            Else
                ExchangeRate = dr("ExchangeRate")
            End If
            If IsDBNull(dr("AmountInHomeCurrency")) Then
                AmountInHomeCurrency = ""
            Else
                AmountInHomeCurrency = dr("AmountInHomeCurrency")
            End If
            If IsDBNull(dr("RefNumber")) Then
                RefNumber = ""
            Else
                RefNumber = dr("RefNumber")
            End If
            If IsDBNull(dr("Memo")) Then
                Memo = ""
            Else
                Memo = dr("Memo")
            End If
            If IsDBNull(dr("IsTaxIncluded")) Then
                IsTaxIncluded = ""
            Else
                IsTaxIncluded = dr("IsTaxIncluded")
            End If
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then
                SalesTaxCodeRef_ListID = ""
            Else
                SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            End If
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then
                SalesTaxCodeRef_FullName = ""
            Else
                SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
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
                ' Only Operation is lowercased; all other columns are copied as they are.
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            ' The exception is logged and recorded, then swallowed; nothing is rethrown to the
            ' caller.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CreditCardCredit", gMyName, False)
            NewError("CreditCardCredit", "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The only mandatory data for an add is the account reference, and either its ListID or its
    ''' FullName is enough. The function returns "" when the check passes, so callers test for an
    ''' empty result.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim myErrStr As String = ""
            'MANDATORY
            If AccountRef_ListID = "" And AccountRef_FullName = "" Then
                myErrStr = myErrStr & "To add a CreditCardCredit, you need to enter an account ListID or FullName."
            End If
            Return myErrStr
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. CreditCardCredit", gMyName, False)
            NewError("CreditCardCredit", "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' TxnID and EditSequence are checked independently. If both are empty, the two messages are
    ''' joined with no separator between them.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim myErrStr As String = ""
            If TxnID = "" Then
                myErrStr = myErrStr & "To update a CreditCardCredit record, you have to provide a valid TxnID."
            End If
            If EditSequence = "" Then
                myErrStr = myErrStr & "To update a CreditCardCredit record, you have to provide a valid EditSequence."
            End If
            Return myErrStr
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. CreditCardCredit", gMyName, False)
            NewError("CreditCardCredit", "CheckBeforeSend_ModRq", ex.Message, "", Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes only child elements into gXmlBuilder; the surrounding request aggregate must already
    ''' be open on that builder. Elements come out in a fixed order: AccountRef, PayeeEntityRef,
    ''' TxnDate, RefNumber, Memo, IsTaxIncluded, SalesTaxCodeRef, ExchangeRate, ExternalGUID, then
    ''' expense lines, then item lines. Moving a block changes the generated XML. If an exception
    ''' occurs, the elements already written stay in the builder.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            'https://developer-static.intuit.com/qbSDK-current/Common/newOSR/resources/QBXML_v2_12_Win_16724_17237.htm#I2286296
            Dim xmlBlder As XMLBLDR = gXmlBuilder

            ' A reference aggregate is opened only when at least one of its two parts is set. Each
            ' part is then written only if non-empty, so an aggregate never comes out empty.
            If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                xmlBlder.OpenAggregateOnly("AccountRef", "", "", "")
                If AccountRef_ListID <> "" Then xmlBlder.CreateElement("ListID", AccountRef_ListID)
                If AccountRef_FullName <> "" Then xmlBlder.CreateElement("FullName", AccountRef_FullName)
                xmlBlder.EndAggregate("AccountRef")
            End If
            If PayeeEntityRef_ListID <> "" Or PayeeEntityRef_FullName <> "" Then
                xmlBlder.OpenAggregateOnly("PayeeEntityRef", "", "", "")
                If PayeeEntityRef_ListID <> "" Then xmlBlder.CreateElement("ListID", PayeeEntityRef_ListID)
                If PayeeEntityRef_FullName <> "" Then xmlBlder.CreateElement("FullName", PayeeEntityRef_FullName)
                xmlBlder.EndAggregate("PayeeEntityRef")
            End If
            If TxnDate <> "" Then
                ' QBFormatDate is called twice, once for the test and once for the value. The
                ' element is skipped when the date text cannot be formatted into a non-empty
                ' result.
                If xmlBlder.QBFormatDate(TxnDate) <> "" Then xmlBlder.CreateElement("TxnDate", xmlBlder.QBFormatDate(TxnDate))
            End If
            If RefNumber <> "" Then xmlBlder.CreateElement("RefNumber", RefNumber)
            If Memo <> "" Then xmlBlder.CreateElement("Memo", Memo)
            ' Boolean.Parse throws on unrecognised text, which aborts the rest of the build
            ' through the Catch.
            If IsTaxIncluded <> "" Then xmlBlder.CreateElement("IsTaxIncluded", xmlBlder.QBFormatBoolean(Boolean.Parse(IsTaxIncluded)))
            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                xmlBlder.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then xmlBlder.CreateElement("ListID", SalesTaxCodeRef_ListID)
                If SalesTaxCodeRef_FullName <> "" Then xmlBlder.CreateElement("FullName", SalesTaxCodeRef_FullName)
                xmlBlder.EndAggregate("SalesTaxCodeRef")
            End If
            ' For example, "1.25" goes through Decimal.Parse and then QBFormatDecimal before it is
            ' written. Non-numeric text throws and ends the build.
            If ExchangeRate <> "" Then xmlBlder.CreateElement("ExchangeRate", xmlBlder.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
            If ExternalGUID <> "" Then xmlBlder.CreateElement("ExternalGUID", ExternalGUID)
            ' Sorting first makes the child lines come out in SeqNum order whatever order they
            ' were added in. OrderBy is stable, so lines with equal SeqNum keep their insertion
            ' order.
            SortExpenseLineRetBySeqNum()
            For Each ExpenseLineRet In expenseLineRetList
                ' Each expense line writes its own add-form XML into the same shared builder.
                ExpenseLineRet.BuildXml_AddRq()
            Next
            SortItemLineRetBySeqNum()
            For Each ItemLineRet In itemLineRetList
                ItemLineRet.BuildXml_AddRq()
            Next
            'By default, AddRq. To update use BuildXml_ModRq
            xmlBlder = Nothing
            ' An empty return means success; callers distinguish failure by a non-empty message.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. CreditCardCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCredit", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same element layout as BuildXml_AddRq, but it starts with TxnID and EditSequence, does not
    ''' write ExternalGUID, and calls the child lines' modify builders. CheckBeforeSend_ModRq is
    ''' what guarantees that the two identifiers are present.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            'https://developer-static.intuit.com/qbSDK-current/Common/newOSR/resources/QBXML_v2_12_Win_16724_17237.htm#I2286296
            Dim xmlBlder As XMLBLDR = gXmlBuilder

            ' TxnID and EditSequence come first, ahead of every other element, in the modify
            ' output.
            If TxnID <> "" Then xmlBlder.CreateElement("TxnID", TxnID)
            If EditSequence <> "" Then xmlBlder.CreateElement("EditSequence", EditSequence)
            If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                xmlBlder.OpenAggregateOnly("AccountRef", "", "", "")
                If AccountRef_ListID <> "" Then xmlBlder.CreateElement("ListID", AccountRef_ListID)
                If AccountRef_FullName <> "" Then xmlBlder.CreateElement("FullName", AccountRef_FullName)
                xmlBlder.EndAggregate("AccountRef")
            End If
            If PayeeEntityRef_ListID <> "" Or PayeeEntityRef_FullName <> "" Then
                xmlBlder.OpenAggregateOnly("PayeeEntityRef", "", "", "")
                If PayeeEntityRef_ListID <> "" Then xmlBlder.CreateElement("ListID", PayeeEntityRef_ListID)
                If PayeeEntityRef_FullName <> "" Then xmlBlder.CreateElement("FullName", PayeeEntityRef_FullName)
                xmlBlder.EndAggregate("PayeeEntityRef")
            End If
            If TxnDate <> "" Then
                If xmlBlder.QBFormatDate(TxnDate) <> "" Then xmlBlder.CreateElement("TxnDate", xmlBlder.QBFormatDate(TxnDate))
            End If
            If RefNumber <> "" Then xmlBlder.CreateElement("RefNumber", RefNumber)
            If Memo <> "" Then xmlBlder.CreateElement("Memo", Memo)
            If IsTaxIncluded <> "" Then xmlBlder.CreateElement("IsTaxIncluded", xmlBlder.QBFormatBoolean(Boolean.Parse(IsTaxIncluded)))
            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                xmlBlder.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then xmlBlder.CreateElement("ListID", SalesTaxCodeRef_ListID)
                If SalesTaxCodeRef_FullName <> "" Then xmlBlder.CreateElement("FullName", SalesTaxCodeRef_FullName)
                xmlBlder.EndAggregate("SalesTaxCodeRef")
            End If
            If ExchangeRate <> "" Then xmlBlder.CreateElement("ExchangeRate", xmlBlder.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
            SortExpenseLineRetBySeqNum()
            For Each ExpenseLineRet In expenseLineRetList
                ' The child lines use their modify form here, unlike the add path.
                ExpenseLineRet.BuildXml_ModRq()
            Next

            SortItemLineRetBySeqNum()
            For Each ItemLineRet In itemLineRetList
                ItemLineRet.BuildXml_ModRq()
            Next

            'By default, AddRq. To update use BuildXml_ModRq
            xmlBlder = Nothing
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. CreditCardCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCredit", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Reorders the expense lines by SeqNum before they are emitted. On failure the error is logged
    ''' and the list keeps its previous order, and the calling build continues anyway.
    ''' </summary>
    Private Sub SortExpenseLineRetBySeqNum()
        Try
            expenseLineRetList = expenseLineRetList.OrderBy(Function(ExpenseLineRet) ExpenseLineRet.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortExpenseLineRetBySeqNum. CreditCardCredit", gMyName, False)
            NewError("CreditCardCredit", "SortExpenseLineRetBySeqNum", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the expense sort, applied to the item lines. On failure the item list stays in its
    ''' previous order and the build goes on.
    ''' </summary>
    Private Sub SortItemLineRetBySeqNum()
        Try
            itemLineRetList = itemLineRetList.OrderBy(Function(ItemLineRet) ItemLineRet.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortItemLineRetBySeqNum. CreditCardCredit", gMyName, False)
            NewError("CreditCardCredit", "SortItemLineRetBySeqNum", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region
End Class
