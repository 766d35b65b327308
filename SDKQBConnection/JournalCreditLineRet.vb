''' <summary>
''' Holds one credit line of a journal entry as plain strings, loads it from a database row and
''' writes it out as request XML through the shared gXmlBuilder. A caller can run
''' CheckBeforeSend_AddRq or CheckBeforeSend_ModRq, which append any problem text to the BeforeSend
''' string passed in, and then BuildXml_AddRq or BuildXml_ModRq to write a JournalCreditLine or
''' JournalLineMod aggregate into whatever document the builder holds. An empty string means "not
''' set" throughout: the constructor and the loader use it for missing values, and both builders
''' skip any element whose value is empty. Every method catches its own exceptions, logs them
''' through glog and NewError, and does not rethrow.
''' </summary>
Public Class JournalCreditLineRet
  'db table
  Public Const TableNameQB As String = "JournalCreditLine"
  Public Const TableNameDB As String = "journalcreditlineret"
  'Fields
  Public TxnLineID As String
  Public AccountRef_ListID As String
  Public AccountRef_FullName As String
  ''' <summary>
  ''' Kept as text; both builders run it through Decimal.Parse, so a non-numeric value throws inside
  ''' their Try and every later element, including the closing EndAggregate, is skipped.
  ''' </summary>
  Public Amount As String
  Public Memo As String
  ''' <summary>
  ''' Loaded from the row but written by neither builder.
  ''' </summary>
  Public IsAdjustment As String
  Public EntityRef_ListID As String
  Public EntityRef_FullName As String
  Public ClassRef_ListID As String
  Public ClassRef_FullName As String
  Public ItemSalesTaxRef_ListID As String
  Public ItemSalesTaxRef_FullName As String
  Public BillableStatus As String
  ''' <summary>
  ''' Read from the row but never written to XML by this class.
  ''' </summary>
  Public PARENT_IDKEY As String

  ''' <summary>
  ''' Starting every field at "" lets the builders' &lt;&gt; "" tests run without first checking for
  ''' Nothing.
  ''' </summary>
  Public Sub New()
    TxnLineID = ""
    AccountRef_ListID = ""
    AccountRef_FullName = ""
    Amount = ""
    Memo = ""
    IsAdjustment = ""
    EntityRef_ListID = ""
    EntityRef_FullName = ""
    ClassRef_ListID = ""
    ClassRef_FullName = ""
    ItemSalesTaxRef_ListID = ""
    ItemSalesTaxRef_FullName = ""
    BillableStatus = ""
    PARENT_IDKEY = ""
  End Sub

  ''' <summary>
  ''' Columns are read by name. A DBNull becomes "", and any other value is converted into the
  ''' string field by implicit conversion. A missing column throws at that line, so the fields
  ''' before it are already updated and the fields after it keep their old values.
  ''' </summary>
  Public Sub SetDataFromDB(ByRef dr As Object)

    Try
      If IsDBNull(dr("TxnLineID")) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
      If IsDBNull(dr("AccountRef_ListID")) Then AccountRef_ListID = "" Else AccountRef_ListID = dr("AccountRef_ListID")
      If IsDBNull(dr("AccountRef_FullName")) Then AccountRef_FullName = "" Else AccountRef_FullName = dr("AccountRef_FullName")
      If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
      If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
      If IsDBNull(dr("IsAdjustment")) Then IsAdjustment = "" Else IsAdjustment = dr("IsAdjustment")
      If IsDBNull(dr("EntityRef_ListID")) Then EntityRef_ListID = "" Else EntityRef_ListID = dr("EntityRef_ListID")
      If IsDBNull(dr("EntityRef_FullName")) Then EntityRef_FullName = "" Else EntityRef_FullName = dr("EntityRef_FullName")
      If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
      If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
      If IsDBNull(dr("ItemSalesTaxRef_ListID")) Then ItemSalesTaxRef_ListID = "" Else ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID")
      If IsDBNull(dr("ItemSalesTaxRef_FullName")) Then ItemSalesTaxRef_FullName = "" Else ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName")
      If IsDBNull(dr("BillableStatus")) Then BillableStatus = "" Else BillableStatus = dr("BillableStatus")
      If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")

    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. JournalCreditLineRet", gMyName, False)
      NewError("JournalCreditLineRet", "SetDataFromDB", ex.Message, "", Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' The Try block is empty, so an add request gets no checks here and BeforeSend comes back
  ''' unchanged.
  ''' </summary>
  Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)

    Try

    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. JournalCreditLineRet", gMyName, False)
      BeforeSend = BeforeSend & ex.Message
      NewError("JournalCreditLineRet", "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
    End Try
  End Sub

  Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)

    Try


      ' Messages are appended with no separator, so the caller receives them run together with any
      ' text already in BeforeSend.
      If TxnLineID = "" Then BeforeSend = BeforeSend & "To update a JournalCreditLineRet, you need to enter a TxnLineID."

    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. JournalCreditLineRet", gMyName, False)
      BeforeSend = BeforeSend & ex.Message
      NewError("JournalCreditLineRet", "CheckBeforeSend_ModRq", ex.Message, "", Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Elements are written in a fixed order, and each reference aggregate closes before the next
  ''' field. Callers must already have the enclosing aggregate open on gXmlBuilder.
  ''' </summary>
  Public Sub BuildXml_AddRq()

    Try
      With gXmlBuilder
        .OpenAggregateOnly(JournalCreditLineRet.TableNameQB, "", "", "")

        ' The reference is written when either part is set, and ListID takes precedence. With
        ' ListID "80000001" and FullName "Sales", only the ListID is written. With ListID "" and
        ' FullName "Sales", only the FullName is written.
        If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
          .OpenAggregateOnly("AccountRef", "", "", "")
          If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)

          If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
          .EndAggregate("AccountRef")
        End If
        ' The parsed Decimal is passed to the builder's QBFormatDecimalTotal rather than written
        ' as the raw input string.
        If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
        If Memo <> "" Then .CreateElement("Memo", Memo)

        If EntityRef_ListID <> "" Or EntityRef_FullName <> "" Then
          .OpenAggregateOnly("EntityRef", "", "", "")
          If EntityRef_ListID <> "" Then .CreateElement("ListID", EntityRef_ListID)

          If EntityRef_FullName <> "" And EntityRef_ListID = "" Then .CreateElement("FullName", EntityRef_FullName)
          .EndAggregate("EntityRef")
        End If
        If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
          .OpenAggregateOnly("ClassRef", "", "", "")
          If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)

          If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
          .EndAggregate("ClassRef")
        End If
        If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
          .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
          If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)

          If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
          .EndAggregate("ItemSalesTaxRef")
        End If
        ' BillableStatus is copied as it stands, with no check against allowed values.
        If BillableStatus <> "" Then .CreateElement("BillableStatus", BillableStatus)

        ' Closes the same aggregate name opened at the start, so the output stays balanced when no
        ' exception occurs.
        .EndAggregate(JournalCreditLineRet.TableNameQB)
      End With
    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. JournalCreditLine", gMyName, False)
      NewError(JournalCreditLineRet.TableNameQB, "BuildXml_AddRq", ex.Message, "", Nothing)
    End Try

  End Sub
  ''' <summary>
  ''' Uses the same field rules as BuildXml_AddRq, but wraps them in JournalLineMod, adds TxnLineID
  ''' when set, and marks the line type explicitly.
  ''' </summary>
  Public Sub BuildXml_ModRq()

    Try
      With gXmlBuilder
        .OpenAggregateOnly("JournalLineMod", "", "", "")
        If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
        ' Always written as "Credit", because this class only ever describes credit lines and the
        ' modify aggregate needs the type to be stated.
        .CreateElement("JournalLineType", "Credit")
        If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
          .OpenAggregateOnly("AccountRef", "", "", "")
          If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)

          If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
          .EndAggregate("AccountRef")
        End If
        If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
        If Memo <> "" Then .CreateElement("Memo", Memo)

        If EntityRef_ListID <> "" Or EntityRef_FullName <> "" Then
          .OpenAggregateOnly("EntityRef", "", "", "")
          If EntityRef_ListID <> "" Then .CreateElement("ListID", EntityRef_ListID)

          If EntityRef_FullName <> "" And EntityRef_ListID = "" Then .CreateElement("FullName", EntityRef_FullName)
          .EndAggregate("EntityRef")
        End If
        If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
          .OpenAggregateOnly("ClassRef", "", "", "")
          If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)

          If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
          .EndAggregate("ClassRef")
        End If
        If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
          .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
          If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)

          If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
          .EndAggregate("ItemSalesTaxRef")
        End If
        If BillableStatus <> "" Then .CreateElement("BillableStatus", BillableStatus)

        ' Closes JournalLineMod, the aggregate opened at the start of this method.
        .EndAggregate("JournalLineMod")
      End With
    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. JournalCreditLine", gMyName, False)
      NewError(JournalCreditLineRet.TableNameQB, "BuildXml_ModRq", ex.Message, "", Nothing)
    End Try
  End Sub
End Class
