Imports SDKDatabase
Imports System.Data.OleDb
Imports QuickBookEntities

Partial Public Class PurchaseOrders
    ''' <summary>
    ''' Writes each purchase order header into purchaseorder. When gSupportSubTablesPopulate is set,
    ''' it then rewrites the linked transactions, line items and line groups of every order in three
    ''' further passes. Each order, and each order's set of child rows, has its own Try, so a value
    ''' that fails costs only that order and the loop goes on. An empty list writes nothing and
    ''' raises no events.
    ''' </summary>
    Private Sub OraclePopulate(_purchaseOrderList As List(Of PurchaseOrder))
        ' sSQL is declared outside the loop so the Catch can log the statement text that was being
        ' built when the failure happened.
        Dim sSQL As String = ""
        ' si holds only the existence query. It is never passed to the log, so a failure in that
        ' query reports the TxnID and the driver's message but no statement text. The text is
        ' rebuilt for each order that runs the check, although only the bound TxnID value changes
        ' between orders.
        Dim si As String = ""
        ' iv is Object because ExecuteScalar hands back the COUNT(*) result boxed. The test "iv >
        ' 0" below compares it through late binding. It starts at 0, so an order reaches the
        ' insert branch whenever no count has been read.
        Dim iv As Object = 0
        ' sp collects the column names and vp the matching placeholders for every INSERT in this
        ' method. The two must grow item for item, or the column and value counts differ and
        ' Oracle rejects the statement.
        Dim sp As String = ""
        ' vp holds placeholders written with a leading colon, which is how ODP.NET marks a bind
        ' variable in the SQL text. Each entry is paired with exactly one OracleParameter added in
        ' the same If block. A block that appends to vp without adding a parameter, or adds a
        ' parameter without appending to vp, shifts every value after it by one position.
        Dim vp As String = ""


        ' p takes its type from the list, so every field below is a String compared with "". In
        ' Visual Basic a Nothing string is equal to "", so a field left as Nothing is skipped
        ' exactly like an empty one and never reaches a parameter. Any exception thrown anywhere
        ' in the body moves straight to this iteration's Catch. The next order then starts from a
        ' fresh statement.
        For Each p In _purchaseOrderList
            Try
                ' Cancellation is checked before each order, so an order already being written
                ' always completes its statement. Exit Sub also skips every sub-table pass,
                ' leaving the headers written so far in place.
                If gCancel Then RaiseEvent CancelEvent() : Exit Sub

                ' gRecordSent counts every order attempted, including ones that fail later.
                ' gRowsUpdated and gRowsAdded only move after a statement has run.
                gRecordSent += 1
                ' Cleared for each order, so a failure in the count query logs an empty statement
                ' rather than the previous order's SQL.
                sSQL = ""
                ' The status text is the same for every order; only RecordEvent changes from one
                ' order to the next. RaiseEvent runs the attached handlers synchronously on this
                ' thread. A slow handler therefore delays the write, and a handler that throws
                ' sends this order to its Catch before any SQL runs.
                RaiseEvent StatusEvent("Sending to database: PurchaseOrder")
                ' Progress is raised against gtotalRecord before the order is written, so the
                ' reported count includes the order in progress.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence check runs only when gSupportUserDataField is set, gAppendData is
                ' empty or RefreshFromQB is writing. Otherwise iv keeps the value from the last
                ' count query made in this call. Before any such query that value is 0, so the order
                ' goes to the insert branch without a lookup.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' TxnID alone decides update versus insert: a count above 0 means a stored row
                    ' already exists for this order.
                    si = "SELECT COUNT(*) FROM purchaseorder WHERE TxnID = :TxnID"
                    ' The count command receives its text and connection in the constructor,
                    ' unlike the write commands, which attach the connection only after their text
                    ' is complete. It has a single placeholder and a single parameter, so
                    ' positional and name binding give the same result here.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(si, oConnOracle)
                    ' Oracle treats an empty string as NULL, and "TxnID = NULL" matches no row. An
                    ' order with an empty TxnID therefore counts 0 and takes the insert branch.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", p.TxnID))
                    ' ExecuteScalar returns the first column of the first row, and COUNT(*) always
                    ' yields exactly one row. Take a list holding two orders with the same TxnID,
                    ' with the check running for both. The first order counts 0 and is inserted.
                    ' The second then counts 1 and updates that new row, so the later order's
                    ' non-empty fields overwrite the earlier ones.
                    iv = commandOracle.ExecuteScalar
                    ' The count command is disposed as soon as its value is read, before the write
                    ' command is created, so only one command is live at a time. If ExecuteScalar
                    ' throws, this line is skipped. The Catch then disposes the count command
                    ' through the same commandOracle variable.
                    commandOracle.Dispose()
                End If
                ' In the update branch only fields with a non-empty value are written. A field
                ' that is empty in the source keeps whatever the stored row already holds; it is
                ' not cleared.
                If iv > 0 Then
                    ' The exact text "UPDATE purchaseorder Set " matters. The Replace that runs
                    ' after LSData is appended looks for that string followed by a comma, and that
                    ' is what strips the comma when TimeCreated is empty. Changing the spacing or
                    ' case in either place stops the Replace from matching, leaving
                    ' ",TimeModified=..." straight after Set.
                    sSQL = "UPDATE purchaseorder" & " Set "
                    ' A fresh command is made for each statement. Its connection is attached only
                    ' after the text is complete.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    ' A new command is created for every order, so parameters added for an earlier
                    ' order cannot carry into this one. Every .Parameters.Add inside this With
                    ' block targets the command just created.
                    With commandOracle
                        ' ODP.NET binds parameters by position unless BindByName is set, and no
                        ' command in this method sets it. Each Parameters.Add must therefore come
                        ' in the same order as its placeholder is appended to the SQL text. If one
                        ' is moved, values land in the wrong columns or fail to convert, and no
                        ' error names the swap.
                        .Parameters.Clear()

                        ' Only this assignment is appended without a leading comma, and every
                        ' later one starts with ",". The SET list therefore relies on TimeCreated
                        ' being the first field written. With TimeCreated, Memo and TxnID set, the
                        ' finished text is "UPDATE purchaseorder Set
                        ' TimeCreated=:TimeCreated,Memo=:Memo,LSData=:LSData WHERE TxnID=:TxnID".
                        If p.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text that does
                            ' not parse throws FormatException before the statement runs, and the
                            ' order goes to the Catch without any change to its row.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(p.TimeCreated)))
                            ' The assignment list grows by one for each non-empty field. With
                            ' TimeCreated, TxnDate and TotalAmount set, the parameters are
                            ' TimeCreated, TxnDate, TotalAmount, LSData and TxnID, in that order.
                            ' These match the five placeholders in the order they appear in the
                            ' text.
                            sSQL = sSQL & "TimeCreated=:TimeCreated"
                        End If

                        ' TimeModified is parsed the same way as TimeCreated. The fields are tried
                        ' in order, so if TimeCreated fails to parse, the exception comes from it
                        ' and TimeModified is never reached. Either failure costs the whole order.
                        If p.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(p.TimeModified)))
                            sSQL = sSQL & ",TimeModified=:TimeModified"
                        End If

                        ' EditSequence is bound as the text received, with no numeric conversion.
                        ' Any leading zeros or other spelling reach the database unchanged,
                        ' subject only to whatever conversion the column's type applies.
                        If p.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", p.EditSequence))
                            sSQL = sSQL & ",EditSequence=:EditSequence"
                        End If

                        ' TxnNumber is also bound as text. If the column is numeric, Oracle
                        ' converts the value during the statement. Text that Oracle cannot read as
                        ' a number fails at ExecuteNonQuery rather than here, and still lands in
                        ' the Catch for this order.
                        If p.TxnNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", p.TxnNumber))
                            sSQL = sSQL & ",TxnNumber=:TxnNumber"
                        End If

                        ' The ListID and FullName of each reference are tested separately. One can
                        ' be replaced while the other keeps its stored value if the source leaves
                        ' it empty.
                        If p.VendorRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorRef_ListID", p.VendorRef_ListID))
                            sSQL = sSQL & ",VendorRef_ListID=:VendorRef_ListID"
                        End If

                        If p.VendorRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorRef_FullName", p.VendorRef_FullName))
                            sSQL = sSQL & ",VendorRef_FullName=:VendorRef_FullName"
                        End If

                        ' The class, site, site location, ship-to, template, terms, ship method,
                        ' currency and sales tax references all use the same two-column pattern as
                        ' the vendor reference. In each pair, ListID is added before FullName. The
                        ' update and insert branches add these pairs in the same relative order,
                        ' so the column order of the two statements matches.
                        If p.ClassRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", p.ClassRef_ListID))
                            sSQL = sSQL & ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        If p.ClassRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", p.ClassRef_FullName))
                            sSQL = sSQL & ",ClassRef_FullName=:ClassRef_FullName"
                        End If

                        If p.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID", p.InvSiteRef_ListID))
                            sSQL = sSQL & ",InvSiteRef_ListID=:InvSiteRef_ListID"
                        End If

                        If p.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName", p.InvSiteRef_FullName))
                            sSQL = sSQL & ",InvSiteRef_FullName=:InvSiteRef_FullName"
                        End If

                        If p.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID", p.InvSiteLocRef_ListID))
                            sSQL = sSQL & ",InvSiteLocRef_ListID=:InvSiteLocRef_ListID"
                        End If

                        If p.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName", p.InvSiteLocRef_FullName))
                            sSQL = sSQL & ",InvSiteLocRef_FullName=:InvSiteLocRef_FullName"
                        End If

                        If p.ShipToEntityRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipToEntityRef_ListID", p.ShipToEntityRef_ListID))
                            sSQL = sSQL & ",ShipToEntityRef_ListID=:ShipToEntityRef_ListID"
                        End If

                        If p.ShipToEntityRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipToEntityRef_FullName", p.ShipToEntityRef_FullName))
                            sSQL = sSQL & ",ShipToEntityRef_FullName=:ShipToEntityRef_FullName"
                        End If

                        If p.TemplateRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateRef_ListID", p.TemplateRef_ListID))
                            sSQL = sSQL & ",TemplateRef_ListID=:TemplateRef_ListID"
                        End If

                        If p.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateRef_FullName", p.TemplateRef_FullName))
                            sSQL = sSQL & ",TemplateRef_FullName=:TemplateRef_FullName"
                        End If

                        If p.TxnDate <> "" Then
                            ' TxnDate follows the same culture-dependent parse as TimeCreated, so
                            ' a date the current culture cannot read skips the whole order.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(p.TxnDate)))
                            sSQL = sSQL & ",TxnDate=:TxnDate"
                        End If

                        ' RefNumber is bound as text and plays no part in finding the row. Two
                        ' orders with the same RefNumber but different TxnID values therefore
                        ' update or insert separate rows.
                        If p.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", p.RefNumber))
                            sSQL = sSQL & ",RefNumber=:RefNumber"
                        End If

                        ' Each address line is independent. A line that becomes empty in the
                        ' source leaves the old stored text in place, since empty fields are never
                        ' written.
                        If p.VendorAddress_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr1", p.VendorAddress_Addr1))
                            sSQL = sSQL & ",VendorAddress_Addr1=:VendorAddress_Addr1"
                        End If

                        If p.VendorAddress_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr2", p.VendorAddress_Addr2))
                            sSQL = sSQL & ",VendorAddress_Addr2=:VendorAddress_Addr2"
                        End If

                        If p.VendorAddress_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr3", p.VendorAddress_Addr3))
                            sSQL = sSQL & ",VendorAddress_Addr3=:VendorAddress_Addr3"
                        End If

                        If p.VendorAddress_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr4", p.VendorAddress_Addr4))
                            sSQL = sSQL & ",VendorAddress_Addr4=:VendorAddress_Addr4"
                        End If

                        If p.VendorAddress_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr5", p.VendorAddress_Addr5))
                            sSQL = sSQL & ",VendorAddress_Addr5=:VendorAddress_Addr5"
                        End If

                        If p.VendorAddress_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_City", p.VendorAddress_City))
                            sSQL = sSQL & ",VendorAddress_City=:VendorAddress_City"
                        End If

                        If p.VendorAddress_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_State", p.VendorAddress_State))
                            sSQL = sSQL & ",VendorAddress_State=:VendorAddress_State"
                        End If

                        If p.VendorAddress_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_PostalCode", p.VendorAddress_PostalCode))
                            sSQL = sSQL & ",VendorAddress_PostalCode=:VendorAddress_PostalCode"
                        End If

                        If p.VendorAddress_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Country", p.VendorAddress_Country))
                            sSQL = sSQL & ",VendorAddress_Country=:VendorAddress_Country"
                        End If

                        If p.VendorAddress_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Note", p.VendorAddress_Note))
                            sSQL = sSQL & ",VendorAddress_Note=:VendorAddress_Note"
                        End If

                        ' The ship-to address block mirrors the vendor address block field for
                        ' field, and the two blocks are independent. A re-sent order can change
                        ' its shipping lines while the stored vendor address lines stay as they
                        ' were, or the other way round.
                        If p.ShipAddress_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr1", p.ShipAddress_Addr1))
                            sSQL = sSQL & ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        End If

                        If p.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr2", p.ShipAddress_Addr2))
                            sSQL = sSQL & ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        End If

                        If p.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr3", p.ShipAddress_Addr3))
                            sSQL = sSQL & ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        End If

                        If p.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr4", p.ShipAddress_Addr4))
                            sSQL = sSQL & ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        End If

                        If p.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr5", p.ShipAddress_Addr5))
                            sSQL = sSQL & ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        End If

                        If p.ShipAddress_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_City", p.ShipAddress_City))
                            sSQL = sSQL & ",ShipAddress_City=:ShipAddress_City"
                        End If

                        If p.ShipAddress_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_State", p.ShipAddress_State))
                            sSQL = sSQL & ",ShipAddress_State=:ShipAddress_State"
                        End If

                        If p.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_PostalCode", p.ShipAddress_PostalCode))
                            sSQL = sSQL & ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        End If

                        If p.ShipAddress_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Country", p.ShipAddress_Country))
                            sSQL = sSQL & ",ShipAddress_Country=:ShipAddress_Country"
                        End If

                        If p.ShipAddress_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Note", p.ShipAddress_Note))
                            sSQL = sSQL & ",ShipAddress_Note=:ShipAddress_Note"
                        End If

                        If p.TermsRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TermsRef_ListID", p.TermsRef_ListID))
                            sSQL = sSQL & ",TermsRef_ListID=:TermsRef_ListID"
                        End If

                        If p.TermsRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TermsRef_FullName", p.TermsRef_FullName))
                            sSQL = sSQL & ",TermsRef_FullName=:TermsRef_FullName"
                        End If

                        If p.DueDate <> "" Then
                            ' DueDate and ExpectedDate are parsed as dates only when present; an
                            ' absent date leaves the stored one unchanged.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DueDate", Convert.ToDateTime(p.DueDate)))
                            sSQL = sSQL & ",DueDate=:DueDate"
                        End If

                        ' ExpectedDate is parsed with the current culture, like DueDate. Text that
                        ' is valid in both month-first and day-first order can parse without error
                        ' to a different day than the source meant. The wrong day is then stored
                        ' silently instead of sending the order to the Catch.
                        If p.ExpectedDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExpectedDate", Convert.ToDateTime(p.ExpectedDate)))
                            sSQL = sSQL & ",ExpectedDate=:ExpectedDate"
                        End If

                        If p.ShipMethodRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipMethodRef_ListID", p.ShipMethodRef_ListID))
                            sSQL = sSQL & ",ShipMethodRef_ListID=:ShipMethodRef_ListID"
                        End If

                        If p.ShipMethodRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipMethodRef_FullName", p.ShipMethodRef_FullName))
                            sSQL = sSQL & ",ShipMethodRef_FullName=:ShipMethodRef_FullName"
                        End If

                        ' FOB is free text and goes to its column as received.
                        If p.FOB <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FOB", p.FOB))
                            sSQL = sSQL & ",FOB=:FOB"
                        End If

                        If p.TotalAmount <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so "1234.50" is stored
                            ' as 1234.5 on any machine. Text that does not parse throws and skips
                            ' the whole order.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(p.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                            sSQL = sSQL & ",TotalAmount=:TotalAmount"
                        End If

                        ' The currency reference is independent of the amount fields. An order
                        ' that changes currency but sends no ExchangeRate keeps the stored rate
                        ' next to the new currency.
                        If p.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", p.CurrencyRef_ListID))
                            sSQL = sSQL & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If

                        If p.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", p.CurrencyRef_FullName))
                            sSQL = sSQL & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If

                        If p.ExchangeRate <> "" Then
                            ' ExchangeRate and TotalAmountInHomeCurrency are converted separately
                            ' and stored as received. For example, TotalAmount 100.00 at rate 1.25
                            ' arrives with 125.00 as the home amount, and nothing here recomputes
                            ' or compares the three.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(p.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            sSQL = sSQL & ",ExchangeRate=:ExchangeRate"
                        End If

                        ' Under the invariant culture a comma is a group separator, not a decimal
                        ' separator. "125,00" therefore parses as 12500, not 125. Amounts must
                        ' arrive with a dot as the decimal separator for the stored value to match
                        ' the source.
                        If p.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(p.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            sSQL = sSQL & ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                        End If

                        ' Memo is bound as text. A value longer than the column allows is rejected
                        ' by Oracle at ExecuteNonQuery, and the whole order goes to the Catch with
                        ' no column changed.
                        If p.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", p.Memo))
                            sSQL = sSQL & ",Memo=:Memo"
                        End If

                        If p.VendorMsg <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorMsg", p.VendorMsg))
                            sSQL = sSQL & ",VendorMsg=:VendorMsg"
                        End If

                        If p.IsToBePrinted <> "" Then
                            ' The Is... flags are bound as the text received, not converted to a
                            ' number or boolean, so the column gets whatever spelling the source
                            ' uses.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBePrinted", p.IsToBePrinted))
                            sSQL = sSQL & ",IsToBePrinted=:IsToBePrinted"
                        End If

                        If p.IsToBeEmailed <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBeEmailed", p.IsToBeEmailed))
                            sSQL = sSQL & ",IsToBeEmailed=:IsToBeEmailed"
                        End If

                        If p.IsTaxIncluded <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxIncluded", p.IsTaxIncluded))
                            sSQL = sSQL & ",IsTaxIncluded=:IsTaxIncluded"
                        End If

                        If p.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", p.SalesTaxCodeRef_ListID))
                            sSQL = sSQL & ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If

                        If p.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", p.SalesTaxCodeRef_FullName))
                            sSQL = sSQL & ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If

                        If p.Other1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other1", p.Other1))
                            sSQL = sSQL & ",Other1=:Other1"
                        End If

                        If p.Other2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other2", p.Other2))
                            sSQL = sSQL & ",Other2=:Other2"
                        End If

                        ' IsManuallyClosed and IsFullyReceived are bound as text like the other
                        ' header flags. The group pass handles IsPrintItemsInGroup differently: it
                        ' converts that flag to 1 or 0 before binding.
                        If p.IsManuallyClosed <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsManuallyClosed", p.IsManuallyClosed))
                            sSQL = sSQL & ",IsManuallyClosed=:IsManuallyClosed"
                        End If

                        If p.IsFullyReceived <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsFullyReceived", p.IsFullyReceived))
                            sSQL = sSQL & ",IsFullyReceived=:IsFullyReceived"
                        End If

                        ' ExternalGUID is passed through as text with no GUID parsing. Any
                        ' non-empty string is written as it stands.
                        If p.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", p.ExternalGUID))
                            sSQL = sSQL & ",ExternalGUID=:ExternalGUID"
                        End If

                        If p.CustomField1 <> "" Then
                            ' CustomField1 to CustomField15 follow the same rule as every other
                            ' field: an empty value leaves the stored column unchanged.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", p.CustomField1))
                            sSQL = sSQL & ",CustomField1=:CustomField1"
                        End If

                        If p.CustomField2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", p.CustomField2))
                            sSQL = sSQL & ",CustomField2=:CustomField2"
                        End If

                        If p.CustomField3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", p.CustomField3))
                            sSQL = sSQL & ",CustomField3=:CustomField3"
                        End If

                        If p.CustomField4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", p.CustomField4))
                            sSQL = sSQL & ",CustomField4=:CustomField4"
                        End If

                        If p.CustomField5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", p.CustomField5))
                            sSQL = sSQL & ",CustomField5=:CustomField5"
                        End If

                        If p.CustomField6 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", p.CustomField6))
                            sSQL = sSQL & ",CustomField6=:CustomField6"
                        End If


                        If p.CustomField7 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", p.CustomField7))
                            sSQL = sSQL & ",CustomField7=:CustomField7"
                        End If

                        If p.CustomField8 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", p.CustomField8))
                            sSQL = sSQL & ",CustomField8=:CustomField8"
                        End If

                        If p.CustomField9 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", p.CustomField9))
                            sSQL = sSQL & ",CustomField9=:CustomField9"
                        End If

                        If p.CustomField10 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", p.CustomField10))
                            sSQL = sSQL & ",CustomField10=:CustomField10"
                        End If

                        If p.CustomField11 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", p.CustomField11))
                            sSQL = sSQL & ",CustomField11=:CustomField11"
                        End If

                        If p.CustomField12 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", p.CustomField12))
                            sSQL = sSQL & ",CustomField12=:CustomField12"
                        End If

                        If p.CustomField13 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", p.CustomField13))
                            sSQL = sSQL & ",CustomField13=:CustomField13"
                        End If

                        If p.CustomField14 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", p.CustomField14))
                            sSQL = sSQL & ",CustomField14=:CustomField14"
                        End If

                        If p.CustomField15 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", p.CustomField15))
                            sSQL = sSQL & ",CustomField15=:CustomField15"
                        End If

                        ' LSData is written on every update, whatever the order holds, with an
                        ' empty string. Oracle stores an empty string as NULL, so each re-sent
                        ' order clears that column. The insert branch never names LSData, so a new
                        ' row gets the column's default.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        sSQL = sSQL & ",LSData=:LSData"
                        ' The Replace strips the comma left when TimeCreated is empty. With only
                        ' TimeModified set, the text reads "UPDATE purchaseorder Set
                        ' ,TimeModified=:TimeModified,LSData=:LSData" and becomes "UPDATE
                        ' purchaseorder Set TimeModified=:TimeModified,LSData=:LSData". LSData is
                        ' always appended, so the SET list is never empty, even for an order whose
                        ' fields are all blank.
                        sSQL = sSQL.Replace("UPDATE purchaseorder Set ,", "UPDATE purchaseorder Set ")

                        If p.UserData <> "" Then
                            ' UserData is appended after LSData, and its parameter is added in the
                            ' same place, keeping positional binding aligned.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", p.UserData))
                            sSQL = sSQL & ",UserData=:UserData"
                        End If

                        ' The TxnID parameter is added last because the WHERE placeholder is
                        ' the last one in the text. Adding it earlier would bind the key to a
                        ' SET column.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(p.TxnID, "")))
                        sSQL = sSQL & " WHERE TxnID=:TxnID"

                        ' The method neither opens nor closes oConnOracle, so the connection must
                        ' already be open when this is called.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' The text is assigned only once all assignments and the WHERE clause are
                        ' appended. The parameter collection and the text are therefore final
                        ' together when ExecuteNonQuery runs.
                        .CommandText = sSQL
                    End With
                    ' The affected-row count is not read. gRowsUpdated rises once per statement
                    ' that runs without an exception, whatever number of rows it touched.
                    commandOracle.ExecuteNonQuery()
                    ' The command is disposed before the counter moves. After a successful update,
                    ' commandOracle still refers to the disposed command until the next order
                    ' replaces it.
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' sp and vp are shared across orders, so they are reset here. Otherwise an
                    ' INSERT would carry the previous order's columns.
                    sp = ""
                    vp = ""
                    ' An order can reach this branch while a row with its TxnID already exists.
                    ' This happens when the existence check was skipped and iv still holds 0. The
                    ' insert then runs against the existing key; if the table's constraints reject
                    ' it, the order ends in the Catch with nothing written.
                    sSQL = "INSERT INTO purchaseorder ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' TxnID is the only column appended without a leading comma, so both lists
                        ' rely on it coming first. For an order with TxnID, TxnDate and Memo set,
                        ' the statement becomes "INSERT INTO purchaseorder ( TxnID,TxnDate,Memo )
                        ' VALUES ( :TxnID,:TxnDate,:Memo )".
                        If p.TxnID <> "" Then
                            ' In the insert, TxnID is written as a column value. In the update it
                            ' appears only in the WHERE clause and is never rewritten. An empty
                            ' TxnID leaves the column out of the insert entirely.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", p.TxnID))
                            sp = sp & "TxnID"
                            vp = vp & ":TxnID"
                        End If

                        ' From here every column is appended with a leading comma, which is why
                        ' TxnID must open both lists.
                        If p.TimeCreated <> "" Then
                            ' Parsed with the current culture as in the update branch; a failure
                            ' here skips the insert for this order.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(p.TimeCreated)))
                            sp = sp & ",TimeCreated"
                            vp = vp & ",:TimeCreated"
                        End If

                        If p.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(p.TimeModified)))
                            sp = sp & ",TimeModified"
                            vp = vp & ",:TimeModified"
                        End If

                        If p.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", p.EditSequence))
                            sp = sp & ",EditSequence"
                            vp = vp & ",:EditSequence"
                        End If

                        If p.TxnNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", p.TxnNumber))
                            sp = sp & ",TxnNumber"
                            vp = vp & ",:TxnNumber"
                        End If

                        If p.VendorRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorRef_ListID", p.VendorRef_ListID))
                            sp = sp & ",VendorRef_ListID"
                            vp = vp & ",:VendorRef_ListID"
                        End If

                        If p.VendorRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorRef_FullName", p.VendorRef_FullName))
                            sp = sp & ",VendorRef_FullName"
                            vp = vp & ",:VendorRef_FullName"
                        End If

                        If p.ClassRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", p.ClassRef_ListID))
                            sp = sp & ",ClassRef_ListID"
                            vp = vp & ",:ClassRef_ListID"
                        End If

                        If p.ClassRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", p.ClassRef_FullName))
                            sp = sp & ",ClassRef_FullName"
                            vp = vp & ",:ClassRef_FullName"
                        End If

                        If p.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID", p.InvSiteRef_ListID))
                            sp = sp & ",InvSiteRef_ListID"
                            vp = vp & ",:InvSiteRef_ListID"
                        End If

                        If p.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName", p.InvSiteRef_FullName))
                            sp = sp & ",InvSiteRef_FullName"
                            vp = vp & ",:InvSiteRef_FullName"
                        End If

                        If p.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID", p.InvSiteLocRef_ListID))
                            sp = sp & ",InvSiteLocRef_ListID"
                            vp = vp & ",:InvSiteLocRef_ListID"
                        End If

                        If p.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName", p.InvSiteLocRef_FullName))
                            sp = sp & ",InvSiteLocRef_FullName"
                            vp = vp & ",:InvSiteLocRef_FullName"
                        End If

                        If p.ShipToEntityRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipToEntityRef_ListID", p.ShipToEntityRef_ListID))
                            sp = sp & ",ShipToEntityRef_ListID"
                            vp = vp & ",:ShipToEntityRef_ListID"
                        End If

                        If p.ShipToEntityRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipToEntityRef_FullName", p.ShipToEntityRef_FullName))
                            sp = sp & ",ShipToEntityRef_FullName"
                            vp = vp & ",:ShipToEntityRef_FullName"
                        End If

                        If p.TemplateRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateRef_ListID", p.TemplateRef_ListID))
                            sp = sp & ",TemplateRef_ListID"
                            vp = vp & ",:TemplateRef_ListID"
                        End If

                        If p.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateRef_FullName", p.TemplateRef_FullName))
                            sp = sp & ",TemplateRef_FullName"
                            vp = vp & ",:TemplateRef_FullName"
                        End If

                        ' Each date column is bound as a DateTime value rather than as text, so
                        ' the column receives a date. Any time part present in the source text is
                        ' kept in that value.
                        If p.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(p.TxnDate)))
                            sp = sp & ",TxnDate"
                            vp = vp & ",:TxnDate"
                        End If

                        If p.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", p.RefNumber))
                            sp = sp & ",RefNumber"
                            vp = vp & ",:RefNumber"
                        End If

                        ' The address columns are added in the same order as in the update branch.
                        ' Binding does not depend on the two branches matching each other. It
                        ' depends only on each branch keeping its own Add and text lines paired in
                        ' one order.
                        If p.VendorAddress_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr1", p.VendorAddress_Addr1))
                            sp = sp & ",VendorAddress_Addr1"
                            vp = vp & ",:VendorAddress_Addr1"
                        End If

                        If p.VendorAddress_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr2", p.VendorAddress_Addr2))
                            sp = sp & ",VendorAddress_Addr2"
                            vp = vp & ",:VendorAddress_Addr2"
                        End If

                        If p.VendorAddress_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr3", p.VendorAddress_Addr3))
                            sp = sp & ",VendorAddress_Addr3"
                            vp = vp & ",:VendorAddress_Addr3"
                        End If

                        If p.VendorAddress_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr4", p.VendorAddress_Addr4))
                            sp = sp & ",VendorAddress_Addr4"
                            vp = vp & ",:VendorAddress_Addr4"
                        End If

                        If p.VendorAddress_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr5", p.VendorAddress_Addr5))
                            sp = sp & ",VendorAddress_Addr5"
                            vp = vp & ",:VendorAddress_Addr5"
                        End If

                        If p.VendorAddress_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_City", p.VendorAddress_City))
                            sp = sp & ",VendorAddress_City"
                            vp = vp & ",:VendorAddress_City"
                        End If

                        If p.VendorAddress_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_State", p.VendorAddress_State))
                            sp = sp & ",VendorAddress_State"
                            vp = vp & ",:VendorAddress_State"
                        End If

                        If p.VendorAddress_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_PostalCode", p.VendorAddress_PostalCode))
                            sp = sp & ",VendorAddress_PostalCode"
                            vp = vp & ",:VendorAddress_PostalCode"
                        End If


                        If p.VendorAddress_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Country", p.VendorAddress_Country))
                            sp = sp & ",VendorAddress_Country"
                            vp = vp & ",:VendorAddress_Country"
                        End If

                        If p.VendorAddress_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Note", p.VendorAddress_Note))
                            sp = sp & ",VendorAddress_Note"
                            vp = vp & ",:VendorAddress_Note"
                        End If


                        If p.ShipAddress_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr1", p.ShipAddress_Addr1))
                            sp = sp & ",ShipAddress_Addr1"
                            vp = vp & ",:ShipAddress_Addr1"
                        End If

                        If p.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr2", p.ShipAddress_Addr2))
                            sp = sp & ",ShipAddress_Addr2"
                            vp = vp & ",:ShipAddress_Addr2"
                        End If

                        If p.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr3", p.ShipAddress_Addr3))
                            sp = sp & ",ShipAddress_Addr3"
                            vp = vp & ",:ShipAddress_Addr3"
                        End If

                        If p.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr4", p.ShipAddress_Addr4))
                            sp = sp & ",ShipAddress_Addr4"
                            vp = vp & ",:ShipAddress_Addr4"
                        End If

                        If p.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr5", p.ShipAddress_Addr5))
                            sp = sp & ",ShipAddress_Addr5"
                            vp = vp & ",:ShipAddress_Addr5"
                        End If

                        If p.ShipAddress_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_City", p.ShipAddress_City))
                            sp = sp & ",ShipAddress_City"
                            vp = vp & ",:ShipAddress_City"
                        End If

                        If p.ShipAddress_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_State", p.ShipAddress_State))
                            sp = sp & ",ShipAddress_State"
                            vp = vp & ",:ShipAddress_State"
                        End If

                        If p.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_PostalCode", p.ShipAddress_PostalCode))
                            sp = sp & ",ShipAddress_PostalCode"
                            vp = vp & ",:ShipAddress_PostalCode"
                        End If


                        If p.ShipAddress_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Country", p.ShipAddress_Country))
                            sp = sp & ",ShipAddress_Country"
                            vp = vp & ",:ShipAddress_Country"
                        End If

                        If p.ShipAddress_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Note", p.ShipAddress_Note))
                            sp = sp & ",ShipAddress_Note"
                            vp = vp & ",:ShipAddress_Note"
                        End If


                        If p.TermsRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TermsRef_ListID", p.TermsRef_ListID))
                            sp = sp & ",TermsRef_ListID"
                            vp = vp & ",:TermsRef_ListID"
                        End If

                        If p.TermsRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TermsRef_FullName", p.TermsRef_FullName))
                            sp = sp & ",TermsRef_FullName"
                            vp = vp & ",:TermsRef_FullName"
                        End If

                        If p.DueDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DueDate", Convert.ToDateTime(p.DueDate)))
                            sp = sp & ",DueDate"
                            vp = vp & ",:DueDate"
                        End If

                        If p.ExpectedDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExpectedDate", Convert.ToDateTime(p.ExpectedDate)))
                            sp = sp & ",ExpectedDate"
                            vp = vp & ",:ExpectedDate"
                        End If


                        If p.ShipMethodRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipMethodRef_ListID", p.ShipMethodRef_ListID))
                            sp = sp & ",ShipMethodRef_ListID"
                            vp = vp & ",:ShipMethodRef_ListID"
                        End If

                        If p.ShipMethodRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipMethodRef_FullName", p.ShipMethodRef_FullName))
                            sp = sp & ",ShipMethodRef_FullName"
                            vp = vp & ",:ShipMethodRef_FullName"
                        End If


                        If p.FOB <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FOB", p.FOB))
                            sp = sp & ",FOB"
                            vp = vp & ",:FOB"
                        End If


                        If p.TotalAmount <> "" Then
                            ' Amounts convert with the invariant culture; text that does not parse
                            ' means this order is not inserted at all.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(p.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                            sp = sp & ",TotalAmount"
                            vp = vp & ",:TotalAmount"
                        End If

                        If p.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", p.CurrencyRef_ListID))
                            sp = sp & ",CurrencyRef_ListID"
                            vp = vp & ",:CurrencyRef_ListID"
                        End If

                        If p.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", p.CurrencyRef_FullName))
                            sp = sp & ",CurrencyRef_FullName"
                            vp = vp & ",:CurrencyRef_FullName"
                        End If

                        ' Under NumberStyles.Number, which Convert.ToDecimal uses for strings,
                        ' "1.25" becomes 1.25. A value written with an exponent, such as "1E2", is
                        ' not accepted; it throws, and the order is not inserted.
                        If p.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(p.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            sp = sp & ",ExchangeRate"
                            vp = vp & ",:ExchangeRate"
                        End If

                        If p.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(p.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            sp = sp & ",TotalAmountInHomeCurrency"
                            vp = vp & ",:TotalAmountInHomeCurrency"
                        End If

                        If p.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", p.Memo))
                            sp = sp & ",Memo"
                            vp = vp & ",:Memo"
                        End If

                        If p.VendorMsg <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorMsg", p.VendorMsg))
                            sp = sp & ",VendorMsg"
                            vp = vp & ",:VendorMsg"
                        End If

                        If p.IsToBePrinted <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBePrinted", p.IsToBePrinted))
                            sp = sp & ",IsToBePrinted"
                            vp = vp & ",:IsToBePrinted"
                        End If

                        If p.IsToBeEmailed <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBeEmailed", p.IsToBeEmailed))
                            sp = sp & ",IsToBeEmailed"
                            vp = vp & ",:IsToBeEmailed"
                        End If

                        If p.IsTaxIncluded <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxIncluded", p.IsTaxIncluded))
                            sp = sp & ",IsTaxIncluded"
                            vp = vp & ",:IsTaxIncluded"
                        End If

                        If p.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", p.SalesTaxCodeRef_ListID))
                            sp = sp & ",SalesTaxCodeRef_ListID"
                            vp = vp & ",:SalesTaxCodeRef_ListID"
                        End If

                        If p.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", p.SalesTaxCodeRef_FullName))
                            sp = sp & ",SalesTaxCodeRef_FullName"
                            vp = vp & ",:SalesTaxCodeRef_FullName"
                        End If

                        If p.Other1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other1", p.Other1))
                            sp = sp & ",Other1"
                            vp = vp & ",:Other1"
                        End If

                        If p.Other2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other2", p.Other2))
                            sp = sp & ",Other2"
                            vp = vp & ",:Other2"
                        End If

                        If p.IsManuallyClosed <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsManuallyClosed", p.IsManuallyClosed))
                            sp = sp & ",IsManuallyClosed"
                            vp = vp & ",:IsManuallyClosed"
                        End If

                        If p.IsFullyReceived <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsFullyReceived", p.IsFullyReceived))
                            sp = sp & ",IsFullyReceived"
                            vp = vp & ",:IsFullyReceived"
                        End If

                        If p.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", p.ExternalGUID))
                            sp = sp & ",ExternalGUID"
                            vp = vp & ",:ExternalGUID"
                        End If

                        ' The custom fields are positional like every other column. A new custom
                        ' field needs one If block here and one in the update branch. In each
                        ' block, the Add must sit in the same position relative to the other
                        ' blocks as its placeholder does in the text.
                        If p.CustomField1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", p.CustomField1))
                            sp = sp & ",CustomField1"
                            vp = vp & ",:CustomField1"
                        End If

                        If p.CustomField2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", p.CustomField2))
                            sp = sp & ",CustomField2"
                            vp = vp & ",:CustomField2"
                        End If

                        If p.CustomField3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", p.CustomField3))
                            sp = sp & ",CustomField3"
                            vp = vp & ",:CustomField3"
                        End If

                        If p.CustomField4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", p.CustomField4))
                            sp = sp & ",CustomField4"
                            vp = vp & ",:CustomField4"
                        End If

                        If p.CustomField5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", p.CustomField5))
                            sp = sp & ",CustomField5"
                            vp = vp & ",:CustomField5"
                        End If

                        If p.CustomField6 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", p.CustomField6))
                            sp = sp & ",CustomField6"
                            vp = vp & ",:CustomField6"
                        End If

                        If p.CustomField7 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", p.CustomField7))
                            sp = sp & ",CustomField7"
                            vp = vp & ",:CustomField7"
                        End If


                        If p.CustomField8 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", p.CustomField8))
                            sp = sp & ",CustomField8"
                            vp = vp & ",:CustomField8"
                        End If

                        If p.CustomField9 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", p.CustomField9))
                            sp = sp & ",CustomField9"
                            vp = vp & ",:CustomField9"
                        End If

                        If p.CustomField10 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", p.CustomField10))
                            sp = sp & ",CustomField10"
                            vp = vp & ",:CustomField10"
                        End If

                        If p.CustomField11 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", p.CustomField11))
                            sp = sp & ",CustomField11"
                            vp = vp & ",:CustomField11"
                        End If

                        If p.CustomField12 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", p.CustomField12))
                            sp = sp & ",CustomField12"
                            vp = vp & ",:CustomField12"
                        End If

                        If p.CustomField13 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", p.CustomField13))
                            sp = sp & ",CustomField13"
                            vp = vp & ",:CustomField13"
                        End If

                        If p.CustomField14 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", p.CustomField14))
                            sp = sp & ",CustomField14"
                            vp = vp & ",:CustomField14"
                        End If

                        If p.CustomField15 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", p.CustomField15))
                            sp = sp & ",CustomField15"
                            vp = vp & ",:CustomField15"
                        End If

                        ' UserData is the last column of the insert. LSData is absent, unlike the
                        ' update branch.
                        If p.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", p.UserData))
                            sp = sp & ",UserData"
                            vp = vp & ",:UserData"
                        End If

                        ' The parameter collection, sp and vp must hold the same number of entries
                        ' in the same order for the statement to bind.
                        sSQL = sSQL & sp.TrimStart(","c) & " ) VALUES ( " & vp.TrimStart(","c) & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQL
                    End With
                    ' The number of rows the insert affected is not read. gRowsAdded rises once
                    ' per insert that runs without an exception.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' gRowsAdded counts only inserts that ran without an exception.
                    gRowsAdded = gRowsAdded + 1
                End If


            Catch ex As Exception
                ' commandOracle is shared by every statement in this method, so here it holds
                ' whichever command was made last. That is the count command, this order's write
                ' command, or, if the failure came before either was created, the previous order's
                ' command, which was already disposed.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' The log entry carries TxnID and the SQL text with placeholders only. Parameter
                ' values are not logged, so the failing value must be found from the source order.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & p.TxnID & ". " & sSQL & " " & ex.Message, gMyName)
                ' The failure is also recorded through NewError under TableNameQB. The loop then
                ' carries on with the next order, so one bad order never stops the run.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next


        ' Child rows are written only after every header has been processed, in three separate
        ' passes over the same list: all linked transactions first, then all line items, then all
        ' line groups. An order whose header failed still has its child rows attempted.
        If gSupportSubTablesPopulate Then


            ' The child passes reuse p, sp, vp and sSQL from the header loop but never read iv.
            ' Child rows are always deleted and re-inserted and have no update path. This happens
            ' whether the order's header was updated, inserted or failed.
            For Each p In _purchaseOrderList
                ' An order with no linked transactions only has the rows stored for it by an
                ' earlier run deleted, in the Else branch below.
                If p.linkedTxnList.Count > 0 Then
                    ' One Try covers the cancel check, the delete and every item of this order.
                    ' Any exception among them is caught once for the whole order, and the next
                    ' order starts cleanly.
                    Try
                        ' In these passes cancellation is checked once per order, not per item.
                        ' Once an order's delete has run, all of its items are attempted before
                        ' the next check.
                        If gCancel Then RaiseEvent CancelEvent() : Exit Sub
                        ' The order's stored rows in linkedtxnret are cleared first so the inserts
                        ' that follow replace them rather than add to them. This runs once per
                        ' order, before any of its items are written.
                        DeleteChildRecordFromDB("linkedtxnret", p.TxnID)
                        ' The status text is raised once for each order that has linked
                        ' transactions. With three such orders, the handler sees it three times
                        ' during this pass.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' lCount and lCountTotal restart for each order, so RecordEvent here
                        ' reports progress within one order's items, not across the run.
                        Dim lCount As Long = 0
                        ' lCountTotal is read before the loop. For an order with four linked
                        ' transactions, RecordEvent reports 1 of 4 up to 4 of 4. The next order
                        ' then starts again at 1 of its own count.
                        Dim lCountTotal As Long = p.linkedTxnList.Count
                        ' A failing insert leaves this For Each through the Catch. Items inserted
                        ' before it stay, the rest of this order's items are not written, and the
                        ' outer loop moves on to the next order.
                        For Each litem In p.linkedTxnList
                            lCount += 1
                            ' As in the header loop, progress is raised before the item is
                            ' written, so the count includes the item in progress.
                            RaiseEvent RecordEvent(lCount, lCountTotal)

                            ' sp, vp and sSQL are shared with the header loop and reset for each
                            ' item so no columns carry over.
                            sp = ""
                            vp = ""
                            ' Each linked transaction gets its own statement and its own command.
                            ' An order with four of them therefore makes one delete and then four
                            ' separate inserts.
                            sSQL = "INSERT INTO linkedtxnret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                ' TxnID here comes from the linked item litem, not from the order
                                ' p. The delete above uses p.TxnID.
                                If litem.TxnID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", litem.TxnID))
                                    sp = sp & "TxnID"
                                    vp = vp & ":TxnID"
                                End If

                                ' TxnType and LinkType are bound as text. They are not checked
                                ' against any list of allowed values here.
                                If litem.TxnType <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnType", litem.TxnType))
                                    sp = sp & ",TxnType"
                                    vp = vp & ",:TxnType"
                                End If

                                If litem.TxnDate <> "" Then
                                    ' A date that does not parse ends this order's
                                    ' linked-transaction loop; earlier items of the order remain
                                    ' inserted.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(litem.TxnDate)))
                                    sp = sp & ",TxnDate"
                                    vp = vp & ",:TxnDate"
                                End If

                                If litem.RefNumber <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", litem.RefNumber))
                                    sp = sp & ",RefNumber"
                                    vp = vp & ",:RefNumber"
                                End If

                                If litem.LinkType <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LinkType", litem.LinkType))
                                    sp = sp & ",LinkType"
                                    vp = vp & ",:LinkType"
                                End If


                                If litem.Amount <> "" Then
                                    ' Amount converts with the invariant culture, so "-50.00" is
                                    ' stored as -50.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(litem.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    sp = sp & ",Amount"
                                    vp = vp & ",:Amount"
                                End If

                                If litem.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is taken from the item as received. It is left
                                    ' out when empty, like any other field.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", litem.PARENT_IDKEY))
                                    sp = sp & ",PARENT_IDKEY"
                                    vp = vp & ",:PARENT_IDKEY"
                                End If

                                ' -1 marks an unset SeqNum and leaves the column out; any other
                                ' value, including 0, is written. The number is bound as its
                                ' string form, so 3 is sent as "3".
                                If litem.SeqNum <> -1 Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", litem.SeqNum.ToString))
                                    sp = sp & ",SeqNum"
                                    vp = vp & ",:SeqNum"
                                End If

                                ' Every child statement uses the same comma rule as the header
                                ' insert, so the first field of the item must be non-empty.
                                sSQL = sSQL & sp.TrimStart(","c) & " ) VALUES ( " & vp.TrimStart(","c) & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQL
                            End With
                            ' Nothing in this method begins, commits or rolls back a transaction.
                            ' When a later item of the same order fails, the items already
                            ' inserted stay as they were run, and the delete that preceded them is
                            ' not undone.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next

                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' In the child passes sSQL holds the last statement built. For a failure
                        ' in the delete, that is text from an earlier item.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & p.TxnID & ". " & sSQL & " " & ex.Message, gMyName)
                        ' NewError receives only the message, not the TxnID. Matching an error
                        ' record to its order therefore relies on the log entry written just
                        ' above.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                Else
                    ' This delete sits outside the Try, so an exception that escapes
                    ' DeleteChildRecordFromDB here is not caught by this method. It also runs with
                    ' no gCancel check, so an order without linked transactions has its stored
                    ' rows cleared even after a cancel has been requested.
                    DeleteChildRecordFromDB("linkedtxnret", p.TxnID)
                End If
            Next

            ' The line item pass starts only after every order's linked transactions have been
            ' handled. A cancel during the linked-transaction pass therefore leaves no order's
            ' line items rewritten.
            For Each p In _purchaseOrderList
                ' As with linked transactions, an order with no line items only has the line
                ' rows stored for it earlier deleted.
                If p.purchaseOrderLineRetList.Count > 0 Then
                    Try
                        ' Checked once per order. Cancelling here leaves earlier orders' lines
                        ' written and skips the line group pass.
                        If gCancel Then RaiseEvent CancelEvent() : Exit Sub
                        ' The order's stored rows in purchaseorderlineret are cleared before its
                        ' lines are inserted, so the inserts replace them.
                        DeleteChildRecordFromDB("purchaseorderlineret", p.TxnID)
                        RaiseEvent StatusEvent("Sending to database: PurchaseOrderLineRet")
                        ' Progress restarts at 1 for each order's lines.
                        Dim lCount As Long = 0
                        Dim lCountTotal As Long = p.purchaseOrderLineRetList.Count
                        ' A failing line stops this order's remaining lines. Lines inserted before
                        ' it stay, and the next order is tried.
                        For Each pitem As PurchaseOrderLineRet In p.purchaseOrderLineRetList
                            lCount += 1
                            RaiseEvent RecordEvent(lCount, lCountTotal)

                            ' Reset per line because these variables are shared with the other
                            ' passes.
                            sp = ""
                            vp = ""
                            ' Every line gets a new command with its own parameter collection.
                            ' Names such as Amount or CustomField1 recur on every line without
                            ' clashing.
                            sSQL = "INSERT INTO purchaseorderlineret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                ' TxnLineID opens both lists without a comma, so each line needs a
                                ' TxnLineID for the statement to be valid.
                                If pitem.TxnLineID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", pitem.TxnLineID))
                                    sp = sp & "TxnLineID"
                                    vp = vp & ":TxnLineID"
                                End If

                                ' An empty TxnLineID does not break the statement. sp then begins
                                ' ",ItemRef_ListID", and the TrimStart at the end removes the
                                ' comma. The row is inserted with no TxnLineID.
                                If pitem.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_ListID", pitem.ItemRef_ListID))
                                    sp = sp & ",ItemRef_ListID"
                                    vp = vp & ",:ItemRef_ListID"
                                End If

                                If pitem.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_FullName", pitem.ItemRef_FullName))
                                    sp = sp & ",ItemRef_FullName"
                                    vp = vp & ",:ItemRef_FullName"
                                End If

                                If pitem.ManufacturerPartNumber <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ManufacturerPartNumber", pitem.ManufacturerPartNumber))
                                    sp = sp & ",ManufacturerPartNumber"
                                    vp = vp & ",:ManufacturerPartNumber"
                                End If

                                ' The property is Desc, but the column and parameter are named
                                ' Description. DESC is a reserved word in Oracle SQL, so it cannot
                                ' stand as a plain column name.
                                If pitem.Desc <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", pitem.Desc))
                                    sp = sp & ",Description"
                                    vp = vp & ",:Description"
                                End If

                                If pitem.Quantity <> "" Then
                                    ' Quantity, Rate, Amount, ReceivedQuantity and
                                    ' UnbilledQuantity each convert separately. A line with
                                    ' Quantity "2" and Rate "12.50" carries its Amount, such as
                                    ' 25.00, as received; nothing here recomputes it.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Convert.ToDecimal(pitem.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                    sp = sp & ",Quantity"
                                    vp = vp & ",:Quantity"
                                End If

                                ' UnitOfMeasure and the override unit set reference are stored as
                                ' text. They do not affect how Quantity is converted, so the
                                ' quantity is stored in whatever unit the source used.
                                If pitem.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnitOfMeasure", pitem.UnitOfMeasure))
                                    sp = sp & ",UnitOfMeasure"
                                    vp = vp & ",:UnitOfMeasure"
                                End If

                                If pitem.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_ListID", pitem.OverrideUOMSetRef_ListID))
                                    sp = sp & ",OverrideUOMSetRef_ListID"
                                    vp = vp & ",:OverrideUOMSetRef_ListID"
                                End If

                                If pitem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_FullName", pitem.OverrideUOMSetRef_FullName))
                                    sp = sp & ",OverrideUOMSetRef_FullName"
                                    vp = vp & ",:OverrideUOMSetRef_FullName"
                                End If

                                ' Rate uses the invariant culture like Quantity, so "12.50" is
                                ' stored as 12.5. A rate carrying a currency symbol, such as
                                ' "$12.50", is not accepted under NumberStyles.Number. It throws
                                ' and stops this order's remaining lines.
                                If pitem.Rate <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Rate", Convert.ToDecimal(pitem.Rate, Globalization.CultureInfo.InvariantCulture)))
                                    sp = sp & ",Rate"
                                    vp = vp & ",:Rate"
                                End If

                                If pitem.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", pitem.ClassRef_ListID))
                                    sp = sp & ",ClassRef_ListID"
                                    vp = vp & ",:ClassRef_ListID"
                                End If

                                If pitem.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", pitem.ClassRef_FullName))
                                    sp = sp & ",ClassRef_FullName"
                                    vp = vp & ",:ClassRef_FullName"
                                End If

                                ' Amount may be negative, since a leading minus sign is accepted;
                                ' "-25.00" is stored as -25.
                                If pitem.Amount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(pitem.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    sp = sp & ",Amount"
                                    vp = vp & ",:Amount"
                                End If

                                If pitem.CustomerRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", pitem.CustomerRef_ListID))
                                    sp = sp & ",CustomerRef_ListID"
                                    vp = vp & ",:CustomerRef_ListID"
                                End If

                                If pitem.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", pitem.CustomerRef_FullName))
                                    sp = sp & ",CustomerRef_FullName"
                                    vp = vp & ",:CustomerRef_FullName"
                                End If

                                If pitem.ServiceDate <> "" Then
                                    ' ServiceDate is parsed only when present; a value that does
                                    ' not parse stops this order's remaining lines.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ServiceDate", Convert.ToDateTime(pitem.ServiceDate)))
                                    sp = sp & ",ServiceDate"
                                    vp = vp & ",:ServiceDate"
                                End If

                                If pitem.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", pitem.SalesTaxCodeRef_ListID))
                                    sp = sp & ",SalesTaxCodeRef_ListID"
                                    vp = vp & ",:SalesTaxCodeRef_ListID"
                                End If

                                If pitem.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", pitem.SalesTaxCodeRef_FullName))
                                    sp = sp & ",SalesTaxCodeRef_FullName"
                                    vp = vp & ",:SalesTaxCodeRef_FullName"
                                End If

                                ' ReceivedQuantity and UnbilledQuantity are stored independently
                                ' of Quantity. A line with Quantity 10 and ReceivedQuantity 4
                                ' keeps both values as sent. No remainder is derived here, and no
                                ' check ties the three together.
                                If pitem.ReceivedQuantity <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ReceivedQuantity", Convert.ToDecimal(pitem.ReceivedQuantity, Globalization.CultureInfo.InvariantCulture)))
                                    sp = sp & ",ReceivedQuantity"
                                    vp = vp & ",:ReceivedQuantity"
                                End If

                                If pitem.IsBilled <> "" Then
                                    ' IsBilled and IsManuallyClosed are bound as received text,
                                    ' unconverted.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsBilled", pitem.IsBilled))
                                    sp = sp & ",IsBilled"
                                    vp = vp & ",:IsBilled"
                                End If

                                If pitem.Other1 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other1", pitem.Other1))
                                    sp = sp & ",Other1"
                                    vp = vp & ",:Other1"
                                End If

                                If pitem.Other2 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other2", pitem.Other2))
                                    sp = sp & ",Other2"
                                    vp = vp & ",:Other2"
                                End If

                                If pitem.IsManuallyClosed <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsManuallyClosed", pitem.IsManuallyClosed))
                                    sp = sp & ",IsManuallyClosed"
                                    vp = vp & ",:IsManuallyClosed"
                                End If

                                If pitem.UnbilledQuantity <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnbilledQuantity", Convert.ToDecimal(pitem.UnbilledQuantity, Globalization.CultureInfo.InvariantCulture)))
                                    sp = sp & ",UnbilledQuantity"
                                    vp = vp & ",:UnbilledQuantity"
                                End If

                                If pitem.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID", pitem.InvSiteLocRef_ListID))
                                    sp = sp & ",InvSiteLocRef_ListID"
                                    vp = vp & ",:InvSiteLocRef_ListID"
                                End If

                                If pitem.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName", pitem.InvSiteLocRef_FullName))
                                    sp = sp & ",InvSiteLocRef_FullName"
                                    vp = vp & ",:InvSiteLocRef_FullName"
                                End If

                                If pitem.CustomField1 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", pitem.CustomField1))
                                    sp = sp & ",CustomField1"
                                    vp = vp & ",:CustomField1"
                                End If

                                If pitem.CustomField2 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", pitem.CustomField2))
                                    sp = sp & ",CustomField2"
                                    vp = vp & ",:CustomField2"
                                End If

                                If pitem.CustomField3 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", pitem.CustomField3))
                                    sp = sp & ",CustomField3"
                                    vp = vp & ",:CustomField3"
                                End If

                                If pitem.CustomField4 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", pitem.CustomField4))
                                    sp = sp & ",CustomField4"
                                    vp = vp & ",:CustomField4"
                                End If

                                If pitem.CustomField5 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", pitem.CustomField5))
                                    sp = sp & ",CustomField5"
                                    vp = vp & ",:CustomField5"
                                End If

                                If pitem.CustomField6 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", pitem.CustomField6))
                                    sp = sp & ",CustomField6"
                                    vp = vp & ",:CustomField6"
                                End If

                                If pitem.CustomField7 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", pitem.CustomField7))
                                    sp = sp & ",CustomField7"
                                    vp = vp & ",:CustomField7"
                                End If

                                If pitem.CustomField8 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", pitem.CustomField8))
                                    sp = sp & ",CustomField8"
                                    vp = vp & ",:CustomField8"
                                End If

                                If pitem.CustomField9 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", pitem.CustomField9))
                                    sp = sp & ",CustomField9"
                                    vp = vp & ",:CustomField9"
                                End If

                                If pitem.CustomField10 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", pitem.CustomField10))
                                    sp = sp & ",CustomField10"
                                    vp = vp & ",:CustomField10"
                                End If

                                If pitem.CustomField11 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", pitem.CustomField11))
                                    sp = sp & ",CustomField11"
                                    vp = vp & ",:CustomField11"
                                End If

                                If pitem.CustomField12 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", pitem.CustomField12))
                                    sp = sp & ",CustomField12"
                                    vp = vp & ",:CustomField12"
                                End If

                                If pitem.CustomField13 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", pitem.CustomField13))
                                    sp = sp & ",CustomField13"
                                    vp = vp & ",:CustomField13"
                                End If

                                If pitem.CustomField14 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", pitem.CustomField14))
                                    sp = sp & ",CustomField14"
                                    vp = vp & ",:CustomField14"
                                End If

                                If pitem.CustomField15 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", pitem.CustomField15))
                                    sp = sp & ",CustomField15"
                                    vp = vp & ",:CustomField15"
                                End If

                                ' PARENT_IDKEY and GroupPARENT_IDKEY come from the line item
                                ' itself. This method does not fill them from p or from any group,
                                ' so a line's links to its order or group are only what the source
                                ' set.
                                If pitem.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", pitem.PARENT_IDKEY))
                                    sp = sp & ",PARENT_IDKEY"
                                    vp = vp & ",:PARENT_IDKEY"
                                End If

                                If pitem.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY is written only when non-empty, like every
                                    ' other field of the line.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("GroupPARENT_IDKEY", pitem.GroupPARENT_IDKEY))
                                    sp = sp & ",GroupPARENT_IDKEY"
                                    vp = vp & ",:GroupPARENT_IDKEY"
                                End If

                                ' -1 leaves SeqNum out; other values, including 0, are bound as
                                ' their string form.
                                If pitem.SeqNum <> -1 Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", pitem.SeqNum.ToString))
                                    sp = sp & ",SeqNum"
                                    vp = vp & ",:SeqNum"
                                End If

                                ' The parameter count here equals the number of names left in sp
                                ' after trimming. That is one per non-empty field, plus SeqNum
                                ' when it is not -1.
                                sSQL = sSQL & sp.TrimStart(","c) & " ) VALUES ( " & vp.TrimStart(","c) & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQL
                            End With
                            ' Each line runs its own statement. An order with 20 lines executes
                            ' one delete followed by 20 separate inserts.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next

                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The log carries the order's TxnID and the last SQL text built. The
                        ' failing line's own TxnLineID appears only in that text's bound values,
                        ' which are not logged.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & p.TxnID & ". " & sSQL & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                Else
                    ' As in the linked-transaction pass, this delete is outside the Try and runs
                    ' without a gCancel check. An order without line items has its stored line
                    ' rows cleared in every run.
                    DeleteChildRecordFromDB("purchaseorderlineret", p.TxnID)
                End If
            Next

            ' The group pass runs last and writes to its own table. Nothing here ties a group row
            ' to the line rows written earlier beyond the parent keys each item already carries.
            For Each p In _purchaseOrderList
                ' An order with no line groups only has the group rows stored by an earlier run
                ' deleted.
                If p.purchaseOrderLineGroupRetList.Count > 0 Then
                    Try
                        ' Checked once per order, before its group rows are cleared.
                        If gCancel Then RaiseEvent CancelEvent() : Exit Sub
                        ' The order's stored rows in purchaseorderlinegroupret are cleared first
                        ' so the inserts below replace them.
                        DeleteChildRecordFromDB("purchaseorderlinegroupret", p.TxnID)
                        RaiseEvent StatusEvent("Sending to database: PurchaseOrderLineGroupRet")
                        ' Progress counts restart for each order's groups.
                        Dim lCount As Long = 0
                        ' For an order with two groups, RecordEvent reports 1 of 2 and then 2 of 2
                        ' before the next order restarts the count.
                        Dim lCountTotal As Long = p.purchaseOrderLineGroupRetList.Count
                        ' A failing group insert stops this order's remaining groups. Earlier ones
                        ' stay inserted, and the next order is tried.
                        For Each pitem As PurchaseOrderLineGroupRet In p.purchaseOrderLineGroupRetList
                            lCount += 1
                            RaiseEvent RecordEvent(lCount, lCountTotal)

                            ' Reset per group, since these variables are shared with the other
                            ' passes.
                            sp = ""
                            vp = ""
                            sSQL = "INSERT INTO purchaseorderlinegroupret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                ' TxnLineID opens both lists with no comma and must be present for
                                ' the statement to be valid.
                                If pitem.TxnLineID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", pitem.TxnLineID))
                                    sp = sp & "TxnLineID"
                                    vp = vp & ":TxnLineID"
                                End If

                                ' This pass writes only the group row. pitem is not read for any
                                ' line data, and the lines that belong to the group are written
                                ' only by the line item pass.
                                If pitem.ItemGroupRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemGroupRef_ListID", pitem.ItemGroupRef_ListID))
                                    sp = sp & ",ItemGroupRef_ListID"
                                    vp = vp & ",:ItemGroupRef_ListID"
                                End If

                                If pitem.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemGroupRef_FullName", pitem.ItemGroupRef_FullName))
                                    sp = sp & ",ItemGroupRef_FullName"
                                    vp = vp & ",:ItemGroupRef_FullName"
                                End If

                                ' The property is Desc, but the column is Description, for the
                                ' same reserved-word reason as in line items.
                                If pitem.Desc <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", pitem.Desc))
                                    sp = sp & ",Description"
                                    vp = vp & ",:Description"
                                End If

                                If pitem.Quantity <> "" Then
                                    ' Converted with the invariant culture; text that does not parse
                                    ' stops this order's remaining groups.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Convert.ToDecimal(pitem.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                    sp = sp & ",Quantity"
                                    vp = vp & ",:Quantity"
                                End If

                                If pitem.IsPrintItemsInGroup <> "" Then
                                    ' CBool reads the text as a Boolean, and Convert.ToDecimal
                                    ' then maps True to 1 and False to 0. "true" is stored as 1,
                                    ' "false" as 0, and a numeric text such as "0" converts
                                    ' through CBool to False and then to 0. Text that CBool cannot
                                    ' read throws InvalidCastException and stops this order's
                                    ' remaining groups.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsPrintItemsInGroup", Convert.ToDecimal(CBool(pitem.IsPrintItemsInGroup))))
                                    sp = sp & ",IsPrintItemsInGroup"
                                    vp = vp & ",:IsPrintItemsInGroup"
                                End If


                                If pitem.TotalAmount <> "" Then
                                    ' TotalAmount is stored as received, not summed from the
                                    ' group's lines.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(pitem.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                                    sp = sp & ",TotalAmount"
                                    vp = vp & ",:TotalAmount"
                                End If

                                If pitem.ServiceDate <> "" Then
                                    ' ServiceDate is parsed only when present.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ServiceDate", Convert.ToDateTime(pitem.ServiceDate)))
                                    sp = sp & ",ServiceDate"
                                    vp = vp & ",:ServiceDate"
                                End If

                                If pitem.CustomField1 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", pitem.CustomField1))
                                    sp = sp & ",CustomField1"
                                    vp = vp & ",:CustomField1"
                                End If

                                If pitem.CustomField2 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", pitem.CustomField2))
                                    sp = sp & ",CustomField2"
                                    vp = vp & ",:CustomField2"
                                End If

                                If pitem.CustomField3 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", pitem.CustomField3))
                                    sp = sp & ",CustomField3"
                                    vp = vp & ",:CustomField3"
                                End If

                                If pitem.CustomField4 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", pitem.CustomField4))
                                    sp = sp & ",CustomField4"
                                    vp = vp & ",:CustomField4"
                                End If

                                If pitem.CustomField5 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", pitem.CustomField5))
                                    sp = sp & ",CustomField5"
                                    vp = vp & ",:CustomField5"
                                End If

                                If pitem.CustomField6 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", pitem.CustomField6))
                                    sp = sp & ",CustomField6"
                                    vp = vp & ",:CustomField6"
                                End If

                                If pitem.CustomField7 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", pitem.CustomField7))
                                    sp = sp & ",CustomField7"
                                    vp = vp & ",:CustomField7"
                                End If

                                If pitem.CustomField8 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", pitem.CustomField8))
                                    sp = sp & ",CustomField8"
                                    vp = vp & ",:CustomField8"
                                End If

                                If pitem.CustomField9 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", pitem.CustomField9))
                                    sp = sp & ",CustomField9"
                                    vp = vp & ",:CustomField9"
                                End If

                                If pitem.CustomField10 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", pitem.CustomField10))
                                    sp = sp & ",CustomField10"
                                    vp = vp & ",:CustomField10"
                                End If

                                If pitem.CustomField11 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", pitem.CustomField11))
                                    sp = sp & ",CustomField11"
                                    vp = vp & ",:CustomField11"
                                End If

                                If pitem.CustomField12 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", pitem.CustomField12))
                                    sp = sp & ",CustomField12"
                                    vp = vp & ",:CustomField12"
                                End If

                                If pitem.CustomField13 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", pitem.CustomField13))
                                    sp = sp & ",CustomField13"
                                    vp = vp & ",:CustomField13"
                                End If

                                If pitem.CustomField14 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", pitem.CustomField14))
                                    sp = sp & ",CustomField14"
                                    vp = vp & ",:CustomField14"
                                End If

                                If pitem.CustomField15 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", pitem.CustomField15))
                                    sp = sp & ",CustomField15"
                                    vp = vp & ",:CustomField15"
                                End If

                                If pitem.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", pitem.PARENT_IDKEY))
                                    sp = sp & ",PARENT_IDKEY"
                                    vp = vp & ",:PARENT_IDKEY"
                                End If

                                If pitem.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("GroupPARENT_IDKEY", pitem.GroupPARENT_IDKEY))
                                    sp = sp & ",GroupPARENT_IDKEY"
                                    vp = vp & ",:GroupPARENT_IDKEY"
                                End If

                                ' -1 leaves SeqNum out; other values are sent as text, so 0 is
                                ' sent as "0".
                                If pitem.SeqNum <> -1 Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", pitem.SeqNum.ToString))
                                    sp = sp & ",SeqNum"
                                    vp = vp & ",:SeqNum"
                                End If

                                ' The group insert uses the same TrimStart step as the other
                                ' inserts, so a group with an empty TxnLineID still yields a valid
                                ' column list.
                                sSQL = sSQL & sp.TrimStart(","c) & " ) VALUES ( " & vp.TrimStart(","c) & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQL
                            End With
                            ' As with lines, each group runs as its own statement with no
                            ' enclosing transaction in this method. Groups inserted before a
                            ' failure stay in the table.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next

                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' Logged and recorded like the other passes; the loop then moves to the
                        ' next order.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & p.TxnID & ". " & sSQL & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                Else
                    ' This delete is outside the Try and runs with no gCancel check, like the
                    ' other child passes. An order without line groups has its stored group rows
                    ' cleared even after a cancel has been requested.
                    DeleteChildRecordFromDB("purchaseorderlinegroupret", p.TxnID)
                End If
            Next

        End If
    End Sub
End Class
