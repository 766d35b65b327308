''' <summary>
''' Holds one sales-tax payment check line as strings plus a sequence number, loads it from a
''' database row, and writes it as an add aggregate into the shared XML builder. SetDataFromDB maps
''' each column and turns database nulls into empty strings, or into -1 for SeqNum. BuildXml_AddRq
''' reads those same fields back, so a line loaded first yields its add request. Errors in either
''' method are logged and recorded through NewError rather than thrown, and fields already set keep
''' their values.
''' </summary>
Public Class SalesTaxPaymentCheckLineRet
    ''' <summary>
    ''' TableNameQB is the table name passed to NewError when either method fails.
    ''' </summary>
    Public Const TableNameQB = "SalesTaxPaymentCheckLineRet" 'Version 13.0
    Public Const TableNameDB = "salestaxpaymentchecklineret" 'Version 13.0

    Public TxnLineID As String 'Version 3.0
    Public ItemSalesTaxRef_ListID As String 'Version 13.0
    Public ItemSalesTaxRef_FullName As String 'Version 13.0
    Public Amount As String 'Version 13.0
    Public TaxAmount As String 'Version 13.0
    Public PARENT_IDKEY As String 'Version 13.0

    Public SeqNum As Integer 'Version 13.0

    Public Sub New()
        TxnLineID = ""
        ItemSalesTaxRef_ListID = ""
        ItemSalesTaxRef_FullName = ""
        Amount = ""
        TaxAmount = ""
        PARENT_IDKEY = ""

        ' -1 means no sequence number, both after construction and when the SeqNum column is null.
        SeqNum = -1
    End Sub

    ''' <summary>
    ''' dr is late-bound, so any object indexable by column name works. A missing column throws, the
    ''' outer handler catches it, and later fields keep their previous values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnLineID")) Then
                TxnLineID = "" 'Version 3.0
            Else
                TxnLineID = dr("TxnLineID") 'Version 3.0
            End If

            If IsDBNull(dr("ItemSalesTaxRef_ListID")) Then
                ItemSalesTaxRef_ListID = "" 'Version 13.0
            Else
                ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID") 'Version 13.0
            End If

            If IsDBNull(dr("ItemSalesTaxRef_FullName")) Then
                ItemSalesTaxRef_FullName = "" 'Version 13.0
            Else
                ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName") 'Version 13.0
            End If

            If IsDBNull(dr("Amount")) Then
                Amount = "" 'Version 13.0
            Else
                Amount = dr("Amount") 'Version 13.0
            End If


            If IsDBNull(dr("TaxAmount")) Then
                TaxAmount = "" 'Version 13.0
            Else
                TaxAmount = dr("TaxAmount") 'Version 13.0
            End If

            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = "" 'Version 13.0
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY") 'Version 13.0
            End If

            ' The inner Try stops a bad SeqNum from reaching the outer handler, so the failure is
            ' only logged and not recorded through NewError. For example, "12" becomes 12, while
            ' "1.5" fails Integer.Parse and leaves SeqNum unchanged.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1 'Version 10.0
                Else
                    SeqNum = Integer.Parse(CStr(dr("SeqNum"))) 'Version 10.0
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. SalesTaxPaymentCheckLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    'No array is needed here, just use Add
    Public Sub BuildXml_AddRq()
        Try
            'Version 12.0 begins
            With gXmlBuilder
                .OpenAggregateOnly("SalesTaxPaymentCheckLineAdd", "", "", "")
                ' ItemSalesTaxRef is written only when a ListID or a FullName is present.
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                    If ItemSalesTaxRef_ListID <> "" Then
                        .CreateElement("ListID", ItemSalesTaxRef_ListID) 'Version 12.0
                    End If
                    ' ListID takes precedence, so FullName is sent only when ListID is empty and
                    ' the reference never carries both.
                    If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then
                        .CreateElement("FullName", ItemSalesTaxRef_FullName) 'Version 12.0
                    End If
                    .EndAggregate("ItemSalesTaxRef")
                End If
                If Amount <> "" Then
                    ' Amount must parse as a Decimal, and a non-numeric string throws into the
                    ' handler below.
                    .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                End If
                .EndAggregate("SalesTaxPaymentCheckLineAdd")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXmlAddRq. SalesTaxPaymentCheckLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
