' A vendor credit record is loaded from a database row into plain string fields, validated, and
' written as XML elements into the shared gXmlBuilder for either an add or a modify request.
' SetDataFromDB runs first: it fills every field and sets gIDKEYUpdating, which all later error
' logs use to name the record. CheckBeforeSend_AddRq or CheckBeforeSend_ModRq then returns
' accumulated error text, where an empty string means the record passed. BuildXml_AddRq or
' BuildXml_ModRq appends header elements and then the expense and item lines, which write their
' own XML. The line lists are public and filled by the caller.
Option Strict Off
Option Explicit On

Imports EDI.Constant

Public Class VendorCredit

    ' Linked txn
    Public linkedTxnList As New List(Of LinkedTxn)

    ''' <summary>
    ''' Expense lines are validated by CheckBeforeSend_ModRq and written after all header elements,
    ''' sorted by SeqNum when gSortRecordsBySeqNum is True.
    ''' </summary>
    Public expenseLineRetList As New List(Of ExpenseLineRet)
    ''' <summary>
    ''' Item lines are handled like expense lines but written after them, so every expense line
    ''' precedes every item line in the output.
    ''' </summary>
    Public itemLineRetList As New List(Of ItemLineRet)
    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)

    ''' <summary>
    ''' Every scalar field holds text as read, and "" means absent: the build methods skip any
    ''' element whose field is "". CreditAmount, OpenAmount, TxnNumber, the time stamps and the
    ''' currency reference are loaded but never written by this class.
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
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public TxnDate As String = ""
    Public CreditAmount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    Public CreditAmountInHomeCurrency As String = ""
    Public RefNumber As String = ""
    Public Memo As String = ""
    Public OpenAmount As String = ""
    Public ExternalGUID As String = ""

    Public UserData As String = ""
    ''' <summary>
    ''' Stored lowercased by SetDataFromDB, so a column value "Add" becomes "add".
    ''' </summary>
    Public Operation As String = ""

#Region "ReadFromDB"

    ''' <summary>
    ''' dr is late bound as Object (Option Strict Off), so anything indexable by column name works,
    ''' and each value is implicitly converted to String on assignment.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' Each column follows the same pattern: DBNull becomes "", so later checks treat a
            ' null column and an empty one alike.
            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If
            ' Set right after TxnID so that any later failure in this or another method logs this
            ' record's key. If reading TxnID itself throws, the global still holds the previous
            ' record's key.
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

            If IsDBNull(dr("TxnDate")) Then
                TxnDate = ""
            Else
                TxnDate = dr("TxnDate")
            End If

            If IsDBNull(dr("CreditAmount")) Then
                CreditAmount = ""
            Else
                CreditAmount = dr("CreditAmount")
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

            If IsDBNull(dr("CreditAmountInHomeCurrency")) Then
                CreditAmountInHomeCurrency = ""
            Else
                CreditAmountInHomeCurrency = dr("CreditAmountInHomeCurrency")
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
                ' LCase normalizes case only; any other text, including surrounding spaces, is
                ' kept as is.
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            ' The exception is logged and recorded but not rethrown, and the Sub has no result, so
            ' the caller cannot see the failure. Fields read before the bad column hold new
            ' values, while later ones keep whatever they held before.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub


#End Region

#Region "XML"
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim errormessage As String = ""

            ' Only the vendor is required for an add; either a ListID or a FullName satisfies the
            ' check.
            If VendorRef_ListID = "" And VendorRef_FullName = "" Then
                errormessage = errormessage & "To add a VendorCredit, you need to enter a vendor ListID or FullName."
            End If

            Return errormessage

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            ' The exception text is returned like a validation message, so any non-empty result
            ' means "do not send", whatever its cause.
            Return ex.Message
        End Try
    End Function

    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim errormessage As String = ""

            If TxnID = "" Then
                ' Messages are joined with no separator, so a record missing both TxnID and
                ' EditSequence gets the two sentences run together.
                errormessage = errormessage & "To update a VendorCredit record, you have to provide a valid TxnID."
            End If

            If EditSequence = "" Then
                errormessage = errormessage & "To update a VendorCredit record, you have to provide a valid EditSequence."
            End If

            ' Each expense line and item line runs its own modify check and receives the message
            ' built so far.
            For Each ExpenseLineRet In expenseLineRetList
                ExpenseLineRet.CheckBeforeSend_ModRq(errormessage)
            Next

            For Each ItemLineRet In itemLineRetList
                ItemLineRet.CheckBeforeSend_ModRq(errormessage)
            Next

            Return errormessage

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Only child elements are written; no enclosing request aggregate is opened or closed here.
    ''' Elements are emitted in this fixed order, so moving a block changes the sequence of the
    ''' output.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try

            With gXmlBuilder

                If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorRef")

                    ' ListID takes precedence: with ListID "A1" and FullName "B", only ListID "A1"
                    ' is written, and FullName appears only when ListID is "".
                    If VendorRef_ListID <> "" Then
                        .CreateElement("ListID", VendorRef_ListID)
                    End If

                    If VendorRef_FullName <> "" And VendorRef_ListID = "" Then
                        .CreateElement("FullName", VendorRef_FullName)
                    End If

                    .EndAggregate("VendorRef")
                End If

                ' APAccountRef follows the same ListID-over-FullName rule and is omitted when both
                ' parts are "".
                If APAccountRef_ListID <> "" Or APAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("APAccountRef")

                    If APAccountRef_ListID <> "" Then
                        .CreateElement("ListID", APAccountRef_ListID)
                    End If

                    If APAccountRef_FullName <> "" And APAccountRef_ListID = "" Then
                        .CreateElement("FullName", APAccountRef_FullName)
                    End If

                    .EndAggregate("APAccountRef")
                End If

                If TxnDate <> "" Then
                    ' QBFormatDate is called once to test the value and again to write it. A date
                    ' it cannot format yields "" and is silently dropped rather than reported.
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If


                If RefNumber <> "" Then
                    .CreateElement("RefNumber", RefNumber)
                End If

                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If

                If IsTaxIncluded <> "" Then
                    ' The stored text goes through QBFormatBoolean rather than being written raw.
                    .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                End If

                ' SalesTaxCodeRef uses the same ListID-over-FullName rule as the other references.
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")

                    If SalesTaxCodeRef_ListID <> "" Then
                        .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    End If

                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then
                        .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    End If

                    .EndAggregate("SalesTaxCodeRef")
                End If

                If ExchangeRate <> "" Then
                    ' Decimal.Parse uses the current culture and throws on text such as "abc". The
                    ' exception jumps to the Catch, leaving the elements already written in
                    ' gXmlBuilder.
                    .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If

                If ExternalGUID <> "" Then
                    .CreateElement("ExternalGUID", ExternalGUID)
                End If

                ' The sort replaces expenseLineRetList with a new list before the loop, so lines
                ' are emitted in ascending SeqNum order. Order By is stable, so lines with equal
                ' SeqNum keep their original order.
                If gSortRecordsBySeqNum = True Then
                    SortExpenseLineRetBySeqNum()
                End If

                For Each ExpenseLineRet In expenseLineRetList
                    ExpenseLineRet.BuildXml_AddRq()
                Next

                ' Item lines are sorted separately from expense lines; SeqNum orders only within
                ' each list.
                If gSortRecordsBySeqNum = True Then
                    SortItemLineRetBySeqNum()
                End If

                For Each ItemLineRet In itemLineRetList
                    ItemLineRet.BuildXml_AddRq()
                Next

            End With

            ' An empty result means the elements were written without an exception.
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            ' Nothing written before the failure is removed from gXmlBuilder, so the shared
            ' builder may hold a partial record.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The output matches BuildXml_AddRq except that TxnID and EditSequence come first and the
    ''' lines use their modify builders.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try

            With gXmlBuilder

                ' Both identifiers are skipped when empty; only CheckBeforeSend_ModRq reports them
                ' as missing, so building without that check produces a request without them.
                If TxnID <> "" Then
                    .CreateElement("TxnID", TxnID)
                End If

                If EditSequence <> "" Then
                    .CreateElement("EditSequence", EditSequence)
                End If

                If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorRef")

                    If VendorRef_ListID <> "" Then
                        .CreateElement("ListID", VendorRef_ListID)
                    End If

                    If VendorRef_FullName <> "" And VendorRef_ListID = "" Then
                        .CreateElement("FullName", VendorRef_FullName)
                    End If

                    .EndAggregate("VendorRef")
                End If

                If APAccountRef_ListID <> "" Or APAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("APAccountRef")

                    If APAccountRef_ListID <> "" Then
                        .CreateElement("ListID", APAccountRef_ListID)
                    End If

                    If APAccountRef_FullName <> "" And APAccountRef_ListID = "" Then
                        .CreateElement("FullName", APAccountRef_FullName)
                    End If

                    .EndAggregate("APAccountRef")
                End If

                If TxnDate <> "" Then
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If


                If RefNumber <> "" Then
                    .CreateElement("RefNumber", RefNumber)
                End If

                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If

                If IsTaxIncluded <> "" Then
                    .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                End If

                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")

                    If SalesTaxCodeRef_ListID <> "" Then
                        .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    End If

                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then
                        .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    End If

                    .EndAggregate("SalesTaxCodeRef")
                End If

                If ExchangeRate <> "" Then
                    .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If

                If ExternalGUID <> "" Then
                    .CreateElement("ExternalGUID", ExternalGUID)
                End If

                ' Sorting is repeated here so a modify request gets the same line order as an add
                ' request.
                If gSortRecordsBySeqNum = True Then
                    SortExpenseLineRetBySeqNum()
                End If

                For Each ExpenseLineRet In expenseLineRetList
                    ExpenseLineRet.BuildXml_ModRq()
                Next

                If gSortRecordsBySeqNum = True Then
                    SortItemLineRetBySeqNum()
                End If

                For Each ItemLineRet In itemLineRetList
                    ItemLineRet.BuildXml_ModRq()
                Next

            End With

            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

#End Region


#Region "Common"

    ''' <summary>
    ''' Called only from the build methods, just before expense lines are emitted.
    ''' </summary>
    Private Sub SortExpenseLineRetBySeqNum()
        Try
            ' The LINQ query builds a new sorted list and reassigns the field, so references taken
            ' to the old list before the call do not see the new order.
            expenseLineRetList = (From ExpenseLineRet In expenseLineRetList Order By ExpenseLineRet.SeqNum Ascending Select ExpenseLineRet).ToList()

        Catch ex As Exception
            ' If sorting fails, the list keeps its previous order and the build method goes on
            ' writing the lines unsorted.
            glog.LogEntry(gError, ex.Message & ". Method: SortExpenseLineRetBySeqNum. VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "SortEstimateLineRetBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    Private Sub SortItemLineRetBySeqNum()
        Try
            ' Item lines are reordered the same way as expense lines, by ascending SeqNum into a
            ' new list.
            itemLineRetList = (From ItemLineRet In itemLineRetList Order By ItemLineRet.SeqNum Ascending Select ItemLineRet).ToList()

        Catch ex As Exception
            ' A failure here is logged and the item lines are then emitted in their existing
            ' order.
            glog.LogEntry(gError, ex.Message & ". Method: Private Sub SortItemLineRetBySeqNum(). VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "Private Sub SortItemLineRetBySeqNum()", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

#End Region
End Class
