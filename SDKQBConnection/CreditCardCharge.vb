''' <summary>
''' One credit-card charge transaction: loaded from a database row, validated, and turned into qbXML
''' add and modify request bodies along with its expense and item lines.
''' </summary>
Public Class CreditCardCharge
#Region "Attributes"

    REM /QBXML/QBXMLMsgsRq/CreditCardChargeAddRq/CreditCardChargeAdd/
    REM /QBXML/QBXMLMsgsRs/CreditCardChargeAddRs/CreditCardChargeRet

    REM /QBXML/QBXMLMsgsRq/CreditCardChargeModRq/CreditCardChargeMod/
    REM /QBXML/QBXMLMsgsRs/CreditCardChargeModRs/CreditCardChargeRet

    REM /QBXML/QBXMLMsgsRq/CreditCardChargeQueryRq/
    REM /QBXML/QBXMLMsgsRs/CreditCardChargeQueryRs/CreditCardChargeRet

    REM /QBXML/QBXMLMsgsRs/CreditCardChargeQueryRs/ReceivePaymentRet/LinkedTxn
    REM See LInkedTxn object

    REM /QBXML/QBXMLMsgsRq/CreditCardChargeDelRq/TxnDelType - Transaction type
    REM /QBXML/QBXMLMsgsRq/CreditCardChargeDelRq/TxnID - TxnID
    REM /QBXML/QBXMLMsgsRs/CreditCardChargeDelRs/TxnDelType - Type of what was deleted 
    REM /QBXML/QBXMLMsgsRs/CreditCardChargeDelRs/TxnID - TxnID of what was deleted

    Public expenseLineRetList As New List(Of ExpenseLineRet)
    ''' <summary>
    ''' Public and replaced by SortItemLineRetBySeqNum during each Build call, so a reference taken
    ''' before building will not reflect the sorted order.
    ''' </summary>
    Public itemLineRetList As New List(Of ItemLineRet)
    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)

    ''' <summary>
    ''' Every field is a String where "" means "absent". The Build methods skip empty fields instead
    ''' of sending empty elements.
    ''' </summary>
    Public TxnID As String = ""

    Public TimeCreated As String = ""

    Public TimeModified As String = ""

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

    Public ExchangeRate As String = ""

    Public AmountInHomeCurrency As String = ""

    Public RefNumber As String = ""

    Public Memo As String = ""

    Public IsTaxIncluded As String = ""

    Public SalesTaxCodeRef_ListID As String = ""

    Public SalesTaxCodeRef_FullName As String = ""

    Public ExternalGUID As String = ""

    Public UserData As String = ""

    ''' <summary>
    ''' Filled lower-cased from the database row. It is not written into either request.
    ''' </summary>
    Public Operation As String = ""




#End Region
#Region "Overriden Methods"

#End Region
#Region "Database Methods"

#End Region
#Region "QBXML Methods"
    ''' <summary>
    ''' Every column read here must exist in dr, or the first missing one throws. The exception is
    ''' logged and swallowed, so fields before it get new values and the rest keep their old ones. A
    ''' NULL column becomes "", which the Build methods treat as "not sent". dr is late-bound, so
    ''' each value is converted implicitly to String.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            REM Fill the object with the content of what was returned from the database
            REM This routine is used from several methods in the module : Module_QBXMLRP.vb
            REM If you add something here, it will be effective on all methods that use this routine
            If IsDBNull(dr("TxnID")) Then
                Me.TxnID = ""

            Else
                Me.TxnID = dr("TxnID")

            End If
            If IsDBNull(dr("TimeCreated")) Then
                Me.TimeCreated = ""

            Else
                Me.TimeCreated = dr("TimeCreated")

            End If
            If IsDBNull(dr("TimeModified")) Then
                Me.TimeModified = ""

            Else
                Me.TimeModified = dr("TimeModified")

            End If
            If IsDBNull(dr("EditSequence")) Then
                Me.EditSequence = ""

            Else
                Me.EditSequence = dr("EditSequence")

            End If
            If IsDBNull(dr("TxnNumber")) Then
                Me.TxnNumber = ""

            Else
                Me.TxnNumber = dr("TxnNumber")

            End If
            If IsDBNull(dr("AccountRef_ListID")) Then
                Me.AccountRef_ListID = ""

            Else
                Me.AccountRef_ListID = dr("AccountRef_ListID")

            End If
            If IsDBNull(dr("AccountRef_FullName")) Then
                Me.AccountRef_FullName = ""

            Else
                Me.AccountRef_FullName = dr("AccountRef_FullName")

            End If
            If IsDBNull(dr("PayeeEntityRef_ListID")) Then
                Me.PayeeEntityRef_ListID = ""

            Else
                Me.PayeeEntityRef_ListID = dr("PayeeEntityRef_ListID")

            End If
            If IsDBNull(dr("PayeeEntityRef_FullName")) Then
                Me.PayeeEntityRef_FullName = ""

            Else
                Me.PayeeEntityRef_FullName = dr("PayeeEntityRef_FullName")

            End If
            If IsDBNull(dr("TxnDate")) Then
                Me.TxnDate = ""

            Else
                Me.TxnDate = dr("TxnDate")

            End If
            If IsDBNull(dr("Amount")) Then
                Me.Amount = ""

            Else
                Me.Amount = dr("Amount")

            End If
            If IsDBNull(dr("CurrencyRef_ListID")) Then
                Me.CurrencyRef_ListID = ""

            Else
                Me.CurrencyRef_ListID = dr("CurrencyRef_ListID")

            End If
            If IsDBNull(dr("CurrencyRef_FullName")) Then
                Me.CurrencyRef_FullName = ""

            Else
                Me.CurrencyRef_FullName = dr("CurrencyRef_FullName")

            End If
            If IsDBNull(dr("ExchangeRate")) Then
                Me.ExchangeRate = ""

            Else
                Me.ExchangeRate = dr("ExchangeRate")

            End If
            If IsDBNull(dr("AmountInHomeCurrency")) Then
                Me.AmountInHomeCurrency = ""

            Else
                Me.AmountInHomeCurrency = dr("AmountInHomeCurrency")

            End If
            If IsDBNull(dr("RefNumber")) Then
                Me.RefNumber = ""

            Else
                Me.RefNumber = dr("RefNumber")

            End If
            If IsDBNull(dr("Memo")) Then
                Me.Memo = ""

            Else
                Me.Memo = dr("Memo")

            End If
            If IsDBNull(dr("IsTaxIncluded")) Then
                Me.IsTaxIncluded = ""

            Else
                Me.IsTaxIncluded = dr("IsTaxIncluded")

            End If
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then
                Me.SalesTaxCodeRef_ListID = ""

            Else
                Me.SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")

            End If
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then
                Me.SalesTaxCodeRef_FullName = ""

            Else
                Me.SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")

            End If
            If IsDBNull(dr("ExternalGUID")) Then
                Me.ExternalGUID = ""

            Else
                Me.ExternalGUID = dr("ExternalGUID")

            End If
            If IsDBNull(dr("UserData")) Then
                Me.UserData = ""

            Else
                Me.UserData = dr("UserData")

            End If
            If IsDBNull(dr("Operation")) Then
                Me.Operation = ""

            Else
                ' Stored lower-cased, so any comparison against Operation must use lower-case
                ' values.
                Me.Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            ' Errors are logged and recorded but not rethrown. Because this is a Sub, the caller
            ' gets no sign that loading failed.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CreditCardCharge", gMyName, False)
            NewError("CreditCardCharge", "SetDataFromDB", ex.Message, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" when the charge can be added, otherwise the concatenated messages with no
    ''' separator between them. Only the account is required here.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String

        Try
            Dim result As String = ""

            REM For each required field, check of it is filled. Display an error message if a required field is missing.
            REM Add as many as required.

            If Me.AccountRef_ListID = "" And Me.AccountRef_FullName = "" Then
                result = result & "To add a CreditCardCharge, you need to enter an account ListID or FullName."
            End If

            Return result

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. CreditCardCharge", gMyName, False)
            NewError("CreditCardCharge", "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
            ' The exception message is returned in place of validation text, so a caller that
            ' tests for "" treats the exception as a failed check.
            Return ex.Message
        End Try

    End Function
    ''' <summary>
    ''' A modify needs both TxnID and EditSequence. When both are missing, the two messages are
    ''' joined into one string with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try

            Dim result As String = ""

            REM You need to fill an Mod request, you must have a TxnID and an EditSequence


            If Me.TxnID = "" Then
                result = result & "To update a CreditCardCharge record, you have to provide a valid TxnID."
            End If

            If Me.EditSequence = "" Then
                result = result & "To update a CreditCardCharge record, you have to provide a valid EditSequence."

            End If

            Return result

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. CreditCardCharge", gMyName, False)
            NewError("CreditCardCharge", "CheckBeforeSend_ModRq", ex.Message, "", Nothing)
            Return ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Builds the body of a CreditCardChargeAdd into the shared gXmlBuilder and returns "" on
    ''' success or the exception message on failure. The builder keeps what was written. Setting the
    ''' local XmlBuilder to Nothing only drops this method's reference, not gXmlBuilder or its
    ''' content. Keep the element order below, because qbXML checks the sequence of elements against
    ''' its schema.
    ''' </summary>
    Public Function BuildXml_AddRq() As String

        Try

            REM Build the XML code for the Add request.

            REM Use the XMLBLDR to build the XMLCode
            REM I use an XMLBLDR object, as it is much quicker and easier to use.
            REM See the object for details of its method.
            REM It is written in VB.Net in the file XMLBLDR.vb

            REM I don’t specify the QBXML and QBXMLMsgsRq tags, they will be added by the InternalBuildMess routine.
            REM See Module_InternalQBXML.vb

            REM The XmlBuilder is declared in MODULE_SDKCORE.vb.
            REM Make sure you avoid using the name of a private variable in more than one method (e-g  XmlBuilder), if you do, the local variable will override the module one, and the data will never be deleted/reset
            Dim XmlBuilder As XMLBLDR = gXmlBuilder

            REM Xml Builder has internal functions to check if data is valid and to format values

            REM Finally build the XML string of the request

            REM Fill in the object data.
            If Me.AccountRef_ListID <> "" Or Me.AccountRef_FullName <> "" Then
                ' The aggregate is opened only when at least one of ListID or FullName is set, so
                ' an empty AccountRef is never written. The same pattern applies to PayeeEntityRef
                ' and SalesTaxCodeRef.
                XmlBuilder.OpenAggregateOnly("AccountRef", "", "", "")

                If Me.AccountRef_ListID <> "" Then
                    XmlBuilder.CreateElement("ListID", Me.AccountRef_ListID)
                End If

                If Me.AccountRef_FullName <> "" Then
                    XmlBuilder.CreateElement("FullName", Me.AccountRef_FullName)
                End If

                XmlBuilder.EndAggregate("AccountRef")

            End If

            If Me.PayeeEntityRef_ListID <> "" Or Me.PayeeEntityRef_FullName <> "" Then
                XmlBuilder.OpenAggregateOnly("PayeeEntityRef", "", "", "")

                If Me.PayeeEntityRef_ListID <> "" Then
                    XmlBuilder.CreateElement("ListID", Me.PayeeEntityRef_ListID)
                End If

                If Me.PayeeEntityRef_FullName <> "" Then
                    XmlBuilder.CreateElement("FullName", Me.PayeeEntityRef_FullName)
                End If

                XmlBuilder.EndAggregate("PayeeEntityRef")

            End If

            If Me.TxnDate <> "" Then

                ' A date that QBFormatDate turns into an empty string is left out rather than sent
                ' as an empty TxnDate.
                If XmlBuilder.QBFormatDate(Me.TxnDate) <> "" Then
                    XmlBuilder.CreateElement("TxnDate", XmlBuilder.QBFormatDate(Me.TxnDate))
                End If

            End If


            If Me.RefNumber <> "" Then
                XmlBuilder.CreateElement("RefNumber", Me.RefNumber)
            End If


            If Me.Memo <> "" Then
                XmlBuilder.CreateElement("Memo", Me.Memo)
            End If


            If Me.IsTaxIncluded <> "" Then
                ' Boolean.Parse accepts only "True" or "False" (any case, surrounding spaces
                ' allowed). A value such as "1" or "yes" throws, and the method then returns the
                ' exception message.
                XmlBuilder.CreateElement("IsTaxIncluded", XmlBuilder.QBFormatBoolean(Boolean.Parse(Me.IsTaxIncluded)))
            End If


            If Me.SalesTaxCodeRef_ListID <> "" Or Me.SalesTaxCodeRef_FullName <> "" Then
                XmlBuilder.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")

                If Me.SalesTaxCodeRef_ListID <> "" Then
                    XmlBuilder.CreateElement("ListID", Me.SalesTaxCodeRef_ListID)
                End If

                If Me.SalesTaxCodeRef_FullName <> "" Then
                    XmlBuilder.CreateElement("FullName", Me.SalesTaxCodeRef_FullName)
                End If

                XmlBuilder.EndAggregate("SalesTaxCodeRef")

            End If

            If Me.ExchangeRate <> "" Then
                ' Decimal.Parse uses the current culture, so with a comma-decimal culture "1,25"
                ' parses as 1.25 while "1.25" may not parse as intended.
                XmlBuilder.CreateElement("ExchangeRate", XmlBuilder.QBFormatDecimal(Decimal.Parse(Me.ExchangeRate)))
            End If


            If Me.ExternalGUID <> "" Then
                XmlBuilder.CreateElement("ExternalGUID", Me.ExternalGUID)
            End If

            REM Have to do the linked objects (expenseLineRet, itemLineRet and itemGroupLineRet )
            REM sort the expenseLineRetList by seq
            Me.SortExpenseLineRetBySeqNum()
            REM generate xml
            For Each objExpenseLineRet As ExpenseLineRet In Me.expenseLineRetList
                ' Lines are written in SeqNum order, and all expense lines come before any item
                ' line. itemGroupLineRetList is not written here.
                objExpenseLineRet.BuildXml_AddRq()

            Next

            REM sort the itemLineRetList by seq
            Me.SortItemLineRetBySeqNum()
            REM generate xml
            For Each objItemLineRet As ItemLineRet In Me.itemLineRetList
                objItemLineRet.BuildXml_AddRq()

            Next


            REM Set the object in Nothing so we remove it from memory. (garbage collector will collect it).
            XmlBuilder = Nothing

            REM No error has occured, so return empty string
            Return ""

        Catch ex As Exception
            ' gIDKEYUpdating is added to the log entry so the failing record can be identified.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. CreditCardCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCharge", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Same as BuildXml_AddRq but for CreditCardChargeMod. TxnID and EditSequence are written
    ''' first, ahead of all other fields. QuickBooks rejects a modify whose EditSequence does not
    ''' match the record's current one.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try

            REM Build the XML code for the Mod request.

            REM Use the XMLBLDR to build the XMLCode
            REM I use an XMLBLDR object, as it is much quicker and easier to use.
            REM See the object for details of its method.
            REM It is written in VB.Net in the file XMLBLDR.vb

            REM I don’t specify the QBXML and QBXMLMsgsRq tags, they will be added by the InternalBuildMess routine.
            REM See Module_InternalQBXML.vb

            REM The XmlBuilder is declared in MODULE_SDKCORE.vb.
            REM Make sure you avoid using the name of a private variable in more than one method (e-g  XmlBuilder), if you do, the local variable will override the module one, and the data will never be deleted/reset
            Dim XmlBuilder As XMLBLDR = gXmlBuilder

            REM Xml Builder has internal functions to check if data is valid and to format values

            REM Finally build the XML string of the request

            REM Fill in the object data.
            If Me.TxnID <> "" Then
                XmlBuilder.CreateElement("TxnID", Me.TxnID)
            End If

            If Me.EditSequence <> "" Then
                XmlBuilder.CreateElement("EditSequence", Me.EditSequence)
            End If

            If Me.AccountRef_ListID <> "" Or Me.AccountRef_FullName <> "" Then
                XmlBuilder.OpenAggregateOnly("AccountRef", "", "", "")

                If Me.AccountRef_ListID <> "" Then
                    XmlBuilder.CreateElement("ListID", Me.AccountRef_ListID)
                End If

                If Me.AccountRef_FullName <> "" Then
                    XmlBuilder.CreateElement("FullName", Me.AccountRef_FullName)
                End If

                XmlBuilder.EndAggregate("AccountRef")

            End If

            If Me.PayeeEntityRef_ListID <> "" Or Me.PayeeEntityRef_FullName <> "" Then
                XmlBuilder.OpenAggregateOnly("PayeeEntityRef", "", "", "")

                If Me.PayeeEntityRef_ListID <> "" Then
                    XmlBuilder.CreateElement("ListID", Me.PayeeEntityRef_ListID)
                End If

                If Me.PayeeEntityRef_FullName <> "" Then
                    XmlBuilder.CreateElement("FullName", Me.PayeeEntityRef_FullName)
                End If

                XmlBuilder.EndAggregate("PayeeEntityRef")

            End If

            If Me.TxnDate <> "" Then

                If XmlBuilder.QBFormatDate(Me.TxnDate) <> "" Then
                    XmlBuilder.CreateElement("TxnDate", XmlBuilder.QBFormatDate(Me.TxnDate))
                End If

            End If


            If Me.RefNumber <> "" Then
                XmlBuilder.CreateElement("RefNumber", Me.RefNumber)
            End If


            If Me.Memo <> "" Then
                XmlBuilder.CreateElement("Memo", Me.Memo)
            End If


            If Me.IsTaxIncluded <> "" Then
                XmlBuilder.CreateElement("IsTaxIncluded", XmlBuilder.QBFormatBoolean(Boolean.Parse(Me.IsTaxIncluded)))
            End If


            If Me.SalesTaxCodeRef_ListID <> "" Or Me.SalesTaxCodeRef_FullName <> "" Then
                XmlBuilder.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")

                If Me.SalesTaxCodeRef_ListID <> "" Then
                    XmlBuilder.CreateElement("ListID", Me.SalesTaxCodeRef_ListID)
                End If

                If Me.SalesTaxCodeRef_FullName <> "" Then
                    XmlBuilder.CreateElement("FullName", Me.SalesTaxCodeRef_FullName)
                End If

                XmlBuilder.EndAggregate("SalesTaxCodeRef")

            End If

            If Me.ExchangeRate <> "" Then
                XmlBuilder.CreateElement("ExchangeRate", XmlBuilder.QBFormatDecimal(Decimal.Parse(Me.ExchangeRate)))
            End If

            REM Have to do the linked objects (expenseLineRet, itemLineRet and itemGroupLineRet )
            REM sort the expenseLineRetList by seq
            Me.SortExpenseLineRetBySeqNum()
            REM generate xml
            For Each objExpenseLineRet As ExpenseLineRet In Me.expenseLineRetList
                objExpenseLineRet.BuildXml_ModRq()

            Next

            REM sort the itemLineRetList by seq
            Me.SortItemLineRetBySeqNum()
            REM generate xml
            For Each objItemLineRet As ItemLineRet In Me.itemLineRetList
                objItemLineRet.BuildXml_ModRq()

            Next


            REM Set the object in Nothing so we remove it from memory. (garbage collector will collect it).
            XmlBuilder = Nothing

            REM No error has occured, so return empty string
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. CreditCardCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCharge", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try

    End Function
#End Region
#Region "Module Private Methods"
    ''' <summary>
    ''' Replaces expenseLineRetList with a new sorted list, so code holding the old list reference
    ''' does not see the new order. LINQ Order By is stable, so lines with equal SeqNum keep their
    ''' insertion order. On an exception the list stays as it was and the Build method carries on
    ''' with it unsorted.
    ''' </summary>
    Private Sub SortExpenseLineRetBySeqNum()
        Try

            Me.expenseLineRetList = (From ExpenseLineRet In Me.expenseLineRetList
                                       Order By ExpenseLineRet.SeqNum).ToList

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortExpenseLineRetBySeqNum. CreditCardCharge", gMyName, False)
            NewError("CreditCardCharge", "SortExpenseLineRetBySeqNum", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Same rules as SortExpenseLineRetBySeqNum, applied to itemLineRetList.
    ''' </summary>
    Private Sub SortItemLineRetBySeqNum()
        Try

            Me.itemLineRetList = (From ItemLineRet In Me.itemLineRetList
                                       Order By ItemLineRet.SeqNum).ToList

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortItemLineRetBySeqNum. CreditCardCharge", gMyName, False)
            NewError("CreditCardCharge", "SortItemLineRetBySeqNum", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region
End Class
