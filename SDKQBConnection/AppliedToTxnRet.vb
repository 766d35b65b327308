''' <summary>
''' Access to Quickbooks AppliedToTxnRet
''' </summary>
Public Class AppliedToTxnRet

    ''' <summary>
    ''' Element name used for this record in the QuickBooks side; it is also passed as the source
    ''' name in every error report from this class.
    ''' </summary>
    Public Const TableNameQB As String = "AppliedToTxnRet"  ' Name of the table in QB
    ''' <summary>
    ''' Lower-case table name for the database side. SetDataFromDB reads columns by field name, not
    ''' through this constant.
    ''' </summary>
    Public Const TableNameDB As String = "appliedtotxnret"

    '----------------------------------------------------------------------------------
    ' Quickbooks Element
    ' NOTE:  As new elements are added, link them to the calling object
    '----------------------------------------------------------------------------------
    Public linkedTxnList As New List(Of LinkedTxn)
    ''' <summary>
    ''' Every QuickBooks value is held as a string, and an empty string means "not set". The
    ''' BuildXml methods leave out any element whose field is empty, and SetDataFromDB turns a
    ''' DBNull column into "".
    ''' </summary>
    Public TxnID As String = ""
    Public TxnType As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    ''' <summary>
    ''' BalanceRemaining, CreditRemaining, the two home-currency amounts, TxnType, TxnDate and
    ''' RefNumber are filled from the database but are never written by either BuildXml method.
    ''' </summary>
    Public BalanceRemaining As String = ""
    Public CreditRemaining As String = ""
    Public CreditRemainingInHomeCurrency As String = ""
    Public RefundAmountInHomeCurrency As String = ""
    ''' <summary>
    ''' Amount is sent to QuickBooks under the element name PaymentAmount, not Amount.
    ''' </summary>
    Public Amount As String = ""
    Public DiscountAmount As String = ""
    Public DiscountAccountRef_ListID As String = ""
    Public DiscountAccountRef_FullName As String = ""
    Public DiscountClassRef_ListID As String = ""
    Public DiscountClassRef_FullName As String = ""
    '----------------------------------------------------------------------------------
    ' Data handling helpers
    '----------------------------------------------------------------------------------
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' Unlike the other columns, this one is assigned in SetDataFromDB without the Me prefix; the
    ''' effect is the same.
    ''' </summary>
    Public GroupPARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 marks "no sequence number"; SetDataFromDB stores -1 when the SeqNum column is DBNull.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' dr is late-bound and indexed by column name, so any row-like object with these named columns
    ''' works. If a column is missing, the exception jumps to Catch, so fields read before it keep
    ''' their new values and fields after it keep their old ones. linkedTxnList is not touched here.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) Then
                Me.TxnID = ""
            Else
                ' Non-null values are converted implicitly to String, so a numeric or date column
                ' arrives as its default string form.
                Me.TxnID = dr("TxnID")
            End If

            If IsDBNull(dr("TxnType")) Then
                Me.TxnType = ""
            Else
                Me.TxnType = dr("TxnType")
            End If

            If IsDBNull(dr("TxnDate")) Then
                Me.TxnDate = ""
            Else
                Me.TxnDate = dr("TxnDate")
            End If

            If IsDBNull(dr("RefNumber")) Then
                Me.RefNumber = ""
            Else
                Me.RefNumber = dr("RefNumber")
            End If

            If IsDBNull(dr("BalanceRemaining")) Then
                Me.BalanceRemaining = ""
            Else
                Me.BalanceRemaining = dr("BalanceRemaining")
            End If

            If IsDBNull(dr("CreditRemaining")) Then
                Me.CreditRemaining = ""
            Else
                Me.CreditRemaining = dr("CreditRemaining")
            End If

            If IsDBNull(dr("CreditRemainingInHomeCurrency")) Then
                Me.CreditRemainingInHomeCurrency = ""
            Else
                Me.CreditRemainingInHomeCurrency = dr("CreditRemainingInHomeCurrency")
            End If

            If IsDBNull(dr("RefundAmountInHomeCurrency")) Then
                Me.RefundAmountInHomeCurrency = ""
            Else
                Me.RefundAmountInHomeCurrency = dr("RefundAmountInHomeCurrency")
            End If

            If IsDBNull(dr("Amount")) Then
                Me.Amount = ""
            Else
                Me.Amount = dr("Amount")
            End If

            If IsDBNull(dr("DiscountAmount")) Then
                Me.DiscountAmount = ""
            Else
                Me.DiscountAmount = dr("DiscountAmount")
            End If

            If IsDBNull(dr("DiscountAccountRef_ListID")) Then
                Me.DiscountAccountRef_ListID = ""
            Else
                Me.DiscountAccountRef_ListID = dr("DiscountAccountRef_ListID")
            End If

            If IsDBNull(dr("DiscountAccountRef_FullName")) Then
                Me.DiscountAccountRef_FullName = ""
            Else
                Me.DiscountAccountRef_FullName = dr("DiscountAccountRef_FullName")
            End If

            If IsDBNull(dr("DiscountClassRef_ListID")) Then
                Me.DiscountClassRef_ListID = ""
            Else
                Me.DiscountClassRef_ListID = dr("DiscountClassRef_ListID")
            End If

            If IsDBNull(dr("DiscountClassRef_FullName")) Then
                Me.DiscountClassRef_FullName = ""
            Else
                Me.DiscountClassRef_FullName = dr("DiscountClassRef_FullName")
            End If

            If IsDBNull(dr("PARENT_IDKEY")) Then
                Me.PARENT_IDKEY = ""
            Else
                Me.PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            If IsDBNull(dr("GroupPARENT_IDKEY")) Then
                GroupPARENT_IDKEY = ""
            Else
                GroupPARENT_IDKEY = dr("GroupPARENT_IDKEY")
            End If

            If IsDBNull(dr("SeqNum")) Then
                Me.SeqNum = -1
            Else
                ' The value is converted to text and parsed back, for example a stored 3 becomes
                ' "3" and then 3. Text that is not an integer throws and is handled by the Catch
                ' below.
                Me.SeqNum = Integer.Parse(dr("SeqNum"))
            End If
        Catch ex As Exception
            ' Errors are not rethrown. The message is passed to glog.LogEntry and to NewError, and
            ' the caller gets control back as if the call had succeeded.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. " & AppliedToTxnRet.TableNameQB, gMyName, False)
            NewError(AppliedToTxnRet.TableNameQB, "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Checks data sent to the methods, this method is no except where needed
    ''' </summary>
    ''' <param name="BeforeSend"></param>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        ' BeforeSend accumulates messages: text is appended, never replaced, so one string can
        ' collect problems from several objects.
        Try
            ' TxnID is the only required field for an add. An empty TxnID adds one sentence to
            ' BeforeSend; any other value leaves BeforeSend unchanged.
            If TxnID = "" Then
                BeforeSend = BeforeSend & "To add an AppliedToTxnRet, you need to enter a TxnID."
                Return
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. " & AppliedToTxnRet.TableNameQB, gMyName, False)
            ' On an exception, its message is also appended to BeforeSend, so the caller sees the
            ' problem in the same string as the validation messages.
            BeforeSend = BeforeSend & ex.Message
            NewError(AppliedToTxnRet.TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Some items, need to be compared to items sent to the Quickbooks in Mod attempts, this class is no example
    ''' </summary>
    ''' <param name="BeforeSend"></param>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            ' The update check is the same as the add check: only an empty TxnID produces a
            ' message.
            If TxnID = "" Then
                BeforeSend = BeforeSend & "To update an AppliedToTxnRet, you need to enter a TxnID."
                Return
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. " & AppliedToTxnRet.TableNameQB, gMyName, False)
            BeforeSend = BeforeSend & ex.Message
            NewError(AppliedToTxnRet.TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "", Nothing)
        End Try
    End Sub


#Region "Quickbooks SDK Build Xml"
    ''' <summary>
    ''' Build xml for AddRq calls, set max version to work with  
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            ' The method writes nothing of its own. It appends to whatever builder gXmlBuilder
            ' currently holds, so the caller must have that builder open at the point where an
            ' AppliedToTxnAdd belongs.
            Dim qb As XMLBLDR = gXmlBuilder

            'if you are setting input Element for an aggregate, 
            'namely multiple items that can have the same name
            qb.OpenAggregateOnly("AppliedToTxnAdd", "", "", "")

            ' Elements are written in a fixed order: TxnID, PaymentAmount, DiscountAmount, then
            ' the two reference aggregates. Each one is written only when its field is non-empty.
            If TxnID <> "" Then
                qb.CreateElement("TxnID", TxnID)
            End If

            If Amount <> "" Then
                ' Decimal.Parse uses the current culture. For example, "125.50" becomes 125.50
                ' before QBFormatDecimal formats it. If the text cannot be parsed, control goes to
                ' Catch, and the later elements and the closing EndAggregate are not written.
                qb.CreateElement("PaymentAmount", qb.QBFormatDecimal(Decimal.Parse(Amount)))
            End If

            If DiscountAmount <> "" Then
                qb.CreateElement("DiscountAmount", qb.QBFormatDecimal(Decimal.Parse(DiscountAmount)))
            End If

            ' The reference aggregate is opened only if at least one of ListID or FullName is set.
            ' Each child element is then written independently, so the output can hold one or
            ' both.
            If DiscountAccountRef_ListID <> "" Or DiscountAccountRef_FullName <> "" Then
                qb.OpenAggregateOnly("DiscountAccountRef", "", "", "")
                If DiscountAccountRef_ListID <> "" Then
                    qb.CreateElement("ListID", DiscountAccountRef_ListID)
                End If
                If DiscountAccountRef_FullName <> "" Then
                    qb.CreateElement("FullName", DiscountAccountRef_FullName)
                End If
                ' Each OpenAggregateOnly call is paired with an EndAggregate call that uses the
                ' same name, so the nesting closes in reverse order.
                qb.EndAggregate("DiscountAccountRef")
            End If

            If DiscountClassRef_ListID <> "" Or DiscountClassRef_FullName <> "" Then
                qb.OpenAggregateOnly("DiscountClassRef", "", "", "")
                If DiscountClassRef_ListID <> "" Then
                    qb.CreateElement("ListID", DiscountClassRef_ListID)
                End If
                If DiscountClassRef_FullName <> "" Then
                    qb.CreateElement("FullName", DiscountClassRef_FullName)
                End If
                qb.EndAggregate("DiscountClassRef")
            End If

            'close aggregate
            qb.EndAggregate("AppliedToTxnAdd")

            'remove reference to qb object
            qb = Nothing
        Catch ex As Exception
            ' The method name in this message is "BuildXmlAddRq", without the underscore, which
            ' differs from the declared method name.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. " & AppliedToTxnRet.TableNameQB, gMyName, False)
            NewError(AppliedToTxnRet.TableNameQB, "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Build xml for ModRq calls, set max version to work with
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            ' The update XML is built exactly like the add XML, with the same fields, order and
            ' conditions. Only the outer element name differs: AppliedToTxnMod.
            Dim qb As XMLBLDR = gXmlBuilder

            'if you are setting input Element for an aggregate, 
            'namely multiple items that can have the same name
            qb.OpenAggregateOnly("AppliedToTxnMod", "", "", "")

            If TxnID <> "" Then
                qb.CreateElement("TxnID", TxnID)
            End If

            If Amount <> "" Then
                ' As in BuildXml_AddRq, Amount goes out as PaymentAmount, and a value that is not
                ' a number ends the method at Catch, before the aggregate is closed.
                qb.CreateElement("PaymentAmount", qb.QBFormatDecimal(Decimal.Parse(Amount)))
            End If

            If DiscountAmount <> "" Then
                qb.CreateElement("DiscountAmount", qb.QBFormatDecimal(Decimal.Parse(DiscountAmount)))
            End If

            If DiscountAccountRef_ListID <> "" Or DiscountAccountRef_FullName <> "" Then
                qb.OpenAggregateOnly("DiscountAccountRef", "", "", "")
                If DiscountAccountRef_ListID <> "" Then
                    qb.CreateElement("ListID", DiscountAccountRef_ListID)
                End If
                If DiscountAccountRef_FullName <> "" Then
                    qb.CreateElement("FullName", DiscountAccountRef_FullName)
                End If
                qb.EndAggregate("DiscountAccountRef")
            End If

            ' The class reference follows the same rule as the account reference: it is opened
            ' only when a ListID or FullName is present.
            If DiscountClassRef_ListID <> "" Or DiscountClassRef_FullName <> "" Then
                qb.OpenAggregateOnly("DiscountClassRef", "", "", "")
                If DiscountClassRef_ListID <> "" Then
                    qb.CreateElement("ListID", DiscountClassRef_ListID)
                End If
                If DiscountClassRef_FullName <> "" Then
                    qb.CreateElement("FullName", DiscountClassRef_FullName)
                End If
                qb.EndAggregate("DiscountClassRef")
            End If

            'close aggregate
            qb.EndAggregate("AppliedToTxnMod")

            'remove reference to qb object
            qb = Nothing
        Catch ex As Exception
            ' Errors are reported the same way as in the other methods and are not rethrown, so a
            ' partly written builder is left as it stands.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. " & AppliedToTxnRet.TableNameQB, gMyName, False)
            NewError(AppliedToTxnRet.TableNameQB, "BuildXml_ModRq", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region

End Class
