''' <summary>
''' Holds one cash-back line of a transaction: its fields are filled from a database row, checked,
''' and then written as an add or modify XML aggregate through the shared gXmlBuilder. The usual
''' order is SetDataFromDB, then CheckBeforeSend_AddRq, then one of the BuildXml methods. Each of
''' these methods catches its own exceptions, logs them through gLog and NewError, and does not
''' rethrow them, so the caller carries on.
''' </summary>
Public Class CashBackInfoRet

    'QB QuickBooks Tables
    Public Const TableNameQB As String = "CashBackInfoRet"
    'DBSDK Database Tables
    Public Const TableNameDB As String = "cashbackinforet"

    ''' <summary>
    ''' Every text field uses "" to mean no value. Both builders skip empty fields, so an empty
    ''' string never appears in the XML as a value.
    ''' </summary>
    Public TxnLineID As String = ""
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    Public Memo As String = ""
    Public Amount As String = ""

    ''' <summary>
    ''' PARENT_IDKEY and SeqNum are only filled from the database row. Neither builder writes them.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' dr is late-bound, and each column is read by name. DBNull becomes "" for text fields and -1
    ''' for SeqNum. If a column is missing or fails to convert, the rest of the reads are skipped,
    ''' and the fields after it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try
            If IsDBNull(dr.Item("TxnLineID")) Then
                TxnLineID = ""
            Else
                TxnLineID = CStr(dr.Item("TxnLineID"))
            End If

            If IsDBNull(dr.Item("AccountRef_ListID")) Then
                AccountRef_ListID = ""
            Else
                AccountRef_ListID = CStr(dr.Item("AccountRef_ListID"))
            End If

            If IsDBNull(dr.Item("AccountRef_FullName")) Then
                AccountRef_FullName = ""
            Else
                AccountRef_FullName = CStr(dr.Item("AccountRef_FullName"))
            End If

            If IsDBNull(dr.Item("Memo")) Then
                Memo = ""
            Else
                Memo = CStr(dr.Item("Memo"))
            End If

            If IsDBNull(dr.Item("Amount")) Then
                Amount = ""
            Else
                Amount = CStr(dr.Item("Amount"))
            End If

            If IsDBNull(dr.Item("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = CStr(dr.Item("PARENT_IDKEY"))
            End If

            If IsDBNull(dr.Item("SeqNum")) Then
                SeqNum = -1
            Else
                ' SeqNum goes through text before parsing. A stored 3 becomes "3" and then 3,
                ' while text such as "3.5" makes the parse throw.
                SeqNum = Integer.Parse(CStr(dr.Item("SeqNum")))
            End If

        Catch ex As Exception
            gLog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CashBackInfoRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Appends to BeforeSend rather than replacing it, so a caller can gather messages across
    ''' several lines. An unchanged BeforeSend means the check passed. The only rule is that at
    ''' least one account reference must be set.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)

        Try
            If AccountRef_ListID = "" And AccountRef_FullName = "" Then
                BeforeSend &= "To add a CashBackInfoRet, you need to enter a AccountRef ListID or FullName."
            End If
        Catch ex As Exception
            gLog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. CashBackInfoRet", gMyName, False)
            BeforeSend &= ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    Public Sub BuildXml_AddRq()

        Try
            With gXmlBuilder
                .OpenAggregateOnly("CashBackInfoAdd", "", "", "")

                ' AccountRef is opened only when ListID or FullName is non-empty. If both are set,
                ' both elements are written inside it.
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If AccountRef_ListID <> "" Then
                        .CreateElement("ListID", AccountRef_ListID)
                    End If
                    If AccountRef_FullName <> "" Then
                        .CreateElement("FullName", AccountRef_FullName)
                    End If
                    .EndAggregate("AccountRef")
                End If

                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If
                If Amount <> "" Then
                    ' Amount is kept as text. Decimal.Parse reads it using the current culture,
                    ' and QBFormatDecimal then formats the result for the XML.
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Amount)))
                End If

                .EndAggregate("CashBackInfoAdd")
            End With

        Catch ex As Exception
            gLog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. CashBackInfoRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    Public Sub BuildXml_ModRq()

        Try
            With gXmlBuilder
                .OpenAggregateOnly("CashBackInfoMod", "", "", "")
                ' TxnLineID is written only in the modify aggregate. The add aggregate never
                ' includes it.
                If TxnLineID <> "" Then
                    .CreateElement("TxnLineID", TxnLineID)
                End If

                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If AccountRef_ListID <> "" Then
                        .CreateElement("ListID", AccountRef_ListID)
                    End If
                    If AccountRef_FullName <> "" Then
                        .CreateElement("FullName", AccountRef_FullName)
                    End If
                    .EndAggregate("AccountRef")
                End If

                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If
                If Amount <> "" Then
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Amount)))
                End If

                .EndAggregate("CashBackInfoMod")
            End With
        Catch ex As Exception
            gLog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. CashBackInfoRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "", Nothing)
        End Try
    End Sub
End Class
