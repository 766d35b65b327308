' Holds one check transaction as strings, fills it from a database row and turns it into the body
' of an add or modify request. SetDataFromDB copies each column into the matching field, mapping
' DBNull to an empty string, and records the TxnID in the shared gIDKEYUpdating that every error
' log here reports. CheckBeforeSend_AddRq and CheckBeforeSend_ModRq return a message, empty when
' no rule fails. BuildXml_AddRq and BuildXml_ModRq write elements into the shared gXmlBuilder,
' sort the child lists by SeqNum and let each expense and item line append its own elements. Each
' method catches its own exceptions and logs them through glog and NewError; the functions return
' the message instead of throwing.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports SDKDatabase.BaseDatabase
Public Class Check

    'Instantiate Lists.
    Public linkedTxnList As New List(Of LinkedTxn)
    Public expenseLineRetList As New List(Of ExpenseLineRet)
    Public itemLineRetList As New List(Of ItemLineRet)
    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)
    ''' <summary>
    ''' Its entries become ApplyCheckToTxnAdd or ApplyCheckToTxnMod aggregates, depending on which
    ''' build method runs.
    ''' </summary>
    Public appliedToTxnRetList As New List(Of AppliedToTxnRet)

    'Define the fields for this collection.
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    Public PayeeEntityRef_ListID As String = ""
    Public PayeeEntityRef_FullName As String = ""
    Public RefNumber As String = ""
    Public TxnDate As String = ""
    Public Amount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    Public AmountInHomeCurrency As String = ""
    Public Memo As String = ""
    Public Address_Addr1 As String = ""
    Public Address_Addr2 As String = ""
    Public Address_Addr3 As String = ""
    Public Address_Addr4 As String = ""
    Public Address_Addr5 As String = ""
    Public Address_City As String = ""
    Public Address_State As String = ""
    Public Address_PostalCode As String = ""
    Public Address_Country As String = ""
    Public Address_Note As String = ""
    Public IsToBePrinted As String = ""
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""


    '"grouping" fields. 
    'grouping fields hold data and are used to collection real values, but they will not be used to create an XML request.
    Public Operation As String = ""

    ''' <summary>
    ''' Reads columns by name through late binding, so dr can be any object whose Item accepts a
    ''' column name, such as a DataRow. Every named column must exist: a missing one throws, control
    ''' jumps to the Catch, and the fields after that point keep their previous values while those
    ''' before it are already overwritten. Non-null values are converted to String implicitly, so a
    ''' date or number arrives in the current culture's text form.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' This null test repeats for every column: DBNull becomes "", which the build methods
            ' then treat as absent, so a null column is never sent.
            If IsDBNull(dr.Item("TxnID")) = True Then
                Me.TxnID = ""
            Else
                Me.TxnID = dr.Item("TxnID")
            End If
            ' Set right after TxnID so that a failure on any later column, and errors raised later
            ' in the build methods, are logged against this check. The value is a shared global,
            ' so it always names whichever check was loaded most recently, not necessarily the one
            ' being built.
            gIDKEYUpdating = Me.TxnID
            If IsDBNull(dr.Item("TimeCreated")) = True Then
                Me.TimeCreated = ""
            Else
                Me.TimeCreated = dr.Item("TimeCreated")
            End If
            If IsDBNull(dr.Item("TimeModified")) = True Then
                Me.TimeModified = ""
            Else
                Me.TimeModified = dr.Item("TimeModified")
            End If
            If IsDBNull(dr.Item("EditSequence")) = True Then
                Me.EditSequence = ""
            Else
                Me.EditSequence = dr.Item("EditSequence")
            End If
            If IsDBNull(dr.Item("TxnNumber")) = True Then
                Me.TxnNumber = ""
            Else
                Me.TxnNumber = dr.Item("TxnNumber")
            End If
            If IsDBNull(dr.Item("AccountRef_ListID")) = True Then
                Me.AccountRef_ListID = ""
            Else
                Me.AccountRef_ListID = dr.Item("AccountRef_ListID")
            End If
            If IsDBNull(dr.Item("AccountRef_FullName")) = True Then
                Me.AccountRef_FullName = ""
            Else
                Me.AccountRef_FullName = dr.Item("AccountRef_FullName")
            End If
            If IsDBNull(dr.Item("PayeeEntityRef_ListID")) = True Then
                Me.PayeeEntityRef_ListID = ""
            Else
                Me.PayeeEntityRef_ListID = dr.Item("PayeeEntityRef_ListID")
            End If
            If IsDBNull(dr.Item("PayeeEntityRef_FullName")) = True Then
                Me.PayeeEntityRef_FullName = ""
            Else
                Me.PayeeEntityRef_FullName = dr.Item("PayeeEntityRef_FullName")
            End If
            If IsDBNull(dr.Item("RefNumber")) = True Then
                Me.RefNumber = ""
            Else
                Me.RefNumber = dr.Item("RefNumber")
            End If
            If IsDBNull(dr.Item("TxnDate")) = True Then
                Me.TxnDate = ""
            Else
                Me.TxnDate = dr.Item("TxnDate")
            End If
            If IsDBNull(dr.Item("Amount")) = True Then
                Me.Amount = ""
            Else
                Me.Amount = dr.Item("Amount")
            End If
            If IsDBNull(dr.Item("CurrencyRef_ListID")) = True Then
                Me.CurrencyRef_ListID = ""
            Else
                Me.CurrencyRef_ListID = dr.Item("CurrencyRef_ListID")
            End If
            If IsDBNull(dr.Item("CurrencyRef_FullName")) = True Then
                Me.CurrencyRef_FullName = ""
            Else
                Me.CurrencyRef_FullName = dr.Item("CurrencyRef_FullName")
            End If
            If IsDBNull(dr.Item("ExchangeRate")) = True Then
                Me.ExchangeRate = ""
            Else
                Me.ExchangeRate = dr.Item("ExchangeRate")
            End If
            If IsDBNull(dr.Item("AmountInHomeCurrency")) = True Then
                Me.AmountInHomeCurrency = ""
            Else
                Me.AmountInHomeCurrency = dr.Item("AmountInHomeCurrency")
            End If
            If IsDBNull(dr.Item("Memo")) = True Then
                Me.Memo = ""
            Else
                Me.Memo = dr.Item("Memo")
            End If
            If IsDBNull(dr.Item("Address_Addr1")) = True Then
                Me.Address_Addr1 = ""
            Else
                Me.Address_Addr1 = dr.Item("Address_Addr1")
            End If
            If IsDBNull(dr.Item("Address_Addr2")) = True Then
                Me.Address_Addr2 = ""
            Else
                Me.Address_Addr2 = dr.Item("Address_Addr2")
            End If
            If IsDBNull(dr.Item("Address_Addr3")) = True Then
                Me.Address_Addr3 = ""
            Else
                Me.Address_Addr3 = dr.Item("Address_Addr3")
            End If
            If IsDBNull(dr.Item("Address_Addr4")) = True Then
                Me.Address_Addr4 = ""
            Else
                Me.Address_Addr4 = dr.Item("Address_Addr4")
            End If
            If IsDBNull(dr.Item("Address_Addr5")) = True Then
                Me.Address_Addr5 = ""
            Else
                Me.Address_Addr5 = dr.Item("Address_Addr5")
            End If
            If IsDBNull(dr.Item("Address_City")) = True Then
                Me.Address_City = ""
            Else
                Me.Address_City = dr.Item("Address_City")
            End If
            If IsDBNull(dr.Item("Address_State")) = True Then
                Me.Address_State = ""
            Else
                Me.Address_State = dr.Item("Address_State")
            End If
            If IsDBNull(dr.Item("Address_PostalCode")) = True Then
                Me.Address_PostalCode = ""
            Else
                Me.Address_PostalCode = dr.Item("Address_PostalCode")
            End If
            If IsDBNull(dr.Item("Address_Country")) = True Then
                Me.Address_Country = ""
            Else
                Me.Address_Country = dr.Item("Address_Country")
            End If
            If IsDBNull(dr.Item("Address_Note")) = True Then
                Me.Address_Note = ""
            Else
                Me.Address_Note = dr.Item("Address_Note")
            End If
            If IsDBNull(dr.Item("IsToBePrinted")) = True Then
                Me.IsToBePrinted = ""
            Else
                Me.IsToBePrinted = dr.Item("IsToBePrinted")
            End If
            If IsDBNull(dr.Item("IsTaxIncluded")) = True Then
                Me.IsTaxIncluded = ""
            Else
                Me.IsTaxIncluded = dr.Item("IsTaxIncluded")
            End If
            If IsDBNull(dr.Item("SalesTaxCodeRef_ListID")) = True Then
                Me.SalesTaxCodeRef_ListID = ""
            Else
                Me.SalesTaxCodeRef_ListID = dr.Item("SalesTaxCodeRef_ListID")
            End If
            If IsDBNull(dr.Item("SalesTaxCodeRef_FullName")) = True Then
                Me.SalesTaxCodeRef_FullName = ""
            Else
                Me.SalesTaxCodeRef_FullName = dr.Item("SalesTaxCodeRef_FullName")
            End If
            If IsDBNull(dr.Item("ExternalGUID")) = True Then
                Me.ExternalGUID = ""
            Else
                Me.ExternalGUID = dr.Item("ExternalGUID")
            End If
            If IsDBNull(dr.Item("UserData")) = True Then
                Me.UserData = ""
            Else
                Me.UserData = dr.Item("UserData")
            End If

            'The Operation field is used to determine whether the records should be added, modified or deleted.
            If IsDBNull(dr.Item("Operation")) = True Then
                Me.Operation = ""
            Else
                ' Lower-cased so that every comparison against it needs only one spelling; a
                ' stored "ADD" or "Add" both become "add".
                Me.Operation = LCase(dr.Item("Operation"))
            End If


        Catch ex As Exception
            ' The error is recorded through glog and NewError and then swallowed, so a caller
            ' cannot tell from this Sub alone that loading stopped part-way.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Check: " & gIDKEYUpdating, gMyName)
            NewError("Check", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the collected rule messages, empty when the check passes. Example: ListID "" with
    ''' FullName "Checking" passes, since only one of the two is needed; both empty returns the
    ''' single account message.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim errMsg As String = ""
            ' And evaluates both sides, which is harmless here because both are plain string
            ' comparisons.
            If Me.AccountRef_ListID = "" And Me.AccountRef_FullName = "" Then
                errMsg &= "To add a Check, you need to enter an account ListID or FullName."
            End If

            'Business Rules for the Check's Add Request
            'AccountRef - You must specify at least one of the following: ListID or FullName.

            Return errMsg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Check: " & gIDKEYUpdating, gMyName)
            NewError("Check", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' No modify rules are checked, so this returns "" unless something throws.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            'Business Rules for the Check's Mod Request
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Check: " & gIDKEYUpdating, gMyName)
            NewError("Check", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes only the request body into gXmlBuilder and opens no enclosing request aggregate
    ''' itself. Elements appear in exactly the order of the statements below, so moving a block
    ''' changes the emitted XML. Returns "" on success or the exception message on failure.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try

            ' Every element call inside the With goes to the shared gXmlBuilder; this method hands
            ' back no XML string of its own.
            With gXmlBuilder


                ' A reference aggregate is written only when at least one of its two parts is set,
                ' and then only the non-empty parts go inside, ListID before FullName.
                If Me.AccountRef_ListID <> "" Or Me.AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef")
                    If Me.AccountRef_ListID <> "" Then .CreateElement("ListID", Me.AccountRef_ListID)
                    If Me.AccountRef_FullName <> "" Then .CreateElement("FullName", Me.AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If

                If Me.PayeeEntityRef_ListID <> "" Or Me.PayeeEntityRef_FullName <> "" Then
                    .OpenAggregateOnly("PayeeEntityRef")
                    If Me.PayeeEntityRef_ListID <> "" Then .CreateElement("ListID", Me.PayeeEntityRef_ListID)
                    If Me.PayeeEntityRef_FullName <> "" Then .CreateElement("FullName", Me.PayeeEntityRef_FullName)
                    .EndAggregate("PayeeEntityRef")
                End If


                ' Plain text fields are written as stored, without any formatting call.
                If Me.RefNumber <> "" Then .CreateElement("RefNumber", Me.RefNumber)
                If Me.TxnDate <> "" Then
                    ' QBFormatDate is called once to test and again to write; when it yields ""
                    ' the date is dropped rather than sent as an empty TxnDate element.
                    If .QBFormatDate(Me.TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(Me.TxnDate))
                End If
                If Me.Memo <> "" Then .CreateElement("Memo", Me.Memo)

                'The address is sent when any of its fields is set.
                If Me.Address_Addr1 <> "" Or Me.Address_Addr2 <> "" Or Me.Address_Addr3 <> "" Or Me.Address_Addr4 <> "" Or Me.Address_Addr5 <> "" Or Me.Address_City <> "" Or Me.Address_State <> "" Or Me.Address_PostalCode <> "" Or Me.Address_Country <> "" Or Me.Address_Note <> "" Or Me.Address_PostalCode <> "" Or Me.Address_State <> "" Then
                    .OpenAggregateOnly("Address")
                    If Me.Address_Addr1 <> "" Then .CreateElement("Addr1", Me.Address_Addr1)
                    If Me.Address_Addr2 <> "" Then .CreateElement("Addr2", Me.Address_Addr2)
                    If Me.Address_Addr3 <> "" Then .CreateElement("Addr3", Me.Address_Addr3)
                    If Me.Address_Addr4 <> "" Then .CreateElement("Addr4", Me.Address_Addr4)
                    If Me.Address_Addr5 <> "" Then .CreateElement("Addr5", Me.Address_Addr5)
                    If Me.Address_City <> "" Then .CreateElement("City", Me.Address_City)
                    If Me.Address_State <> "" Then .CreateElement("State", Me.Address_State)
                    If Me.Address_PostalCode <> "" Then .CreateElement("PostalCode", Me.Address_PostalCode)
                    If Me.Address_Country <> "" Then .CreateElement("Country", Me.Address_Country)
                    If Me.Address_Note <> "" Then .CreateElement("Note", Me.Address_Note)
                    .EndAggregate("Address")
                End If

                ' The stored text passes through QBFormatBoolean before writing; any non-empty
                ' value produces an element, whatever the formatter returns for it.
                If Me.IsToBePrinted <> "" Then .CreateElement("IsToBePrinted", .QBFormatBoolean(Me.IsToBePrinted))
                If Me.IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(Me.IsTaxIncluded))

                If Me.SalesTaxCodeRef_ListID <> "" Or Me.SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")
                    If Me.SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", Me.SalesTaxCodeRef_ListID)
                    If Me.SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", Me.SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If

                ' Decimal.Parse uses the current culture and throws on text such as "abc"; the
                ' Catch then ends the build, so nothing after this point, including applied
                ' transactions and lines, gets written.
                If Me.ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(Me.ExchangeRate)))
                If Me.ExternalGUID <> "" Then .CreateElement("ExternalGUID", Me.ExternalGUID)

                ' Sorted first so applied transactions appear in SeqNum order; if sorting fails it
                ' is only logged and the list is written in its existing order.
                SortApplyCheckToTxnAddBySeqNum()
                For Each txn In appliedToTxnRetList
                    ' Entries without a TxnID are skipped entirely; Amount is optional and goes
                    ' through QBFormatDecimalTotal after the same culture-dependent Decimal.Parse.
                    If txn.TxnID <> "" Then
                        .OpenAggregateOnly("ApplyCheckToTxnAdd")
                        .CreateElement("TxnID", txn.TxnID)
                        If txn.Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(txn.Amount)))
                        .EndAggregate("ApplyCheckToTxnAdd")
                    End If
                Next
                ' Expense lines are always written before item lines, and each line's own
                ' BuildXml_AddRq writes into the same gXmlBuilder; it is called as a statement, so
                ' any result it returns is not checked here.
                SortExpenseLineRetBySeqNum()
                For Each exp In expenseLineRetList
                    exp.BuildXml_AddRq()
                Next
                SortItemLineRetBySeqNum()
                For Each item In itemLineRetList
                    item.BuildXml_AddRq()
                Next

            End With

            'Build is Done
            Return ""
        Catch ex As Exception
            ' Elements appended before the failure stay in gXmlBuilder; the returned message is
            ' the only signal the caller gets.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Check: " & gIDKEYUpdating, gMyName)
            NewError("Check", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes the modify body in the same order as BuildXml_AddRq, but starts with TxnID and
    ''' EditSequence, leaves out ExternalGUID, wraps applied transactions in ApplyCheckToTxnMod and
    ''' has each line write its modify form.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try

            With gXmlBuilder


                ' Both identifiers come from the loaded row and are written only when non-empty,
                ' so a row loaded without them yields a modify body lacking them.
                If Me.TxnID <> "" Then .CreateElement("TxnID", Me.TxnID)
                If Me.EditSequence <> "" Then .CreateElement("EditSequence", Me.EditSequence)
                If Me.AccountRef_ListID <> "" Or Me.AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef")
                    If Me.AccountRef_ListID <> "" Then .CreateElement("ListID", Me.AccountRef_ListID)
                    If Me.AccountRef_FullName <> "" Then .CreateElement("FullName", Me.AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If

                If Me.PayeeEntityRef_ListID <> "" Or Me.PayeeEntityRef_FullName <> "" Then
                    .OpenAggregateOnly("PayeeEntityRef")
                    If Me.PayeeEntityRef_ListID <> "" Then .CreateElement("ListID", Me.PayeeEntityRef_ListID)
                    If Me.PayeeEntityRef_FullName <> "" Then .CreateElement("FullName", Me.PayeeEntityRef_FullName)
                    .EndAggregate("PayeeEntityRef")
                End If


                If Me.RefNumber <> "" Then .CreateElement("RefNumber", Me.RefNumber)
                If Me.TxnDate <> "" Then
                    If .QBFormatDate(Me.TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(Me.TxnDate))
                End If
                If Me.Memo <> "" Then .CreateElement("Memo", Me.Memo)

                'The address is sent when any of its fields is set.
                If Me.Address_Addr1 <> "" Or Me.Address_Addr2 <> "" Or Me.Address_Addr3 <> "" Or Me.Address_Addr4 <> "" Or Me.Address_Addr5 <> "" Or Me.Address_City <> "" Or Me.Address_State <> "" Or Me.Address_PostalCode <> "" Or Me.Address_Country <> "" Or Me.Address_Note <> "" Or Me.Address_PostalCode <> "" Or Me.Address_State <> "" Then
                    .OpenAggregateOnly("Address")
                    If Me.Address_Addr1 <> "" Then .CreateElement("Addr1", Me.Address_Addr1)
                    If Me.Address_Addr2 <> "" Then .CreateElement("Addr2", Me.Address_Addr2)
                    If Me.Address_Addr3 <> "" Then .CreateElement("Addr3", Me.Address_Addr3)
                    If Me.Address_Addr4 <> "" Then .CreateElement("Addr4", Me.Address_Addr4)
                    If Me.Address_Addr5 <> "" Then .CreateElement("Addr5", Me.Address_Addr5)
                    If Me.Address_City <> "" Then .CreateElement("City", Me.Address_City)
                    If Me.Address_State <> "" Then .CreateElement("State", Me.Address_State)
                    If Me.Address_PostalCode <> "" Then .CreateElement("PostalCode", Me.Address_PostalCode)
                    If Me.Address_Country <> "" Then .CreateElement("Country", Me.Address_Country)
                    If Me.Address_Note <> "" Then .CreateElement("Note", Me.Address_Note)
                    .EndAggregate("Address")
                End If

                If Me.IsToBePrinted <> "" Then .CreateElement("IsToBePrinted", .QBFormatBoolean(Me.IsToBePrinted))
                If Me.IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(Me.IsTaxIncluded))

                If Me.SalesTaxCodeRef_ListID <> "" Or Me.SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")
                    If Me.SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", Me.SalesTaxCodeRef_ListID)
                    If Me.SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", Me.SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If

                ' Same culture-dependent parse as in the add build; a bad rate ends the build
                ' before the applied transactions and lines.
                If Me.ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(Me.ExchangeRate)))
                SortApplyCheckToTxnAddBySeqNum()
                For Each txn In appliedToTxnRetList
                    If txn.TxnID <> "" Then
                        ' Entries without a TxnID are skipped as in the add request; only the
                        ' aggregate name differs.
                        .OpenAggregateOnly("ApplyCheckToTxnMod")
                        .CreateElement("TxnID", txn.TxnID)
                        If txn.Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(txn.Amount)))
                        .EndAggregate("ApplyCheckToTxnMod")
                    End If
                Next

                SortExpenseLineRetBySeqNum()

                For Each exp In expenseLineRetList
                    ' Each expense line writes its modify form into the same gXmlBuilder, after
                    ' all applied transactions and before any item line.
                    exp.BuildXml_ModRq()
                Next
                SortItemLineRetBySeqNum()
                For Each item In itemLineRetList
                    item.BuildXml_ModRq()
                Next
            End With

            'Build is Done
            Return ""
        Catch ex As Exception
            ' Same recovery as the add build: elements written so far stay in gXmlBuilder and the
            ' message is returned.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Check: " & gIDKEYUpdating, gMyName)
            NewError("Check", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' OrderBy is a stable sort, so lines with equal SeqNum keep their current relative order; for
    ''' SeqNum 3, 1, 3 the result is 1, 3, 3 with the two 3s unchanged in order.
    ''' </summary>
    Private Sub SortExpenseLineRetBySeqNum()
        Try
            ' The field is replaced by a new list rather than sorted in place.
            expenseLineRetList = expenseLineRetList.OrderBy(Function(ExpenseLineRet) ExpenseLineRet.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortExpenseLineRetBySeqNum. Check: " & gIDKEYUpdating, gMyName)
            NewError("Check", "SortExpenseLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Same stable reordering for item lines; a failure is logged and the list keeps its previous
    ''' order.
    ''' </summary>
    Private Sub SortItemLineRetBySeqNum()
        Try
            itemLineRetList = itemLineRetList.OrderBy(Function(ItemLineRet) ItemLineRet.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortItemLineRetBySeqNum. Check: " & gIDKEYUpdating, gMyName)
            NewError("Check", "SortItemLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Orders appliedToTxnRetList by SeqNum and is called by both the add and the modify build.
    ''' </summary>
    Private Sub SortApplyCheckToTxnAddBySeqNum()
        Try
            ' As with the line lists, the field is replaced by a new list, and equal SeqNum values
            ' keep their existing order.
            appliedToTxnRetList = appliedToTxnRetList.OrderBy(Function(ApplyCheckToTxnAdd) ApplyCheckToTxnAdd.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortApplyCheckToTxnAddBySeqNum. Check: " & gIDKEYUpdating, gMyName)
            NewError("Check", "SortApplyCheckToTxnAddBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
