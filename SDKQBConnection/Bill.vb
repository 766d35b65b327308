''' <summary>
''' Holds one vendor bill as flat string fields plus child lists of linked transactions and expense
''' and item lines. SetDataFromDB fills the fields from a database row, turning database nulls into
''' empty strings, and stores the TxnID in the global gIDKEYUpdating so that every error this class
''' logs names the bill. The two CheckBeforeSend functions return an empty string when the fields
''' they test are present, or else the joined messages. The two BuildXml functions write the bill's
''' elements, and then each child line's, into the shared gXmlBuilder. An empty string means "not
''' supplied" throughout and leaves the matching element out. Each method catches its own exceptions
''' and reports them through glog and NewError, and the functions return the exception text.
''' </summary>
Public Class Bill

    ''' <summary>
    ''' Child collections filled by the caller. The build methods sort these by SeqNum and emit them
    ''' after the header fields, so their order in the request follows SeqNum and not the order they
    ''' were added.
    ''' </summary>
    Public linkedTxnList As New List(Of LinkedTxn)
    ''' <summary>
    ''' Expense lines. Together with itemLineRetList, at least one entry is required by both check
    ''' methods.
    ''' </summary>
    Public expenseLineRetList As New List(Of ExpenseLineRet)
    Public itemLineRetList As New List(Of ItemLineRet)
    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)
    ''' <summary>
    ''' Every scalar field starts as an empty string, and SetDataFromDB stores an empty string for a
    ''' null column. The build methods test each field against an empty string, so a field that
    ''' stays empty produces no element at all.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public VendorRef_ListID As String = ""
    Public VendorRef_FullName As String = ""
    Public APAccountRef_ListID As String = ""
    Public APAccountRef_FullName As String = ""
    Public TxnDate As String = ""
    Public DueDate As String = ""
    Public AmountDue As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    ''' <summary>
    ''' Read only by BuildXml_ModRq. Any non-empty value there sends the clear flag in place of the
    ''' matching line list.
    ''' </summary>
    Public ClearExpenseLines As String = ""
    Public ClearItemLines As String = ""
    Public AmountDueInHomeCurrency As String = ""
    Public RefNumber As String = ""
    Public TermsRef_ListID As String = ""
    Public TermsRef_FullName As String = ""
    Public Memo As String = ""
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public IsPaid As String = ""
    Public VendorAddress_Addr1 As String = ""
    Public VendorAddress_Addr2 As String = ""
    Public VendorAddress_Addr3 As String = ""
    Public VendorAddress_Addr4 As String = ""
    Public VendorAddress_Addr5 As String = ""
    Public VendorAddress_City As String = ""
    Public VendorAddress_State As String = ""
    Public VendorAddress_PostalCode As String = ""
    Public VendorAddress_Country As String = ""
    Public VendorAddress_Note As String = ""
    Public OpenAmount As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Stored in lower case by SetDataFromDB, so "ADD" and "Add" both become "add".
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Reads each column by name from the late-bound row and assigns it in the same order as the
    ''' fields are declared. If a column is missing or cannot be converted, the exception stops the
    ''' copy at that column. The fields already assigned keep their new values, and the rest keep
    ''' whatever they held before. The error is logged, not rethrown.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' Each column follows the same pattern: a DBNull becomes an empty string, and any
            ' other value is converted to String on assignment. A numeric or date column therefore
            ' arrives as text, for example an AmountDue of 125.5 becomes the string "125.5".
            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If
            ' Set right after TxnID is read, so a failure on any later column, and the logs from
            ' every other method of this bill, are tagged with this TxnID. A failure while reading
            ' TxnID itself is logged with whatever value the global held before.
            gIDKEYUpdating = TxnID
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
            If IsDBNull(dr("VendorRef_ListID")) Then
                VendorRef_ListID = ""
            Else
                VendorRef_ListID = dr("VendorRef_ListID")
            End If
            If IsDBNull(dr("VendorRef_FullName")) Then
                VendorRef_FullName = ""
            Else
                VendorRef_FullName = dr("VendorRef_FullName")
            End If
            If IsDBNull(dr("APAccountRef_ListID")) Then
                APAccountRef_ListID = ""
            Else
                APAccountRef_ListID = dr("APAccountRef_ListID")
            End If
            If IsDBNull(dr("APAccountRef_FullName")) Then
                APAccountRef_FullName = ""
            Else
                APAccountRef_FullName = dr("APAccountRef_FullName")
            End If
            If IsDBNull(dr("TxnDate")) Then
                TxnDate = ""
            Else
                TxnDate = dr("TxnDate")
            End If
            If IsDBNull(dr("DueDate")) Then
                DueDate = ""
            Else
                DueDate = dr("DueDate")
            End If
            If IsDBNull(dr("AmountDue")) Then
                AmountDue = ""
            Else
                AmountDue = dr("AmountDue")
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
            If IsDBNull(dr("ClearExpenseLines")) Then
                ClearExpenseLines = ""
            Else
                ClearExpenseLines = dr("ClearExpenseLines")
            End If
            If IsDBNull(dr("ClearItemLines")) Then
                ClearItemLines = ""
            Else
                ClearItemLines = dr("ClearItemLines")
            End If
            If IsDBNull(dr("AmountDueInHomeCurrency")) Then
                AmountDueInHomeCurrency = ""
            Else
                AmountDueInHomeCurrency = dr("AmountDueInHomeCurrency")
            End If
            If IsDBNull(dr("RefNumber")) Then
                RefNumber = ""
            Else
                RefNumber = dr("RefNumber")
            End If
            If IsDBNull(dr("TermsRef_ListID")) Then
                TermsRef_ListID = ""
            Else
                TermsRef_ListID = dr("TermsRef_ListID")
            End If
            If IsDBNull(dr("TermsRef_FullName")) Then
                TermsRef_FullName = ""
            Else
                TermsRef_FullName = dr("TermsRef_FullName")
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
            If IsDBNull(dr("IsPaid")) Then
                IsPaid = ""
            Else
                IsPaid = dr("IsPaid")
            End If
            If IsDBNull(dr("VendorAddress_Addr1")) Then
                VendorAddress_Addr1 = ""
            Else
                VendorAddress_Addr1 = dr("VendorAddress_Addr1")
            End If
            If IsDBNull(dr("VendorAddress_Addr2")) Then
                VendorAddress_Addr2 = ""
            Else
                VendorAddress_Addr2 = dr("VendorAddress_Addr2")
            End If
            If IsDBNull(dr("VendorAddress_Addr3")) Then
                VendorAddress_Addr3 = ""
            Else
                VendorAddress_Addr3 = dr("VendorAddress_Addr3")
            End If
            If IsDBNull(dr("VendorAddress_Addr4")) Then
                VendorAddress_Addr4 = ""
            Else
                VendorAddress_Addr4 = dr("VendorAddress_Addr4")
            End If
            If IsDBNull(dr("VendorAddress_Addr5")) Then
                VendorAddress_Addr5 = ""
            Else
                VendorAddress_Addr5 = dr("VendorAddress_Addr5")
            End If
            If IsDBNull(dr("VendorAddress_City")) Then
                VendorAddress_City = ""
            Else
                VendorAddress_City = dr("VendorAddress_City")
            End If
            If IsDBNull(dr("VendorAddress_State")) Then
                VendorAddress_State = ""
            Else
                VendorAddress_State = dr("VendorAddress_State")
            End If
            If IsDBNull(dr("VendorAddress_PostalCode")) Then
                VendorAddress_PostalCode = ""
            Else
                VendorAddress_PostalCode = dr("VendorAddress_PostalCode")
            End If
            If IsDBNull(dr("VendorAddress_Country")) Then
                VendorAddress_Country = ""
            Else
                VendorAddress_Country = dr("VendorAddress_Country")
            End If
            If IsDBNull(dr("VendorAddress_Note")) Then
                VendorAddress_Note = ""
            Else
                VendorAddress_Note = dr("VendorAddress_Note")
            End If
            If IsDBNull(dr("OpenAmount")) Then
                OpenAmount = ""
            Else
                OpenAmount = dr("OpenAmount")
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
                ' Lower-cased so that the stored value has a single casing whatever the row
                ' contained.
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            ' Logs the failure and records it through NewError, and the sub returns normally. The
            ' caller gets no signal apart from these records and the fields that were left
            ' unfilled.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the minimum needed for an add request. Each failed rule appends its message with
    ''' no separator, so an empty result means the bill passed. With no vendor and no lines, both
    ''' sentences come back joined into one string.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim ret As String = ""
            ' A vendor given either by ListID or by FullName is enough. BuildXml_AddRq opens the
            ' VendorRef aggregate without checking these fields, so this is the only place where
            ' their absence is caught.
            If VendorRef_ListID = "" And VendorRef_FullName = "" Then
                ret &= "To add a bill, you need to enter a vendor ListID or FullName."
            End If
            ' Item group lines do not count here. Only the item and expense lists satisfy this
            ' rule.
            If itemLineRetList.Count = 0 And expenseLineRetList.Count = 0 Then
                ret &= "To add a bill record, you need to add at least one ItemLine or ExpenseLine."
            End If

            Return ret

        Catch ex As Exception
            ' On an exception the message itself is returned, so the caller sees a non-empty
            ' string and treats it the same as a failed validation.
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Validates a modify request. It needs both identifiers and at least one item or expense line,
    ''' and it uses the same empty-means-valid, concatenated-message result as the add check.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ret As String = ""
            ' TxnID and EditSequence are tested only for being non-empty, not for their form.
            ' BuildXml_ModRq emits them only when they are present.
            If TxnID = "" Then
                ret &= "To update a bill record, you have to provide a valid TxnID."
            End If
            If EditSequence = "" Then
                ret &= "To update a bill record, you have to provide a valid EditSequence."
            End If
            ' This rule applies even when ClearExpenseLines or ClearItemLines is set, so a modify
            ' request still needs at least one line in one of the lists.
            If itemLineRetList.Count = 0 And expenseLineRetList.Count = 0 Then
                ret &= "To update a bill record, you need to add at least one ItemLine or ExpenseLine."
            End If
            Return ret

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Appends the add-request body for this bill to the shared builder and returns an empty string
    ''' on success or the exception text on failure. The blocks run in a fixed sequence that becomes
    ''' the element order of the output, so moving a block moves its element in the request.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Dim xmlBldr As XMLBLDR
        Try
            ' Takes the global builder by reference, so every element written below goes into the
            ' document the caller is assembling.
            xmlBldr = gXmlBuilder
            ' VendorRef is always opened here, even when both of its children are empty. Its
            ' presence depends on CheckBeforeSend_AddRq having passed.
            xmlBldr.OpenAggregateOnly("VendorRef")
            If VendorRef_ListID <> "" Then
                xmlBldr.CreateElement("ListID", VendorRef_ListID)
            End If
            If VendorRef_FullName <> "" Then
                xmlBldr.CreateElement("FullName", VendorRef_FullName)
            End If
            xmlBldr.EndAggregate("VendorRef")

            ' The VendorAddress aggregate is written only when at least one address part is
            ' non-empty. Inside it, each part is emitted only when filled, so an address with only
            ' a City gives an aggregate holding just City.
            If VendorAddress_Addr1 <> "" Or VendorAddress_Addr2 <> "" Or VendorAddress_Addr3 <> "" Or VendorAddress_Addr4 <> "" Or VendorAddress_Addr5 <> "" Or VendorAddress_City <> "" _
                    Or VendorAddress_Country <> "" Or VendorAddress_Note <> "" Or VendorAddress_PostalCode <> "" Or VendorAddress_State <> "" Then
                xmlBldr.OpenAggregateOnly("VendorAddress")
                If VendorAddress_Addr1 <> "" Then
                    xmlBldr.CreateElement("Addr1", VendorAddress_Addr1)
                End If
                If VendorAddress_Addr2 <> "" Then
                    xmlBldr.CreateElement("Addr2", VendorAddress_Addr2)
                End If
                If VendorAddress_Addr3 <> "" Then
                    xmlBldr.CreateElement("Addr3", VendorAddress_Addr3)
                End If
                If VendorAddress_Addr4 <> "" Then
                    xmlBldr.CreateElement("Addr4", VendorAddress_Addr4)
                End If
                If VendorAddress_Addr5 <> "" Then
                    xmlBldr.CreateElement("Addr5", VendorAddress_Addr5)
                End If
                If VendorAddress_City <> "" Then
                    xmlBldr.CreateElement("City", VendorAddress_City)
                End If
                If VendorAddress_State <> "" Then
                    xmlBldr.CreateElement("State", VendorAddress_State)
                End If
                If VendorAddress_PostalCode <> "" Then
                    xmlBldr.CreateElement("PostalCode", VendorAddress_PostalCode)
                End If
                If VendorAddress_Country <> "" Then
                    xmlBldr.CreateElement("Country", VendorAddress_Country)
                End If
                If VendorAddress_Note <> "" Then
                    xmlBldr.CreateElement("Note", VendorAddress_Note)
                End If
                xmlBldr.EndAggregate("VendorAddress")
            End If

            ' The reference aggregates here and below (APAccountRef, TermsRef, SalesTaxCodeRef)
            ' follow one rule. They are opened only when ListID or FullName is set, and each child
            ' is written only when it is non-empty, so both children can appear together.
            If APAccountRef_ListID <> "" Or APAccountRef_FullName <> "" Then
                xmlBldr.OpenAggregateOnly("APAccountRef")
                If APAccountRef_ListID <> "" Then
                    xmlBldr.CreateElement("ListID", APAccountRef_ListID)
                End If
                If APAccountRef_FullName <> "" Then
                    xmlBldr.CreateElement("FullName", APAccountRef_FullName)
                End If
                xmlBldr.EndAggregate("APAccountRef")
            End If

            ' QBFormatDate is called once to test its result and again to produce the value. A
            ' date it turns into an empty string is skipped and does not fail the request.
            If TxnDate <> "" Then
                If xmlBldr.QBFormatDate(TxnDate) <> "" Then
                    xmlBldr.CreateElement("TxnDate", xmlBldr.QBFormatDate(TxnDate))
                End If
            End If

            If DueDate <> "" Then
                If xmlBldr.QBFormatDate(DueDate) <> "" Then
                    xmlBldr.CreateElement("DueDate", xmlBldr.QBFormatDate(DueDate))
                End If
            End If
            If RefNumber <> "" Then
                xmlBldr.CreateElement("RefNumber", RefNumber)
            End If

            If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                xmlBldr.OpenAggregateOnly("TermsRef")
                If TermsRef_ListID <> "" Then
                    xmlBldr.CreateElement("ListID", TermsRef_ListID)
                End If
                If TermsRef_FullName <> "" Then
                    xmlBldr.CreateElement("FullName", TermsRef_FullName)
                End If

                xmlBldr.EndAggregate("TermsRef")
            End If

            If Memo <> "" Then
                xmlBldr.CreateElement("Memo", Memo)
            End If

            ' The stored text is passed through QBFormatBoolean, not written as is.
            If IsTaxIncluded <> "" Then
                xmlBldr.CreateElement("IsTaxIncluded", xmlBldr.QBFormatBoolean(IsTaxIncluded))
            End If

            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                xmlBldr.OpenAggregateOnly("SalesTaxCodeRef")
                If SalesTaxCodeRef_ListID <> "" Then
                    xmlBldr.CreateElement("ListID", SalesTaxCodeRef_ListID)
                End If
                If SalesTaxCodeRef_FullName <> "" Then
                    xmlBldr.CreateElement("FullName", SalesTaxCodeRef_FullName)
                End If
                xmlBldr.EndAggregate("SalesTaxCodeRef")
            End If
            ' ExchangeRate is sent only when the multicurrency preference is on. Otherwise a
            ' stored rate is silently left out.
            If Preferences.IsMultiCurrencyOn Then
                If ExchangeRate <> "" Then
                    ' Decimal.Parse uses the current culture. Text it cannot parse throws, which
                    ' ends the build at this point, with the elements written so far already in
                    ' the builder, and returns the exception message.
                    xmlBldr.CreateElement("ExchangeRate", xmlBldr.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
            End If
            If ExternalGUID <> "" Then
                xmlBldr.CreateElement("ExternalGUID", ExternalGUID)
            End If

            ' Sorted in place before the loop, so linkedTxnList itself is reordered by SeqNum.
            ' Each linked transaction adds one LinkToTxnID element carrying only its TxnID.
            SortLinkedTxnBySeqNum()
            For Each lt As LinkedTxn In linkedTxnList
                xmlBldr.CreateElement("LinkToTxnID", lt.TxnID)
            Next
            ' Expense lines are written before item lines. Each line appends its own elements to
            ' the same global builder through its BuildXml_AddRq.
            SortExpenseLineRetBySeqNum()
            For Each er As ExpenseLineRet In expenseLineRetList
                er.BuildXml_AddRq()
            Next
            SortItemLineRetBySeqNum()
            For Each il As ItemLineRet In itemLineRetList
                il.BuildXml_AddRq()
            Next

            ' Clears only the local reference. gXmlBuilder and its contents stay intact for the
            ' caller.
            xmlBldr = Nothing
            Return ""

        Catch ex As Exception
            ' The log and error records use the name BuildXmlAddRq, without an underscore, so
            ' searches for this method's failures must use that spelling.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Appends the modify-request body and follows the same return contract as BuildXml_AddRq. It
    ''' starts with TxnID and EditSequence and does not write linked transactions.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Dim xmlBldr As XMLBLDR
        Try
            xmlBldr = gXmlBuilder
            If TxnID <> "" Then
                xmlBldr.CreateElement("TxnID", TxnID)
            End If

            If EditSequence <> "" Then
                xmlBldr.CreateElement("EditSequence", EditSequence)
            End If
            ' Unlike the add request, VendorRef is optional here and appears only when ListID or
            ' FullName is set, so a modify can leave the vendor as it is.
            If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                xmlBldr.OpenAggregateOnly("VendorRef")
                If VendorRef_ListID <> "" Then
                    xmlBldr.CreateElement("ListID", VendorRef_ListID)
                End If
                If VendorRef_FullName <> "" Then
                    xmlBldr.CreateElement("FullName", VendorRef_FullName)
                End If
                xmlBldr.EndAggregate("VendorRef")
            End If

            If VendorAddress_Addr1 <> "" Or VendorAddress_Addr2 <> "" Or VendorAddress_Addr3 <> "" Or VendorAddress_Addr4 <> "" Or VendorAddress_Addr5 <> "" Or VendorAddress_City <> "" _
                               Or VendorAddress_Country <> "" Or VendorAddress_Note <> "" Or VendorAddress_PostalCode <> "" Or VendorAddress_State <> "" Then
                xmlBldr.OpenAggregateOnly("VendorAddress")
                If VendorAddress_Addr1 <> "" Then
                    xmlBldr.CreateElement("Addr1", VendorAddress_Addr1)
                End If
                If VendorAddress_Addr2 <> "" Then
                    xmlBldr.CreateElement("Addr2", VendorAddress_Addr2)
                End If
                If VendorAddress_Addr3 <> "" Then
                    xmlBldr.CreateElement("Addr3", VendorAddress_Addr3)
                End If
                If VendorAddress_Addr4 <> "" Then
                    xmlBldr.CreateElement("Addr4", VendorAddress_Addr4)
                End If
                If VendorAddress_Addr5 <> "" Then
                    xmlBldr.CreateElement("Addr5", VendorAddress_Addr5)
                End If
                If VendorAddress_City <> "" Then
                    xmlBldr.CreateElement("City", VendorAddress_City)
                End If
                If VendorAddress_State <> "" Then
                    xmlBldr.CreateElement("State", VendorAddress_State)
                End If
                If VendorAddress_PostalCode <> "" Then
                    xmlBldr.CreateElement("PostalCode", VendorAddress_PostalCode)
                End If
                If VendorAddress_Country <> "" Then
                    xmlBldr.CreateElement("Country", VendorAddress_Country)
                End If
                If VendorAddress_Note <> "" Then
                    xmlBldr.CreateElement("Note", VendorAddress_Note)
                End If
                xmlBldr.EndAggregate("VendorAddress")
            End If

            If APAccountRef_ListID <> "" Or APAccountRef_FullName <> "" Then
                xmlBldr.OpenAggregateOnly("APAccountRef")
                If APAccountRef_ListID <> "" Then
                    xmlBldr.CreateElement("ListID", APAccountRef_ListID)
                End If
                If APAccountRef_FullName <> "" Then
                    xmlBldr.CreateElement("FullName", APAccountRef_FullName)
                End If
                xmlBldr.EndAggregate("APAccountRef")
            End If

            If TxnDate <> "" Then
                If xmlBldr.QBFormatDate(TxnDate) <> "" Then
                    xmlBldr.CreateElement("TxnDate", xmlBldr.QBFormatDate(TxnDate))
                End If
            End If

            If DueDate <> "" Then
                If xmlBldr.QBFormatDate(DueDate) <> "" Then
                    xmlBldr.CreateElement("DueDate", xmlBldr.QBFormatDate(DueDate))
                End If
            End If
            If RefNumber <> "" Then
                xmlBldr.CreateElement("RefNumber", RefNumber)
            End If
            If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                xmlBldr.OpenAggregateOnly("TermsRef")
                If TermsRef_ListID <> "" Then
                    xmlBldr.CreateElement("ListID", TermsRef_ListID)
                End If
                If TermsRef_FullName <> "" Then
                    xmlBldr.CreateElement("FullName", TermsRef_FullName)
                End If

                xmlBldr.EndAggregate("TermsRef")
            End If

            If Memo <> "" Then
                xmlBldr.CreateElement("Memo", Memo)
            End If

            If IsTaxIncluded <> "" Then
                xmlBldr.CreateElement("IsTaxIncluded", xmlBldr.QBFormatBoolean(IsTaxIncluded))
            End If

            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                xmlBldr.OpenAggregateOnly("SalesTaxCodeRef")
                If SalesTaxCodeRef_ListID <> "" Then
                    xmlBldr.CreateElement("ListID", SalesTaxCodeRef_ListID)
                End If
                If SalesTaxCodeRef_FullName <> "" Then
                    xmlBldr.CreateElement("FullName", SalesTaxCodeRef_FullName)
                End If
                xmlBldr.EndAggregate("SalesTaxCodeRef")
            End If
            ' The same multicurrency rule and parse behaviour as in the add request apply to
            ' ExchangeRate.
            If Preferences.IsMultiCurrencyOn Then
                If ExchangeRate <> "" Then
                    xmlBldr.CreateElement("ExchangeRate", xmlBldr.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
            End If
            ' Any non-empty ClearExpenseLines takes this branch. Only the formatted flag is
            ' written, and the expense list is neither sorted nor emitted. For example, with
            ' ClearExpenseLines "true" and three expense lines, the output holds ClearExpenseLines
            ' and none of the three lines.
            If ClearExpenseLines <> "" Then
                xmlBldr.CreateElement("ClearExpenseLines", xmlBldr.QBFormatBoolean(ClearExpenseLines))
            Else
                ' When no clear flag is set, each expense line writes its modify form in SeqNum
                ' order.
                SortExpenseLineRetBySeqNum()
                For Each er As ExpenseLineRet In expenseLineRetList
                    er.BuildXml_ModRq()
                Next
            End If
            ' Item lines follow the same either-or rule as expense lines, using ClearItemLines,
            ' and the two flags are independent of each other.
            If ClearItemLines <> "" Then
                xmlBldr.CreateElement("ClearItemLines", xmlBldr.QBFormatBoolean(ClearItemLines))
            Else
                SortItemLineRetBySeqNum()
                For Each il As ItemLineRet In itemLineRetList
                    il.BuildXml_ModRq()
                Next
            End If
            xmlBldr = Nothing
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Replaces the field with a new list ordered by SeqNum. OrderBy is stable, so lines with equal
    ''' SeqNum keep the order they were added in. Any other holder of the old list object does not
    ''' see the new order.
    ''' </summary>
    Private Sub SortExpenseLineRetBySeqNum()
        Try
            ' If SeqNum cannot be read for some line, the exception is logged and the old list
            ' stays in place, and the caller goes on to emit the lines unsorted.
            expenseLineRetList = expenseLineRetList.OrderBy(Function(ExpenseLineRet) ExpenseLineRet.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortExpenseLineRetBySeqNum. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "SortExpenseLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Same stable reorder for item lines. A failure is logged and the original order is kept.
    ''' </summary>
    Private Sub SortItemLineRetBySeqNum()
        Try
            itemLineRetList = itemLineRetList.OrderBy(Function(ItemLineRet) ItemLineRet.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortItemLineRetBySeqNum. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "SortItemLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Same stable reorder for linked transactions, which BuildXml_AddRq calls before emitting the
    ''' LinkToTxnID elements.
    ''' </summary>
    Private Sub SortLinkedTxnBySeqNum()
        Try
            linkedTxnList = linkedTxnList.OrderBy(Function(LinkedTxn) LinkedTxn.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortLinkedTxnBySeqNum. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "SortLinkedTxnBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
