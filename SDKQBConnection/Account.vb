''' <summary>
''' Account holds one account record as text fields. It is filled from a database row, checked
''' before sending, and then written as XML elements into the shared gXmlBuilder for an add request
''' or a modify request. A caller would normally run SetDataFromDB first, then the matching
''' CheckBeforeSend function, and build only when that check returns an empty string. Every field
''' uses an empty string to mean "not set": loading turns DBNull into "", and both builders skip any
''' element whose field is "". Errors are caught inside each method, logged through glog and
''' reported to NewError, and never rethrown.
''' </summary>
Public Class Account
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public FullName As String = ""
    ''' <summary>
    ''' Kept as text, but both builders pass it to Boolean.Parse. Only "True" or "False" (any case,
    ''' surrounding spaces allowed) get through; a value such as "1" or "Y" throws and ends the
    ''' build in its Catch.
    ''' </summary>
    Public IsActive As String = ""
    Public ParentRef_ListID As String = ""
    Public ParentRef_FullName As String = ""
    Public Sublevel As String = ""
    Public AccountType As String = ""
    Public IsTaxAccount As String = ""
    Public SpecialAccountType As String = ""
    Public AccountNumber As String = ""
    Public BankNumber As String = ""
    Public Desc As String = ""
    ''' <summary>
    ''' Balance and TotalBalance are filled from the row, but neither builder writes them. The same
    ''' holds for TimeCreated, TimeModified, FullName, Sublevel, IsTaxAccount, SpecialAccountType,
    ''' CashFlowClassification, TaxLineName, UserData and Operation.
    ''' </summary>
    Public Balance As String = ""
    Public TotalBalance As String = ""
    ''' <summary>
    ''' Must hold text that Decimal.Parse accepts under the current culture whenever it is
    ''' non-empty, because both builders parse it before formatting.
    ''' </summary>
    Public OpenBalance As String = ""
    Public OpenBalanceDate As String = ""
    Public CashFlowClassification As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public TaxLineID As String = ""
    Public TaxLineName As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public UserData As String = ""
    Public Operation As String = ""


    ''' <summary>
    ''' dr is late-bound, so each dr("Column") lookup is resolved by name at run time, and the value
    ''' is converted to String on assignment. A missing column throws at its own lookup. Fields
    ''' assigned before that point keep their new values and later fields keep their old ones, so a
    ''' failure leaves the object only partly loaded.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try


            If IsDBNull(dr("ListID")) Then
                Me.ListID = ""
            Else
                Me.ListID = dr("ListID")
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

            If IsDBNull(dr("Name")) Then
                Me.Name = ""
            Else
                Me.Name = dr("Name")
            End If

            If IsDBNull(dr("FullName")) Then
                Me.FullName = ""
            Else
                Me.FullName = dr("FullName")
            End If

            If IsDBNull(dr("IsActive")) Then
                Me.IsActive = ""
            Else
                Me.IsActive = dr("IsActive")
            End If

            If IsDBNull(dr("ParentRef_ListID")) Then
                Me.ParentRef_ListID = ""
            Else
                Me.ParentRef_ListID = dr("ParentRef_ListID")
            End If

            If IsDBNull(dr("ParentRef_FullName")) Then
                Me.ParentRef_FullName = ""
            Else
                Me.ParentRef_FullName = dr("ParentRef_FullName")
            End If

            If IsDBNull(dr("Sublevel")) Then
                Me.Sublevel = ""
            Else
                Me.Sublevel = dr("Sublevel")
            End If

            If IsDBNull(dr("AccountType")) Then
                Me.AccountType = ""
            Else
                Me.AccountType = dr("AccountType")
            End If

            If IsDBNull(dr("AccountNumber")) Then
                Me.AccountNumber = ""
            Else
                Me.AccountNumber = dr("AccountNumber")
            End If

            If IsDBNull(dr("BankNumber")) Then
                Me.BankNumber = ""
            Else
                Me.BankNumber = dr("BankNumber")
            End If


            ' The description column has a different name per database type. Access, SQL Server
            ' and Azure read "Desc"; MySQL and Oracle read "Description". Any other DbType value
            ' matches no Case, so Desc keeps whatever it held before.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    If IsDBNull(dr("Desc")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = dr("Desc")
                    End If
                Case DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = dr("Desc")
                    End If
                Case DatabaseType.Azure
                    If IsDBNull(dr("Desc")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = dr("Desc")
                    End If
                Case DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = dr("Description")
                    End If
                Case DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = dr("Description")
                    End If
            End Select


            If IsDBNull(dr("Balance")) Then
                Me.Balance = ""
            Else
                Me.Balance = dr("Balance")
            End If

            If IsDBNull(dr("TotalBalance")) Then
                Me.TotalBalance = ""
            Else
                Me.TotalBalance = dr("TotalBalance")
            End If

            If IsDBNull(dr("OpenBalance")) Then
                Me.OpenBalance = ""
            Else
                Me.OpenBalance = dr("OpenBalance")
            End If

            If IsDBNull(dr("OpenBalanceDate")) Then
                Me.OpenBalanceDate = ""
            Else
                Me.OpenBalanceDate = dr("OpenBalanceDate")
            End If

            If IsDBNull(dr("CashFlowClassification")) Then
                Me.CashFlowClassification = ""
            Else
                Me.CashFlowClassification = dr("CashFlowClassification")
            End If

            If IsDBNull(dr("SpecialAccountType")) Then
                Me.SpecialAccountType = ""
            Else
                Me.SpecialAccountType = dr("SpecialAccountType")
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

            If IsDBNull(dr("IsTaxAccount")) Then
                Me.IsTaxAccount = ""
            Else
                Me.IsTaxAccount = dr("IsTaxAccount")
            End If

            If IsDBNull(dr("TaxLineID")) Then
                Me.TaxLineID = ""
            Else
                Me.TaxLineID = dr("TaxLineID")
            End If

            If IsDBNull(dr("TaxLineName")) Then
                Me.TaxLineName = ""
            Else
                Me.TaxLineName = dr("TaxLineName")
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

            If IsDBNull(dr("UserData")) Then
                Me.UserData = ""
            Else
                Me.UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) Then
                Me.Operation = ""
            Else
                ' Lower-cased on load so the stored value has one case, e.g. "Add" or "ADD" both
                ' become "add".
                Me.Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            ' The error is logged and reported but not rethrown, so the caller gets no sign of a
            ' failed load from this Sub itself.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Account", gMyName, False)
            NewError("Account", "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record can be added. Otherwise it returns the messages joined with no
    ''' separator, so a record missing both Name and AccountType gives the two sentences run
    ''' together. An exception returns its message, so any non-empty result means the record should
    ''' not be sent.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim lMsg As String
            lMsg = ""
            If Name = "" Then
                lMsg = lMsg & "To add an Account record, you need to enter a name."
            End If

            ' AccountType is only checked for being non-empty. Whatever text it holds is passed
            ' through unchanged by BuildXml_AddRq.
            If AccountType = "" Then
                lMsg = lMsg & "To add an Account record, you need to enter an AccountType."
            End If

            Return lMsg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Account", gMyName, False)
            NewError("Account", "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' A modify request needs the record's ListID and EditSequence, which would normally come from
    ''' an earlier SetDataFromDB. Other fields are not checked because the modify builder sends only
    ''' the fields that are set.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim lMsg As String
            lMsg = ""
            If ListID = "" Then
                lMsg = lMsg & "To update an Account record, you have to provide a valid ListID."
            End If

            If EditSequence = "" Then
                lMsg = lMsg & "To update an Account record, you have to provide a valid EditSequence."
            End If

            Return lMsg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Account", gMyName, False)
            NewError("Account", "CheckBeforeSend_ModRq", ex.Message, "", Nothing)
            Return ex.Message
        End Try

    End Function


    ''' <summary>
    ''' Appends child elements to the shared gXmlBuilder in a fixed order and opens no enclosing
    ''' element of its own. The surrounding request element must already be open in gXmlBuilder, and
    ''' closing it is left to whoever opened it. Returns "" on success or the exception message on
    ''' failure.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                ' If Boolean.Parse throws here or at a later parse, control jumps to Catch.
                ' Nothing in this method removes the elements already appended to gXmlBuilder.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(Boolean.Parse(IsActive)))
                ' The ParentRef aggregate is opened only when at least one of its two parts is
                ' set. When both are set, ListID is written before FullName inside it.
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
                If AccountType <> "" Then .CreateElement("AccountType", AccountType)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                If BankNumber <> "" Then .CreateElement("BankNumber", BankNumber)
                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' The text is parsed to a Decimal and then passed to QBFormatDecimal. For example,
                ' "250.00" becomes the Decimal 250.00 before formatting. Text that cannot be
                ' parsed under the current culture throws.
                If OpenBalance <> "" Then .CreateElement("OpenBalance", .QBFormatDecimal(Decimal.Parse(OpenBalance)))
                ' QBFormatDate is called twice, once to test and once to write. The element is
                ' added only when the formatted result is non-empty, so a date it cannot format is
                ' dropped without an error.
                If OpenBalanceDate <> "" Then If .QBFormatDate(OpenBalanceDate) <> "" Then .CreateElement("OpenBalanceDate", .QBFormatDate(OpenBalanceDate))
                ' SalesTaxCodeRef and CurrencyRef below follow the same rule as ParentRef: the
                ' aggregate appears only if its ListID or FullName is set.
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If TaxLineID <> "" Then .CreateElement("TaxLineID", TaxLineID)
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If
            End With
            ' Assigning to the function name sets the return value to "", which the caller reads
            ' as success.
            BuildXml_AddRq = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Account", gMyName, False)
            NewError("Account", "BuildXmlAddRq", ex.Message, "", Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds the same elements as BuildXml_AddRq, in the same order, but puts ListID and
    ''' EditSequence first. Because empty fields are skipped, a modify request carries only the
    ''' fields that hold values. A field cleared to "" is therefore left out rather than sent as
    ''' empty.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' These two lines are guarded only by the empty check. Running
                ' CheckBeforeSend_ModRq first is what ensures both are actually present.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(Boolean.Parse(IsActive)))
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
                If AccountType <> "" Then .CreateElement("AccountType", AccountType)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                If BankNumber <> "" Then .CreateElement("BankNumber", BankNumber)
                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' Has the same parse rules as the add builder: OpenBalance must parse as Decimal,
                ' and OpenBalanceDate is written only when QBFormatDate returns non-empty text.
                If OpenBalance <> "" Then .CreateElement("OpenBalance", .QBFormatDecimal(Decimal.Parse(OpenBalance)))
                If OpenBalanceDate <> "" Then If .QBFormatDate(OpenBalanceDate) <> "" Then .CreateElement("OpenBalanceDate", .QBFormatDate(OpenBalanceDate))
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If TaxLineID <> "" Then .CreateElement("TaxLineID", TaxLineID)
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If
            End With
            BuildXml_ModRq = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Account", gMyName, False)
            NewError("Account", "BuildXml_ModRq", ex.Message, "", Nothing)
            ' Returns the exception message so a non-empty result marks the build as failed, like
            ' the add builder. Elements appended before the failure stay in gXmlBuilder.
            Return ex.Message
        End Try
    End Function

End Class
