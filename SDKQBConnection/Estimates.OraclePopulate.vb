Imports System.Data.SqlClient

Partial Public Class Estimates
    ''' <summary>
    ''' Writes each Estimate in the list to the Oracle estimate table, choosing per record between
    ''' an UPDATE of the existing row and an INSERT of a new one. Then, when
    ''' gSupportSubTablesPopulate is set, it rebuilds the linkedtxnret, estimatelineret and
    ''' estimatelinegroupret rows of every estimate by deleting them by TxnID and inserting the
    ''' current children. Every statement is built only from fields that hold text, each with a
    ''' named placeholder and a matching parameter. A failure is logged for that estimate and the
    ''' loop goes on; a set gCancel ends the whole method at once.
    ''' </summary>
    Private Sub OraclePopulate(_estimateList As List(Of Estimate))
        ' strOraSQL holds the statement being built. It is declared outside all the loops so each
        ' Catch block can log whatever SQL text had been assembled when the error was raised. It
        ' is reset to an empty string at the start of every estimate, so a failure during the
        ' existence check logs an empty statement rather than the SQL left over from the previous
        ' estimate.
        Dim strOraSQL As String = ""
        ' strOraSQLType and strOraSQLID are the two halves of every INSERT: the column list and
        ' the placeholder list. They always grow together, one entry per non-empty field, so the
        ' n-th column name lines up with the n-th placeholder and with the n-th parameter added to
        ' the command. They are reset before each INSERT because the same variables serve every
        ' estimate and every child row.
        Dim strOraSQLType As String = ""
        ' strOraSQLTest holds only the existence query. It is kept apart from strOraSQL, so the
        ' text logged on failure is the write statement (or an empty string), never the count
        ' query.
        Dim strOraSQLTest As String = ""
        Dim strOraSQLID As String = ""
        ' lcount receives the COUNT(*) result from ExecuteScalar as an untyped Object, and the
        ' later "lcount > 0" test is resolved by late binding at run time. It starts at 0, so when
        ' no count query has yet run the INSERT branch is chosen.
        Dim lcount As Object = 0

        'Oracle
        For Each pEstimateRet As Estimate In _estimateList

            ' This Try covers the whole write of one estimate: the cancel check, the existence
            ' query, every string-to-date and string-to-decimal conversion, and the UPDATE or
            ' INSERT. Any exception, for example a date or amount string that will not parse,
            ' lands in the Catch below. The Catch logs the failure and the For Each moves on, so
            ' one bad estimate does not stop the rest of the list from being written.
            Try
                ' Cancellation is polled once per estimate, before any database work for it.
                ' Returning here also skips the whole sub-table section further down. So after a
                ' cancel, estimates whose header rows were already written in this call still have
                ' their old child rows, because the child passes only run after every header has
                ' been handled.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' gRecordSent counts attempts, not successes. It is raised before the write, so an
                ' estimate that fails and is logged still advances the progress counter.
                ' Successful writes are counted separately, in gRowsUpdated for updates and
                ' gRowsAdded for inserts, each raised only after its statement has run without
                ' throwing.
                gRecordSent += 1
                strOraSQL = ""
                RaiseEvent StatusEvent("Sending to database: " + "Estimate")
                ' Progress is reported as the running attempt count against gtotalRecord. For
                ' example, the third estimate of a batch where gtotalRecord is 40 raises
                ' RecordEvent(3, 40). gtotalRecord is read here, not set, so it must already hold
                ' the total when this method starts.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence query runs only when user data fields are supported, when
                ' gAppendData is empty, or when mRefreshing is set. When none of the three holds,
                ' no count query runs for this estimate, and the choice between UPDATE and INSERT
                ' below is made from lcount as it already stands.
                If (gSupportUserDataField = True) Or (gAppendData = "") Or mRefreshing Then
                    ' The TxnID is bound as the :TxnID parameter rather than pasted into the SQL
                    ' text. The query returns 0 when no estimate row carries this TxnID and a
                    ' positive count when one or more do. The existing row is found by TxnID
                    ' alone.
                    strOraSQLTest = "SELECT COUNT(*) FROM estimate WHERE TxnID = :TxnID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(strOraSQLTest, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", pEstimateRet.TxnID))
                    ' ExecuteScalar returns the first column of the first row, which here is the
                    ' count. The command is disposed straight after, because the write below
                    ' always builds a fresh OracleCommand and does not reuse this one.
                    lcount = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If


                ' Any positive count means a row with this TxnID already exists, so its columns
                ' are updated in place. A count of 0 falls through to the INSERT branch. For
                ' example, a TxnID stored once gives lcount 1 and takes the UPDATE path, while a
                ' TxnID that has never been stored gives 0 and is inserted.
                If lcount > 0 Then

                    ' The SET list is built one field at a time. Every field after TimeCreated
                    ' appends its assignment with a leading comma. So when TimeCreated is empty,
                    ' the text begins "UPDATE estimate Set ," with a stray comma, which the
                    ' Replace after the LSData assignment removes.
                    strOraSQL = "UPDATE estimate Set "
                    ' An ODP.NET OracleCommand binds parameters by position unless BindByName is
                    ' turned on, and this command keeps the default. So parameters must be added
                    ' in exactly the order their placeholders appear in the text. That is why each
                    ' Add sits right beside its text append, followed by LSData, then UserData,
                    ' then TxnID for the WHERE clause. Moving one Add away from its append shifts
                    ' every later value into the wrong column.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        ' The command has just been created, so Clear finds nothing to remove. It
                        ' only ensures the parameter list starts empty before the field-by-field
                        ' adds that must match the placeholder order.
                        .Parameters.Clear()

                        ' A field with no text is left out of the SET list, so an update never
                        ' blanks a stored column; the old value stays. In Visual Basic, comparing
                        ' a Nothing string with "" yields True, so a property left as Nothing is
                        ' skipped in exactly the same way as an empty one.
                        If pEstimateRet.TimeCreated <> "" Then
                            ' Date fields go through Convert.ToDateTime, which parses using the
                            ' current thread culture. A string that cannot be parsed throws here,
                            ' before the statement runs, and sends the whole estimate to the
                            ' Catch, so nothing at all is written for it.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(pEstimateRet.TimeCreated)))
                            strOraSQL += "TimeCreated=:TimeCreated"
                        End If

                        ' Each remaining block follows the same pattern: test the field for text,
                        ' add a parameter whose name matches the placeholder, and append
                        ' ",Column=:Column". A new column has to be added as one complete block of
                        ' this kind, with its Add kept in step with its text, so the positional
                        ' binding stays aligned.
                        If pEstimateRet.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(pEstimateRet.TimeModified)))
                            strOraSQL += ",TimeModified=:TimeModified"
                        End If

                        ' EditSequence and TxnNumber are passed through as the strings received,
                        ' with no conversion. In this statement only the date fields and the
                        ' amount and rate fields are converted before binding.
                        If pEstimateRet.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", pEstimateRet.EditSequence))
                            strOraSQL += ",EditSequence=:EditSequence"
                        End If

                        If pEstimateRet.TxnNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", pEstimateRet.TxnNumber))
                            strOraSQL += ",TxnNumber=:TxnNumber"
                        End If

                        ' A reference is stored as two separate columns, the ListID and the
                        ' FullName. Each is written only when it has text, so an update can change
                        ' one and leave the other as already stored.
                        If pEstimateRet.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", pEstimateRet.CustomerRef_ListID))
                            strOraSQL += ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If

                        If pEstimateRet.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", pEstimateRet.CustomerRef_FullName))
                            strOraSQL += ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If

                        If pEstimateRet.ClassRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", pEstimateRet.ClassRef_ListID))
                            strOraSQL += ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        If pEstimateRet.ClassRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", pEstimateRet.ClassRef_FullName))
                            strOraSQL += ",ClassRef_FullName=:ClassRef_FullName"
                        End If

                        If pEstimateRet.TemplateRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateRef_ListID", pEstimateRet.TemplateRef_ListID))
                            strOraSQL += ",TemplateRef_ListID=:TemplateRef_ListID"
                        End If

                        If pEstimateRet.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateRef_FullName", pEstimateRet.TemplateRef_FullName))
                            strOraSQL += ",TemplateRef_FullName=:TemplateRef_FullName"
                        End If

                        ' TxnDate is converted the same way as TimeCreated, through
                        ' Convert.ToDateTime with the current culture, so the same date-format
                        ' rule applies to it.
                        If pEstimateRet.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(pEstimateRet.TxnDate)))
                            strOraSQL += ",TxnDate=:TxnDate"
                        End If

                        ' RefNumber is written as text, so any leading zeros or letters in it are
                        ' kept exactly as received.
                        If pEstimateRet.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", pEstimateRet.RefNumber))
                            strOraSQL += ",RefNumber=:RefNumber"
                        End If

                        ' The bill address is spread over one column per part: five lines, then
                        ' city, state, postal code, country and note. Each part is skipped when
                        ' empty rather than cleared. So an address line that is now empty keeps
                        ' whatever value the row already held for it.
                        If pEstimateRet.BillAddress_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter(",BillAddress_Addr1", pEstimateRet.BillAddress_Addr1))
                            strOraSQL += ",BillAddress_Addr1=:BillAddress_Addr1"
                        End If

                        If pEstimateRet.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr2", pEstimateRet.BillAddress_Addr2))
                            strOraSQL += ",BillAddress_Addr2=:BillAddress_Addr2"
                        End If

                        If pEstimateRet.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr3", pEstimateRet.BillAddress_Addr3))
                            strOraSQL += ",BillAddress_Addr3=:BillAddress_Addr3"
                        End If

                        If pEstimateRet.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr4", pEstimateRet.BillAddress_Addr4))
                            strOraSQL += ",BillAddress_Addr4=:BillAddress_Addr4"
                        End If

                        If pEstimateRet.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr5", pEstimateRet.BillAddress_Addr5))
                            strOraSQL += ",BillAddress_Addr5=:BillAddress_Addr5"
                        End If

                        If pEstimateRet.BillAddress_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_City", pEstimateRet.BillAddress_City))
                            strOraSQL += ",BillAddress_City=:BillAddress_City"
                        End If

                        If pEstimateRet.BillAddress_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_State", pEstimateRet.BillAddress_State))
                            strOraSQL += ",BillAddress_State=:BillAddress_State"
                        End If

                        If pEstimateRet.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_PostalCode", pEstimateRet.BillAddress_PostalCode))
                            strOraSQL += ",BillAddress_PostalCode=:BillAddress_PostalCode"
                        End If

                        If pEstimateRet.BillAddress_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Country", pEstimateRet.BillAddress_Country))
                            strOraSQL += ",BillAddress_Country=:BillAddress_Country"
                        End If

                        If pEstimateRet.BillAddress_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Note", pEstimateRet.BillAddress_Note))
                            strOraSQL += ",BillAddress_Note=:BillAddress_Note"
                        End If

                        ' The ship address uses the same one-column-per-part layout as the bill
                        ' address, and the same rule: an empty part is left out of the SET list,
                        ' so its stored value is kept.
                        If pEstimateRet.ShipAddress_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr1", pEstimateRet.ShipAddress_Addr1))
                            strOraSQL += ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        End If

                        If pEstimateRet.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr2", pEstimateRet.ShipAddress_Addr2))
                            strOraSQL += ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        End If

                        If pEstimateRet.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr3", pEstimateRet.ShipAddress_Addr3))
                            strOraSQL += ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        End If

                        If pEstimateRet.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr4", pEstimateRet.ShipAddress_Addr4))
                            strOraSQL += ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        End If

                        If pEstimateRet.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr5", pEstimateRet.ShipAddress_Addr5))
                            strOraSQL += ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        End If

                        If pEstimateRet.ShipAddress_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_City", pEstimateRet.ShipAddress_City))
                            strOraSQL += ",ShipAddress_City=:ShipAddress_City"
                        End If

                        If pEstimateRet.ShipAddress_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_State", pEstimateRet.ShipAddress_State))
                            strOraSQL += ",ShipAddress_State=:ShipAddress_State"
                        End If

                        If pEstimateRet.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_PostalCode", pEstimateRet.ShipAddress_PostalCode))
                            strOraSQL += ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        End If

                        If pEstimateRet.ShipAddress_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Country", pEstimateRet.ShipAddress_Country))
                            strOraSQL += ",ShipAddress_Country=:ShipAddress_Country"
                        End If

                        If pEstimateRet.ShipAddress_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Note", pEstimateRet.ShipAddress_Note))
                            strOraSQL += ",ShipAddress_Note=:ShipAddress_Note"
                        End If

                        ' IsActive is bound as the raw string, with no conversion to a number or a
                        ' Boolean. The column receives the text exactly as it arrived, and
                        ' IsToBeEmailed and IsTaxIncluded below are handled the same way.
                        If pEstimateRet.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", pEstimateRet.IsActive))
                            strOraSQL += ",IsActive=:IsActive"
                        End If

                        If pEstimateRet.PONumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PONumber", pEstimateRet.PONumber))
                            strOraSQL += ",PONumber=:PONumber"
                        End If

                        ' Terms, sales rep, item sales tax, currency, customer message and
                        ' customer sales tax code references all follow the same ListID/FullName
                        ' pattern as the customer and class references.
                        If pEstimateRet.TermsRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TermsRef_ListID", pEstimateRet.TermsRef_ListID))
                            strOraSQL += ",TermsRef_ListID=:TermsRef_ListID"
                        End If

                        If pEstimateRet.TermsRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TermsRef_FullName", pEstimateRet.TermsRef_FullName))
                            strOraSQL += ",TermsRef_FullName=:TermsRef_FullName"
                        End If

                        ' DueDate is the last date field in the header. Like TimeCreated,
                        ' TimeModified and TxnDate, it is parsed with the current culture before
                        ' binding.
                        If pEstimateRet.DueDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DueDate", Convert.ToDateTime(pEstimateRet.DueDate)))
                            strOraSQL += ",DueDate=:DueDate"
                        End If

                        If pEstimateRet.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_ListID", pEstimateRet.SalesRepRef_ListID))
                            strOraSQL += ",SalesRepRef_ListID=:SalesRepRef_ListID"
                        End If

                        If pEstimateRet.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_FullName", pEstimateRet.SalesRepRef_FullName))
                            strOraSQL += ",SalesRepRef_FullName=:SalesRepRef_FullName"
                        End If

                        If pEstimateRet.FOB <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FOB", pEstimateRet.FOB))
                            strOraSQL += ",FOB=:FOB"
                        End If

                        ' Amounts are parsed with Convert.ToDecimal using InvariantCulture, so "."
                        ' is always the decimal point whatever the machine's regional settings.
                        ' For example, "1234.50" becomes 1234.50, while "1234,50" becomes 123450,
                        ' because the comma is taken as a group separator.
                        If pEstimateRet.Subtotal <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Subtotal", Convert.ToDecimal(pEstimateRet.Subtotal, Globalization.CultureInfo.InvariantCulture)))
                            strOraSQL += ",Subtotal=:Subtotal"
                        End If

                        If pEstimateRet.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_ListID", pEstimateRet.ItemSalesTaxRef_ListID))
                            strOraSQL += ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                        End If

                        If pEstimateRet.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_FullName", pEstimateRet.ItemSalesTaxRef_FullName))
                            strOraSQL += ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                        End If

                        ' SalesTaxPercentage is stored as the parsed number without scaling. So
                        ' "8.25" is written as 8.25, not as 0.0825.
                        If pEstimateRet.SalesTaxPercentage <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxPercentage", Convert.ToDecimal(pEstimateRet.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture)))
                            strOraSQL += ",SalesTaxPercentage=:SalesTaxPercentage"
                        End If

                        If pEstimateRet.SalesTaxTotal <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxTotal", Convert.ToDecimal(pEstimateRet.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture)))
                            strOraSQL += ",SalesTaxTotal=:SalesTaxTotal"
                        End If

                        ' TotalAmount uses the same invariant decimal parse. An empty total is
                        ' skipped and keeps its stored value, like every other field in this
                        ' UPDATE.
                        If pEstimateRet.TotalAmount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(pEstimateRet.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                            strOraSQL += ",TotalAmount=:TotalAmount"
                        End If

                        If pEstimateRet.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", pEstimateRet.CurrencyRef_ListID))
                            strOraSQL += ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If

                        If pEstimateRet.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", pEstimateRet.CurrencyRef_FullName))
                            strOraSQL += ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If

                        ' ExchangeRate and TotalAmountInHomeCurrency are parsed like the other
                        ' amounts. A rate such as "1.0825" keeps all four decimals in the Decimal
                        ' that is bound.
                        If pEstimateRet.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(pEstimateRet.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            strOraSQL += ",ExchangeRate=:ExchangeRate"
                        End If

                        If pEstimateRet.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(pEstimateRet.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            strOraSQL += ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                        End If

                        ' Memo is free text. It is bound as a parameter, so quotes or commas in it
                        ' cannot change the structure of the SQL text.
                        If pEstimateRet.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", pEstimateRet.Memo))
                            strOraSQL += ",Memo=:Memo"
                        End If

                        If pEstimateRet.CustomerMsgRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerMsgRef_ListID", pEstimateRet.CustomerMsgRef_ListID))
                            strOraSQL += ",CustomerMsgRef_ListID=:CustomerMsgRef_ListID"
                        End If

                        If pEstimateRet.CustomerMsgRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerMsgRef_FullName", pEstimateRet.CustomerMsgRef_FullName))
                            strOraSQL += ",CustomerMsgRef_FullName=:CustomerMsgRef_FullName"
                        End If

                        ' IsToBeEmailed and IsTaxIncluded are bound as strings exactly as
                        ' received, like IsActive.
                        If pEstimateRet.IsToBeEmailed <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBeEmailed", pEstimateRet.IsToBeEmailed))
                            strOraSQL += ",IsToBeEmailed=:IsToBeEmailed"
                        End If

                        If pEstimateRet.IsTaxIncluded <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxIncluded", pEstimateRet.IsTaxIncluded))
                            strOraSQL += ",IsTaxIncluded=:IsTaxIncluded"
                        End If

                        ' ExternalGUID is stored as its string form, without being parsed as a
                        ' Guid.
                        If pEstimateRet.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", pEstimateRet.ExternalGUID))
                            strOraSQL += ",ExternalGUID=:ExternalGUID"
                        End If

                        If pEstimateRet.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustSalesTaxCodeRef_ListID", pEstimateRet.CustSalesTaxCodeRef_ListID))
                            strOraSQL += ",CustSalesTaxCodeRef_ListID=:CustSalesTaxCodeRef_ListID"
                        End If

                        If pEstimateRet.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustSalesTaxCodeRef_FullName", pEstimateRet.CustSalesTaxCodeRef_FullName))
                            strOraSQL += ",CustSalesTaxCodeRef_FullName=:CustSalesTaxCodeRef_FullName"
                        End If

                        ' Other and the fifteen CustomField properties map one to one onto columns
                        ' of the same name. Each is written only when it has text.
                        If pEstimateRet.Other <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other", pEstimateRet.Other))
                            strOraSQL += ",Other=:Other"
                        End If

                        ' The custom field blocks differ only in their number. The property, the
                        ' parameter name and the placeholder must all carry the same number for
                        ' the value to reach the right column.
                        If pEstimateRet.CustomField1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", pEstimateRet.CustomField1))
                            strOraSQL += ",CustomField1=:CustomField1"
                        End If

                        If pEstimateRet.CustomField2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", pEstimateRet.CustomField2))
                            strOraSQL += ",CustomField2=:CustomField2"
                        End If

                        If pEstimateRet.CustomField3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", pEstimateRet.CustomField3))
                            strOraSQL += ",CustomField3=:CustomField3"
                        End If

                        If pEstimateRet.CustomField4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", pEstimateRet.CustomField4))
                            strOraSQL += ",CustomField4=:CustomField4"
                        End If

                        If pEstimateRet.CustomField5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", pEstimateRet.CustomField5))
                            strOraSQL += ",CustomField5=:CustomField5"
                        End If

                        If pEstimateRet.CustomField6 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", pEstimateRet.CustomField6))
                            strOraSQL += ",CustomField6=:CustomField6"
                        End If

                        If pEstimateRet.CustomField7 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", pEstimateRet.CustomField7))
                            strOraSQL += ",CustomField7=:CustomField7"
                        End If

                        If pEstimateRet.CustomField8 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", pEstimateRet.CustomField8))
                            strOraSQL += ",CustomField8=:CustomField8"
                        End If

                        If pEstimateRet.CustomField9 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", pEstimateRet.CustomField9))
                            strOraSQL += ",CustomField9=:CustomField9"
                        End If

                        If pEstimateRet.CustomField10 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", pEstimateRet.CustomField10))
                            strOraSQL += ",CustomField10=:CustomField10"
                        End If

                        If pEstimateRet.CustomField11 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", pEstimateRet.CustomField11))
                            strOraSQL += ",CustomField11=:CustomField11"
                        End If

                        If pEstimateRet.CustomField12 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", pEstimateRet.CustomField12))
                            strOraSQL += ",CustomField12=:CustomField12"
                        End If

                        If pEstimateRet.CustomField13 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", pEstimateRet.CustomField13))
                            strOraSQL += ",CustomField13=:CustomField13"
                        End If

                        If pEstimateRet.CustomField14 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", pEstimateRet.CustomField14))
                            strOraSQL += ",CustomField14=:CustomField14"
                        End If

                        If pEstimateRet.CustomField15 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", pEstimateRet.CustomField15))
                            strOraSQL += ",CustomField15=:CustomField15"
                        End If

                        ' LSData is always assigned, with an empty value, on every UPDATE. Because
                        ' it is always present, the SET list is never empty, even when every field
                        ' above is blank. The INSERT branch has no LSData column at all.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        strOraSQL += ",LSData=:LSData"
                        ' Removes the stray comma left when TimeCreated was empty. For example,
                        ' "UPDATE estimate Set ,TimeModified=:TimeModified,LSData=:LSData" becomes
                        ' "UPDATE estimate Set TimeModified=:TimeModified,LSData=:LSData". The
                        ' match is exact, including the case of "Set", so the opening text and
                        ' this search string must change together. When TimeCreated is present,
                        ' nothing matches and the text is unchanged.
                        strOraSQL = strOraSQL.Replace("UPDATE estimate Set ,", "UPDATE estimate Set ")

                        ' UserData is appended after the comma cleanup. Its own leading comma is
                        ' always valid here, because LSData comes before it. Its parameter is
                        ' likewise added after LSData's to keep the positional order.
                        If pEstimateRet.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", pEstimateRet.UserData))
                            strOraSQL += ",UserData=:UserData"
                        End If


                        ' TxnID's parameter is added last because :TxnID is the last placeholder
                        ' in the text, in the WHERE clause. The two-argument If returns an empty
                        ' string when TxnID is Nothing, so a value is always bound.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(pEstimateRet.TxnID, "")))
                        strOraSQL += " WHERE TxnID=:TxnID"
                        ' Connection, command type and text are set only now, because the
                        ' statement text is complete only after the WHERE clause has been
                        ' appended.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strOraSQL
                    End With
                    ' The number of affected rows returned by ExecuteNonQuery is ignored.
                    ' gRowsUpdated counts UPDATE statements that ran without an exception, not
                    ' rows actually changed.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else

                    ' The INSERT branch resets the shared column and placeholder strings, so
                    ' columns gathered for an earlier estimate or child row cannot carry over into
                    ' this statement.
                    strOraSQLType = ""
                    strOraSQLID = ""
                    ' Unlike the UPDATE, the INSERT is assembled from two separate lists that are
                    ' joined at the end. Each block below appends the column name to one list, the
                    ' placeholder to the other, and adds the parameter, all in the same order.
                    strOraSQL = "INSERT INTO estimate ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()

                        ' TxnID is the only field appended without a leading comma. If TxnID is
                        ' empty, the lists start with a comma instead, which the TrimStart calls
                        ' remove when the statement is assembled.
                        If pEstimateRet.TxnID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", pEstimateRet.TxnID))
                            strOraSQLType += "TxnID"
                            strOraSQLID += ":TxnID"
                        End If

                        ' The INSERT covers the same fields and the same conversions as the
                        ' UPDATE. Empty fields are simply left out of both lists, so the statement
                        ' gives those columns no value.
                        If pEstimateRet.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(pEstimateRet.TimeCreated)))
                            strOraSQLType += ",TimeCreated"
                            strOraSQLID += ",:TimeCreated"
                        End If

                        If pEstimateRet.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(pEstimateRet.TimeModified)))
                            strOraSQLType += ",TimeModified"
                            strOraSQLID += ",:TimeModified"
                        End If

                        If pEstimateRet.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", pEstimateRet.EditSequence))
                            strOraSQLType += ",EditSequence"
                            strOraSQLID += ",:EditSequence"
                        End If

                        If pEstimateRet.TxnNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", pEstimateRet.TxnNumber))
                            strOraSQLType += ",TxnNumber"
                            strOraSQLID += ",:TxnNumber"
                        End If

                        If pEstimateRet.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", pEstimateRet.CustomerRef_ListID))
                            strOraSQLType += ",CustomerRef_ListID"
                            strOraSQLID += ",:CustomerRef_ListID"
                        End If

                        If pEstimateRet.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", pEstimateRet.CustomerRef_FullName))
                            strOraSQLType += ",CustomerRef_FullName"
                            strOraSQLID += ",:CustomerRef_FullName"
                        End If

                        If pEstimateRet.ClassRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", pEstimateRet.ClassRef_ListID))
                            strOraSQLType += ",ClassRef_ListID"
                            strOraSQLID += ",:ClassRef_ListID"
                        End If

                        If pEstimateRet.ClassRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", pEstimateRet.ClassRef_FullName))
                            strOraSQLType += ",ClassRef_FullName"
                            strOraSQLID += ",:ClassRef_FullName"
                        End If

                        If pEstimateRet.TemplateRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateRef_ListID", pEstimateRet.TemplateRef_ListID))
                            strOraSQLType += ",TemplateRef_ListID"
                            strOraSQLID += ",:TemplateRef_ListID"
                        End If

                        If pEstimateRet.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateRef_FullName", pEstimateRet.TemplateRef_FullName))
                            strOraSQLType += ",TemplateRef_FullName"
                            strOraSQLID += ",:TemplateRef_FullName"
                        End If

                        ' Example: an estimate with only TxnID, TxnDate and TotalAmount filled
                        ' produces "INSERT INTO estimate ( TxnID,TxnDate,TotalAmount ) VALUES (
                        ' :TxnID,:TxnDate,:TotalAmount )" with three parameters, bound in that
                        ' order.
                        If pEstimateRet.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(pEstimateRet.TxnDate)))
                            strOraSQLType += ",TxnDate"
                            strOraSQLID += ",:TxnDate"
                        End If

                        If pEstimateRet.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", pEstimateRet.RefNumber))
                            strOraSQLType += ",RefNumber"
                            strOraSQLID += ",:RefNumber"
                        End If

                        ' The bill address parts follow one another in the column list. An empty
                        ' part leaves no gap, because its column name, placeholder and parameter
                        ' are all skipped together.
                        If pEstimateRet.BillAddress_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter(",BillAddress_Addr1", pEstimateRet.BillAddress_Addr1))
                            strOraSQLType += ",BillAddress_Addr1"
                            strOraSQLID += ",:BillAddress_Addr1"
                        End If

                        If pEstimateRet.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr2", pEstimateRet.BillAddress_Addr2))
                            strOraSQLType += ",BillAddress_Addr2"
                            strOraSQLID += ",:BillAddress_Addr2"
                        End If

                        If pEstimateRet.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr3", pEstimateRet.BillAddress_Addr3))
                            strOraSQLType += ",BillAddress_Addr3"
                            strOraSQLID += ",:BillAddress_Addr3"
                        End If

                        If pEstimateRet.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr4", pEstimateRet.BillAddress_Addr4))
                            strOraSQLType += ",BillAddress_Addr4"
                            strOraSQLID += ",:BillAddress_Addr4"
                        End If

                        If pEstimateRet.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr5", pEstimateRet.BillAddress_Addr5))
                            strOraSQLType += ",BillAddress_Addr5"
                            strOraSQLID += ",:BillAddress_Addr5"
                        End If

                        If pEstimateRet.BillAddress_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_City", pEstimateRet.BillAddress_City))
                            strOraSQLType += ",BillAddress_City"
                            strOraSQLID += ",:BillAddress_City"
                        End If

                        If pEstimateRet.BillAddress_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_State", pEstimateRet.BillAddress_State))
                            strOraSQLType += ",BillAddress_State"
                            strOraSQLID += ",:BillAddress_State"
                        End If

                        If pEstimateRet.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_PostalCode", pEstimateRet.BillAddress_PostalCode))
                            strOraSQLType += ",BillAddress_PostalCode"
                            strOraSQLID += ",:BillAddress_PostalCode"
                        End If

                        If pEstimateRet.BillAddress_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Country", pEstimateRet.BillAddress_Country))
                            strOraSQLType += ",BillAddress_Country"
                            strOraSQLID += ",:BillAddress_Country"
                        End If

                        If pEstimateRet.BillAddress_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Note", pEstimateRet.BillAddress_Note))
                            strOraSQLType += ",BillAddress_Note"
                            strOraSQLID += ",:BillAddress_Note"
                        End If

                        If pEstimateRet.ShipAddress_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr1", pEstimateRet.ShipAddress_Addr1))
                            strOraSQLType += ",ShipAddress_Addr1"
                            strOraSQLID += ",:ShipAddress_Addr1"
                        End If

                        If pEstimateRet.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr2", pEstimateRet.ShipAddress_Addr2))
                            strOraSQLType += ",ShipAddress_Addr2"
                            strOraSQLID += ",:ShipAddress_Addr2"
                        End If

                        If pEstimateRet.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr3", pEstimateRet.ShipAddress_Addr3))
                            strOraSQLType += ",ShipAddress_Addr3"
                            strOraSQLID += ",:ShipAddress_Addr3"
                        End If

                        If pEstimateRet.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr4", pEstimateRet.ShipAddress_Addr4))
                            strOraSQLType += ",ShipAddress_Addr4"
                            strOraSQLID += ",:ShipAddress_Addr4"
                        End If

                        If pEstimateRet.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr5", pEstimateRet.ShipAddress_Addr5))
                            strOraSQLType += ",ShipAddress_Addr5"
                            strOraSQLID += ",:ShipAddress_Addr5"
                        End If

                        If pEstimateRet.ShipAddress_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_City", pEstimateRet.ShipAddress_City))
                            strOraSQLType += ",ShipAddress_City"
                            strOraSQLID += ",:ShipAddress_City"
                        End If

                        If pEstimateRet.ShipAddress_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_State", pEstimateRet.ShipAddress_State))
                            strOraSQLType += ",ShipAddress_State"
                            strOraSQLID += ",:ShipAddress_State"
                        End If

                        If pEstimateRet.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_PostalCode", pEstimateRet.ShipAddress_PostalCode))
                            strOraSQLType += ",ShipAddress_PostalCode"
                            strOraSQLID += ",:ShipAddress_PostalCode"
                        End If

                        If pEstimateRet.ShipAddress_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Country", pEstimateRet.ShipAddress_Country))
                            strOraSQLType += ",ShipAddress_Country"
                            strOraSQLID += ",:ShipAddress_Country"
                        End If

                        If pEstimateRet.ShipAddress_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Note", pEstimateRet.ShipAddress_Note))
                            strOraSQLType += ",ShipAddress_Note"
                            strOraSQLID += ",:ShipAddress_Note"
                        End If

                        ' IsActive and the other flag fields are inserted as the raw text
                        ' received, exactly as in the UPDATE.
                        If pEstimateRet.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", pEstimateRet.IsActive))
                            strOraSQLType += ",IsActive"
                            strOraSQLID += ",:IsActive"
                        End If

                        If pEstimateRet.PONumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PONumber", pEstimateRet.PONumber))
                            strOraSQLType += ",PONumber"
                            strOraSQLID += ",:PONumber"
                        End If

                        If pEstimateRet.TermsRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TermsRef_ListID", pEstimateRet.TermsRef_ListID))
                            strOraSQLType += ",TermsRef_ListID"
                            strOraSQLID += ",:TermsRef_ListID"
                        End If

                        If pEstimateRet.TermsRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TermsRef_FullName", pEstimateRet.TermsRef_FullName))
                            strOraSQLType += ",TermsRef_FullName"
                            strOraSQLID += ",:TermsRef_FullName"
                        End If

                        If pEstimateRet.DueDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DueDate", Convert.ToDateTime(pEstimateRet.DueDate)))
                            strOraSQLType += ",DueDate"
                            strOraSQLID += ",:DueDate"
                        End If

                        If pEstimateRet.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_ListID", pEstimateRet.SalesRepRef_ListID))
                            strOraSQLType += ",SalesRepRef_ListID"
                            strOraSQLID += ",:SalesRepRef_ListID"
                        End If

                        If pEstimateRet.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_FullName", pEstimateRet.SalesRepRef_FullName))
                            strOraSQLType += ",SalesRepRef_FullName"
                            strOraSQLID += ",:SalesRepRef_FullName"
                        End If

                        If pEstimateRet.FOB <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FOB", pEstimateRet.FOB))
                            strOraSQLType += ",FOB"
                            strOraSQLID += ",:FOB"
                        End If

                        ' Amounts are parsed with InvariantCulture here too, so the INSERT and the
                        ' UPDATE store the same number for the same input string.
                        If pEstimateRet.Subtotal <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Subtotal", Convert.ToDecimal(pEstimateRet.Subtotal, Globalization.CultureInfo.InvariantCulture)))
                            strOraSQLType += ",Subtotal"
                            strOraSQLID += ",:Subtotal"
                        End If

                        If pEstimateRet.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_ListID", pEstimateRet.ItemSalesTaxRef_ListID))
                            strOraSQLType += ",ItemSalesTaxRef_ListID"
                            strOraSQLID += ",:ItemSalesTaxRef_ListID"
                        End If

                        If pEstimateRet.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_FullName", pEstimateRet.ItemSalesTaxRef_FullName))
                            strOraSQLType += ",ItemSalesTaxRef_FullName"
                            strOraSQLID += ",:ItemSalesTaxRef_FullName"
                        End If

                        If pEstimateRet.SalesTaxPercentage <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxPercentage", Convert.ToDecimal(pEstimateRet.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture)))
                            strOraSQLType += ",SalesTaxPercentage"
                            strOraSQLID += ",:SalesTaxPercentage"
                        End If

                        If pEstimateRet.SalesTaxTotal <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxTotal", Convert.ToDecimal(pEstimateRet.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture)))
                            strOraSQLType += ",SalesTaxTotal"
                            strOraSQLID += ",:SalesTaxTotal"
                        End If

                        If pEstimateRet.TotalAmount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(pEstimateRet.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                            strOraSQLType += ",TotalAmount"
                            strOraSQLID += ",:TotalAmount"
                        End If

                        If pEstimateRet.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", pEstimateRet.CurrencyRef_ListID))
                            strOraSQLType += ",CurrencyRef_ListID"
                            strOraSQLID += ",:CurrencyRef_ListID"
                        End If

                        If pEstimateRet.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", pEstimateRet.CurrencyRef_FullName))
                            strOraSQLType += ",CurrencyRef_FullName"
                            strOraSQLID += ",:CurrencyRef_FullName"
                        End If

                        If pEstimateRet.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(pEstimateRet.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            strOraSQLType += ",ExchangeRate"
                            strOraSQLID += ",:ExchangeRate"
                        End If

                        If pEstimateRet.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(pEstimateRet.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            strOraSQLType += ",TotalAmountInHomeCurrency"
                            strOraSQLID += ",:TotalAmountInHomeCurrency"
                        End If

                        ' Memo and the free-text fields after it are bound unchanged.
                        If pEstimateRet.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", pEstimateRet.Memo))
                            strOraSQLType += ",Memo"
                            strOraSQLID += ",:Memo"
                        End If

                        If pEstimateRet.CustomerMsgRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerMsgRef_ListID", pEstimateRet.CustomerMsgRef_ListID))
                            strOraSQLType += ",CustomerMsgRef_ListID"
                            strOraSQLID += ",:CustomerMsgRef_ListID"
                        End If

                        If pEstimateRet.CustomerMsgRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerMsgRef_FullName", pEstimateRet.CustomerMsgRef_FullName))
                            strOraSQLType += ",CustomerMsgRef_FullName"
                            strOraSQLID += ",:CustomerMsgRef_FullName"
                        End If

                        If pEstimateRet.IsToBeEmailed <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBeEmailed", pEstimateRet.IsToBeEmailed))
                            strOraSQLType += ",IsToBeEmailed"
                            strOraSQLID += ",:IsToBeEmailed"
                        End If

                        If pEstimateRet.IsTaxIncluded <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxIncluded", pEstimateRet.IsTaxIncluded))
                            strOraSQLType += ",IsTaxIncluded"
                            strOraSQLID += ",:IsTaxIncluded"
                        End If

                        If pEstimateRet.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", pEstimateRet.ExternalGUID))
                            strOraSQLType += ",ExternalGUID"
                            strOraSQLID += ",:ExternalGUID"
                        End If

                        If pEstimateRet.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustSalesTaxCodeRef_ListID", pEstimateRet.CustSalesTaxCodeRef_ListID))
                            strOraSQLType += ",CustSalesTaxCodeRef_ListID"
                            strOraSQLID += ",:CustSalesTaxCodeRef_ListID"
                        End If

                        If pEstimateRet.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustSalesTaxCodeRef_FullName", pEstimateRet.CustSalesTaxCodeRef_FullName))
                            strOraSQLType += ",CustSalesTaxCodeRef_FullName"
                            strOraSQLID += ",:CustSalesTaxCodeRef_FullName"
                        End If

                        If pEstimateRet.Other <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other", pEstimateRet.Other))
                            strOraSQLType += ",Other"
                            strOraSQLID += ",:Other"
                        End If

                        ' The custom fields go into the column list in numeric order. Only those
                        ' with text appear, so one estimate might list CustomField2 and
                        ' CustomField9 and nothing in between.
                        If pEstimateRet.CustomField1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", pEstimateRet.CustomField1))
                            strOraSQLType += ",CustomField1"
                            strOraSQLID += ",:CustomField1"
                        End If

                        If pEstimateRet.CustomField2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", pEstimateRet.CustomField2))
                            strOraSQLType += ",CustomField2"
                            strOraSQLID += ",:CustomField2"
                        End If

                        If pEstimateRet.CustomField3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", pEstimateRet.CustomField3))
                            strOraSQLType += ",CustomField3"
                            strOraSQLID += ",:CustomField3"
                        End If

                        If pEstimateRet.CustomField4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", pEstimateRet.CustomField4))
                            strOraSQLType += ",CustomField4"
                            strOraSQLID += ",:CustomField4"
                        End If

                        If pEstimateRet.CustomField5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", pEstimateRet.CustomField5))
                            strOraSQLType += ",CustomField5"
                            strOraSQLID += ",:CustomField5"
                        End If

                        If pEstimateRet.CustomField6 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", pEstimateRet.CustomField6))
                            strOraSQLType += ",CustomField6"
                            strOraSQLID += ",:CustomField6"
                        End If

                        If pEstimateRet.CustomField7 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", pEstimateRet.CustomField7))
                            strOraSQLType += ",CustomField7"
                            strOraSQLID += ",:CustomField7"
                        End If

                        If pEstimateRet.CustomField8 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", pEstimateRet.CustomField8))
                            strOraSQLType += ",CustomField8"
                            strOraSQLID += ",:CustomField8"
                        End If

                        If pEstimateRet.CustomField9 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", pEstimateRet.CustomField9))
                            strOraSQLType += ",CustomField9"
                            strOraSQLID += ",:CustomField9"
                        End If

                        If pEstimateRet.CustomField10 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", pEstimateRet.CustomField10))
                            strOraSQLType += ",CustomField10"
                            strOraSQLID += ",:CustomField10"
                        End If

                        If pEstimateRet.CustomField11 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", pEstimateRet.CustomField11))
                            strOraSQLType += ",CustomField11"
                            strOraSQLID += ",:CustomField11"
                        End If

                        If pEstimateRet.CustomField12 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", pEstimateRet.CustomField12))
                            strOraSQLType += ",CustomField12"
                            strOraSQLID += ",:CustomField12"
                        End If

                        If pEstimateRet.CustomField13 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", pEstimateRet.CustomField13))
                            strOraSQLType += ",CustomField13"
                            strOraSQLID += ",:CustomField13"
                        End If

                        If pEstimateRet.CustomField14 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", pEstimateRet.CustomField14))
                            strOraSQLType += ",CustomField14"
                            strOraSQLID += ",:CustomField14"
                        End If

                        If pEstimateRet.CustomField15 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", pEstimateRet.CustomField15))
                            strOraSQLType += ",CustomField15"
                            strOraSQLID += ",:CustomField15"
                        End If

                        ' UserData is the last optional column of the INSERT. There is no LSData
                        ' in this branch, so a new row gets no LSData value from this statement.
                        If pEstimateRet.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", pEstimateRet.UserData))
                            strOraSQLType += ",UserData"
                            strOraSQLID += ",:UserData"
                        End If
                        ' TrimStart removes the leading comma(s) from both lists, which appear
                        ' whenever TxnID was empty. For example, ",TimeCreated,TxnDate" and
                        ' ",:TimeCreated,:TxnDate" become "TimeCreated,TxnDate" and
                        ' ":TimeCreated,:TxnDate". The two lists are trimmed alike, so they keep
                        ' the same length.
                        strOraSQL += strOraSQLType.TrimStart(","c) + " ) VALUES ( " + strOraSQLID.TrimStart(","c) + " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strOraSQL
                    End With
                    ' The Finally disposes the command even when the INSERT throws. The exception
                    ' still travels on to the outer Catch, which logs it, so gRowsAdded is not
                    ' raised for a failed insert.
                    Try
                        commandOracle.ExecuteNonQuery()
                    Finally
                        commandOracle.Dispose()
                    End Try
                    ' gRowsAdded counts INSERT statements that ran without an exception, one per
                    ' new estimate.
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The log entry carries the TxnID, the SQL text and the exception message. Values
                ' are bound as parameters, so the logged SQL shows placeholders such as :TxnDate
                ' rather than the values that failed.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" + pEstimateRet.TxnID + ". " + strOraSQL + " " + ex.Message, gMyName, False)
                ' After the failure is recorded against TableNameQB, the loop continues with the
                ' next estimate. The failed estimate's child rows are still handled by the
                ' sub-table passes below.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
            End Try
        Next

        'SubTables

        If gSupportSubTablesPopulate Then

            'linkedtxnret
            For Each pEstimateRet As Estimate In _estimateList

                ' The linked transaction pass replaces each estimate's linkedtxnret rows
                ' wholesale: delete, then insert the current list. When the list is empty, the
                ' Else branch still deletes, so a transaction that has lost all its links ends
                ' with none stored. This pass and the two after it run only when
                ' gSupportSubTablesPopulate is set, and only after every header row has been
                ' handled.
                If pEstimateRet.linkedTxnList.Count > 0 Then
                    Try
                        ' Cancellation is checked only for estimates that have links. An estimate
                        ' with an empty list goes straight to the delete in the Else branch
                        ' without polling gCancel.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' The delete comes before the inserts, so rerunning the same estimate
                        ' replaces its links rather than duplicating them. For example, three
                        ' stored links and two current ones leave exactly two rows after this
                        ' pass.
                        DeleteChildRecordFromDB("linkedtxnret", pEstimateRet.TxnID)

                        RaiseEvent StatusEvent("Sending to database: " + "LinkedTxn")
                        ' i1 and j1 are per-estimate progress counters. For three links,
                        ' RecordEvent is raised as (1, 3), (2, 3) and (3, 3), so during sub-table
                        ' work the progress reflects one estimate's children rather than the whole
                        ' batch.
                        Dim i1 As Long = 0
                        Dim j1 As Long = pEstimateRet.linkedTxnList.Count
                        For Each cEstimateRet As LinkedTxn In pEstimateRet.linkedTxnList
                            i1 = i1 + 1
                            RaiseEvent RecordEvent(i1, j1)
                            strOraSQLType = ""
                            strOraSQLID = ""
                            ' Each child is written by its own INSERT on a fresh command, using
                            ' the same column list, placeholder list and TrimStart assembly as the
                            ' header INSERT.
                            strOraSQL = "INSERT INTO linkedtxnret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' The child's own TxnID is the transaction it links to, and is the
                                ' only field appended without a leading comma. A blank TxnID is
                                ' cleaned up by the TrimStart.
                                If cEstimateRet.TxnID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", cEstimateRet.TxnID))
                                    strOraSQLType += "TxnID"
                                    strOraSQLID += ":TxnID"
                                End If
                                If cEstimateRet.TxnType <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnType", cEstimateRet.TxnType))
                                    strOraSQLType += ",TxnType"
                                    strOraSQLID += ",:TxnType"
                                End If
                                ' The linked transaction's date is parsed with the current
                                ' culture, and its Amount with InvariantCulture, matching the
                                ' header fields.
                                If cEstimateRet.TxnDate <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(cEstimateRet.TxnDate)))
                                    strOraSQLType += ",TxnDate"
                                    strOraSQLID += ",:TxnDate"
                                End If
                                If cEstimateRet.RefNumber <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", cEstimateRet.RefNumber))
                                    strOraSQLType += ",RefNumber"
                                    strOraSQLID += ",:RefNumber"
                                End If
                                If cEstimateRet.LinkType <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LinkType", cEstimateRet.LinkType))
                                    strOraSQLType += ",LinkType"
                                    strOraSQLID += ",:LinkType"
                                End If
                                If cEstimateRet.Amount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(cEstimateRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    strOraSQLType += ",Amount"
                                    strOraSQLID += ",:Amount"
                                End If
                                ' PARENT_IDKEY is written as the child carries it. This method
                                ' does not copy the estimate's TxnID into it, so the child must
                                ' already hold its parent key for the row to point back to this
                                ' estimate.
                                If cEstimateRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", cEstimateRet.PARENT_IDKEY))
                                    strOraSQLType += ",PARENT_IDKEY"
                                    strOraSQLID += ",:PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence number, and the column is left
                                ' out. Any other value, including 0, is written, bound as its
                                ' string form: SeqNum 0 becomes "0".
                                If cEstimateRet.SeqNum <> -1 Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", cEstimateRet.SeqNum.ToString))
                                    strOraSQLType += ",SeqNum"
                                    strOraSQLID += ",:SeqNum"
                                End If
                                ' The statement is assembled exactly as the header INSERT: trimmed
                                ' column list, then VALUES, then the trimmed placeholder list.
                                strOraSQL += strOraSQLType.TrimStart(","c) + " ) VALUES ( " + strOraSQLID.TrimStart(","c) + " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strOraSQL
                            End With
                            ' A failed child INSERT jumps to the Catch and skips the remaining
                            ' links of this estimate. The earlier delete and any links already
                            ' inserted are not undone by this method.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next
                    Catch ex As Exception
                        ' strOraSQL holds the child statement that failed, so the log shows the
                        ' linkedtxnret INSERT rather than the estimate's header SQL.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" + pEstimateRet.TxnID + ". " + strOraSQL + " " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete sits outside any Try in this method, so an exception from it is
                    ' not caught here and leaves OraclePopulate.
                    DeleteChildRecordFromDB("linkedtxnret", pEstimateRet.TxnID)
                End If
            Next

            'estimatelineret
            For Each pEstimateRet As Estimate In _estimateList

                ' The line item pass follows the same replace-all pattern for estimatelineret:
                ' delete the estimate's rows, then insert every current line, or only delete when
                ' there are no lines.
                If pEstimateRet.estimateLineRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' This delete for the estimate's TxnID runs before the group pass below,
                        ' which later adds more estimatelineret rows for group members. Within one
                        ' call, those member rows therefore come after this delete.
                        DeleteChildRecordFromDB("estimatelineret", pEstimateRet.TxnID)

                        RaiseEvent StatusEvent("Sending to database: " + "EstimateLineRet")
                        Dim i1 As Long = 0
                        ' j1 is the number of direct lines on this estimate. For an estimate with
                        ' five lines, RecordEvent counts 1 to 5 against 5.
                        Dim j1 As Long = pEstimateRet.estimateLineRetList.Count
                        For Each cEstimateRet As EstimateLineRet In pEstimateRet.estimateLineRetList
                            i1 = i1 + 1
                            RaiseEvent RecordEvent(i1, j1)
                            strOraSQLType = ""
                            strOraSQLID = ""
                            strOraSQL = "INSERT INTO estimatelineret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID is the line's own identifier and the only field
                                ' without a leading comma. It is written only when it has text.
                                If cEstimateRet.TxnLineID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", cEstimateRet.TxnLineID))
                                    strOraSQLType += "TxnLineID"
                                    strOraSQLID += ":TxnLineID"
                                End If
                                If cEstimateRet.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_ListID", cEstimateRet.ItemRef_ListID))
                                    strOraSQLType += ",ItemRef_ListID"
                                    strOraSQLID += ",:ItemRef_ListID"
                                End If
                                If cEstimateRet.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_FullName", cEstimateRet.ItemRef_FullName))
                                    strOraSQLType += ",ItemRef_FullName"
                                    strOraSQLID += ",:ItemRef_FullName"
                                End If
                                ' The Desc property goes into a column named Description. This is
                                ' the one field in this block whose column name differs from its
                                ' property name.
                                If cEstimateRet.Desc <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", cEstimateRet.Desc))
                                    strOraSQLType += ",Description"
                                    strOraSQLID += ",:Description"
                                End If
                                ' Quantity is parsed with InvariantCulture, so "2.5" becomes 2.5
                                ' on any machine. A non-numeric quantity throws and ends this
                                ' estimate's line inserts in the Catch.
                                If cEstimateRet.Quantity <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Convert.ToDecimal(cEstimateRet.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                    strOraSQLType += ",Quantity"
                                    strOraSQLID += ",:Quantity"
                                End If
                                ' UnitOfMeasure and the override UOM set reference are stored as
                                ' text, with no unit conversion applied to Quantity.
                                If cEstimateRet.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnitOfMeasure", cEstimateRet.UnitOfMeasure))
                                    strOraSQLType += ",UnitOfMeasure"
                                    strOraSQLID += ",:UnitOfMeasure"
                                End If
                                If cEstimateRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_ListID", cEstimateRet.OverrideUOMSetRef_ListID))
                                    strOraSQLType += ",OverrideUOMSetRef_ListID"
                                    strOraSQLID += ",:OverrideUOMSetRef_ListID"
                                End If
                                If cEstimateRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_FullName", cEstimateRet.OverrideUOMSetRef_FullName))
                                    strOraSQLType += ",OverrideUOMSetRef_FullName"
                                    strOraSQLID += ",:OverrideUOMSetRef_FullName"
                                End If
                                ' Rate and RatePercent are independent: each is written only when
                                ' it has text, so a line may carry either one, both or neither.
                                If cEstimateRet.Rate <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Rate", Convert.ToDecimal(cEstimateRet.Rate, Globalization.CultureInfo.InvariantCulture)))
                                    strOraSQLType += ",Rate"
                                    strOraSQLID += ",:Rate"
                                End If
                                If cEstimateRet.RatePercent <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RatePercent", Convert.ToDecimal(cEstimateRet.RatePercent, Globalization.CultureInfo.InvariantCulture)))
                                    strOraSQLType += ",RatePercent"
                                    strOraSQLID += ",:RatePercent"
                                End If
                                If cEstimateRet.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", cEstimateRet.ClassRef_ListID))
                                    strOraSQLType += ",ClassRef_ListID"
                                    strOraSQLID += ",:ClassRef_ListID"
                                End If
                                If cEstimateRet.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", cEstimateRet.ClassRef_FullName))
                                    strOraSQLType += ",ClassRef_FullName"
                                    strOraSQLID += ",:ClassRef_FullName"
                                End If
                                ' Amount and TaxAmount are stored as the parsed values. Nothing
                                ' here checks them against Quantity times Rate.
                                If cEstimateRet.Amount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(cEstimateRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    strOraSQLType += ",Amount"
                                    strOraSQLID += ",:Amount"
                                End If
                                If cEstimateRet.TaxAmount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxAmount", Convert.ToDecimal(cEstimateRet.TaxAmount, Globalization.CultureInfo.InvariantCulture)))
                                    strOraSQLType += ",TaxAmount"
                                    strOraSQLID += ",:TaxAmount"
                                End If
                                ' The inventory site and site location references follow the same
                                ' ListID/FullName pair pattern as the header references.
                                If cEstimateRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID", cEstimateRet.InvSiteRef_ListID))
                                    strOraSQLType += ",InvSiteRef_ListID"
                                    strOraSQLID += ",:InvSiteRef_ListID"
                                End If
                                If cEstimateRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName", cEstimateRet.InvSiteRef_FullName))
                                    strOraSQLType += ",InvSiteRef_FullName"
                                    strOraSQLID += ",:InvSiteRef_FullName"
                                End If
                                If cEstimateRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID", cEstimateRet.InvSiteLocRef_ListID))
                                    strOraSQLType += ",InvSiteLocRef_ListID"
                                    strOraSQLID += ",:InvSiteLocRef_ListID"
                                End If
                                If cEstimateRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName", cEstimateRet.InvSiteLocRef_FullName))
                                    strOraSQLType += ",InvSiteLocRef_FullName"
                                    strOraSQLID += ",:InvSiteLocRef_FullName"
                                End If
                                If cEstimateRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", cEstimateRet.SalesTaxCodeRef_ListID))
                                    strOraSQLType += ",SalesTaxCodeRef_ListID"
                                    strOraSQLID += ",:SalesTaxCodeRef_ListID"
                                End If
                                If cEstimateRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", cEstimateRet.SalesTaxCodeRef_FullName))
                                    strOraSQLType += ",SalesTaxCodeRef_FullName"
                                    strOraSQLID += ",:SalesTaxCodeRef_FullName"
                                End If
                                ' MarkupRate and MarkupRatePercent are parsed with
                                ' InvariantCulture like the other rates, and are likewise written
                                ' independently of each other.
                                If cEstimateRet.MarkupRate <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("MarkupRate", Convert.ToDecimal(cEstimateRet.MarkupRate, Globalization.CultureInfo.InvariantCulture)))
                                    strOraSQLType += ",MarkupRate"
                                    strOraSQLID += ",:MarkupRate"
                                End If
                                If cEstimateRet.MarkupRatePercent <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("MarkupRatePercent", Convert.ToDecimal(cEstimateRet.MarkupRatePercent, Globalization.CultureInfo.InvariantCulture)))
                                    strOraSQLType += ",MarkupRatePercent"
                                    strOraSQLID += ",:MarkupRatePercent"
                                End If
                                ' Other1 and Other2 are free-text columns, passed through
                                ' unchanged.
                                If cEstimateRet.Other1 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other1", cEstimateRet.Other1))
                                    strOraSQLType += ",Other1"
                                    strOraSQLID += ",:Other1"
                                End If
                                If cEstimateRet.Other2 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other2", cEstimateRet.Other2))
                                    strOraSQLType += ",Other2"
                                    strOraSQLID += ",:Other2"
                                End If
                                ' The line's fifteen custom fields map one to one onto columns of
                                ' the same name, exactly as on the header.
                                If cEstimateRet.CustomField1 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", cEstimateRet.CustomField1))
                                    strOraSQLType += ",CustomField1"
                                    strOraSQLID += ",:CustomField1"
                                End If
                                If cEstimateRet.CustomField2 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", cEstimateRet.CustomField2))
                                    strOraSQLType += ",CustomField2"
                                    strOraSQLID += ",:CustomField2"
                                End If
                                If cEstimateRet.CustomField3 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", cEstimateRet.CustomField3))
                                    strOraSQLType += ",CustomField3"
                                    strOraSQLID += ",:CustomField3"
                                End If
                                If cEstimateRet.CustomField4 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", cEstimateRet.CustomField4))
                                    strOraSQLType += ",CustomField4"
                                    strOraSQLID += ",:CustomField4"
                                End If
                                If cEstimateRet.CustomField5 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", cEstimateRet.CustomField5))
                                    strOraSQLType += ",CustomField5"
                                    strOraSQLID += ",:CustomField5"
                                End If
                                If cEstimateRet.CustomField6 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", cEstimateRet.CustomField6))
                                    strOraSQLType += ",CustomField6"
                                    strOraSQLID += ",:CustomField6"
                                End If
                                If cEstimateRet.CustomField7 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", cEstimateRet.CustomField7))
                                    strOraSQLType += ",CustomField7"
                                    strOraSQLID += ",:CustomField7"
                                End If
                                If cEstimateRet.CustomField8 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", cEstimateRet.CustomField8))
                                    strOraSQLType += ",CustomField8"
                                    strOraSQLID += ",:CustomField8"
                                End If
                                If cEstimateRet.CustomField9 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", cEstimateRet.CustomField9))
                                    strOraSQLType += ",CustomField9"
                                    strOraSQLID += ",:CustomField9"
                                End If
                                If cEstimateRet.CustomField10 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", cEstimateRet.CustomField10))
                                    strOraSQLType += ",CustomField10"
                                    strOraSQLID += ",:CustomField10"
                                End If
                                If cEstimateRet.CustomField11 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", cEstimateRet.CustomField11))
                                    strOraSQLType += ",CustomField11"
                                    strOraSQLID += ",:CustomField11"
                                End If
                                If cEstimateRet.CustomField12 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", cEstimateRet.CustomField12))
                                    strOraSQLType += ",CustomField12"
                                    strOraSQLID += ",:CustomField12"
                                End If
                                If cEstimateRet.CustomField13 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", cEstimateRet.CustomField13))
                                    strOraSQLType += ",CustomField13"
                                    strOraSQLID += ",:CustomField13"
                                End If
                                If cEstimateRet.CustomField14 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", cEstimateRet.CustomField14))
                                    strOraSQLType += ",CustomField14"
                                    strOraSQLID += ",:CustomField14"
                                End If
                                If cEstimateRet.CustomField15 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", cEstimateRet.CustomField15))
                                    strOraSQLType += ",CustomField15"
                                    strOraSQLID += ",:CustomField15"
                                End If
                                ' PARENT_IDKEY and GroupPARENT_IDKEY are written as the line
                                ' carries them, each only when it has text. This method sets
                                ' neither key itself.
                                If cEstimateRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", cEstimateRet.PARENT_IDKEY))
                                    strOraSQLType += ",PARENT_IDKEY"
                                    strOraSQLID += ",:PARENT_IDKEY"
                                End If
                                If cEstimateRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("GroupPARENT_IDKEY", cEstimateRet.GroupPARENT_IDKEY))
                                    strOraSQLType += ",GroupPARENT_IDKEY"
                                    strOraSQLID += ",:GroupPARENT_IDKEY"
                                End If
                                ' The same SeqNum rule as for links: -1 leaves the column out, and
                                ' any other value is bound as a string.
                                If cEstimateRet.SeqNum <> -1 Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", cEstimateRet.SeqNum.ToString))
                                    strOraSQLType += ",SeqNum"
                                    strOraSQLID += ",:SeqNum"
                                End If
                                strOraSQL += strOraSQLType.TrimStart(","c) + " ) VALUES ( " + strOraSQLID.TrimStart(","c) + " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strOraSQL
                            End With
                            ' Each line is written with its own statement, so a failure partway
                            ' leaves the earlier lines of this estimate inserted.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next
                    Catch ex As Exception
                        ' On failure the remaining lines of this estimate are skipped, and the
                        ' loop moves on to the next estimate.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" + pEstimateRet.TxnID + ". " + strOraSQL + " " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As in the other passes, this delete runs outside the Try, so an exception
                    ' from it is not caught in this method.
                    DeleteChildRecordFromDB("estimatelineret", pEstimateRet.TxnID)
                End If
            Next

            'estimatelinegroupret
            For Each pEstimateRet As Estimate In _estimateList

                ' The group pass writes each group row into estimatelinegroupret, followed
                ' immediately by that group's member lines into estimatelineret.
                If pEstimateRet.estimateLineGroupRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' This delete clears only estimatelinegroupret. The member lines inserted
                        ' below go into estimatelineret, which the earlier line item pass has
                        ' already handled for this TxnID.
                        DeleteChildRecordFromDB("estimatelinegroupret", pEstimateRet.TxnID)

                        RaiseEvent StatusEvent("Sending to database: " + "EstimateLineGroupRet")
                        Dim i1 As Long = 0
                        ' j1 starts at the number of groups and then gains every group's member
                        ' line count, because both group rows and member lines advance the
                        ' progress.
                        Dim j1 As Long = pEstimateRet.estimateLineGroupRetList.Count
                        For Each cGroupRet As EstimateLineGroupRet In pEstimateRet.estimateLineGroupRetList
                            ' Example: two groups with three and one member lines give j1 = 2 + 3
                            ' + 1 = 6. i1 rises once per group and once per line, so it ends at
                            ' exactly 6.
                            j1 += cGroupRet.estimateLineRetList.Count
                        Next
                        ' For each group, the group row is inserted first and then its member
                        ' lines, so in the raised progress a group always comes before its own
                        ' lines.
                        For Each cEstimateRet As EstimateLineGroupRet In pEstimateRet.estimateLineGroupRetList
                            i1 = i1 + 1
                            RaiseEvent RecordEvent(i1, j1)
                            strOraSQLType = ""
                            strOraSQLID = ""
                            strOraSQL = "INSERT INTO estimatelinegroupret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' The group row's columns follow the same
                                ' column/placeholder/parameter pattern, with TxnLineID first and
                                ' every later field comma-prefixed.
                                If cEstimateRet.TxnLineID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", cEstimateRet.TxnLineID))
                                    strOraSQLType += "TxnLineID"
                                    strOraSQLID += ":TxnLineID"
                                End If
                                If cEstimateRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemGroupRef_ListID", cEstimateRet.ItemGroupRef_ListID))
                                    strOraSQLType += ",ItemGroupRef_ListID"
                                    strOraSQLID += ",:ItemGroupRef_ListID"
                                End If
                                If cEstimateRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemGroupRef_FullName", cEstimateRet.ItemGroupRef_FullName))
                                    strOraSQLType += ",ItemGroupRef_FullName"
                                    strOraSQLID += ",:ItemGroupRef_FullName"
                                End If
                                ' As for lines, the group's Desc property goes into the
                                ' Description column.
                                If cEstimateRet.Desc <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", cEstimateRet.Desc))
                                    strOraSQLType += ",Description"
                                    strOraSQLID += ",:Description"
                                End If
                                If cEstimateRet.Quantity <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Convert.ToDecimal(cEstimateRet.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                    strOraSQLType += ",Quantity"
                                    strOraSQLID += ",:Quantity"
                                End If
                                If cEstimateRet.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnitOfMeasure", cEstimateRet.UnitOfMeasure))
                                    strOraSQLType += ",UnitOfMeasure"
                                    strOraSQLID += ",:UnitOfMeasure"
                                End If
                                If cEstimateRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_ListID", cEstimateRet.OverrideUOMSetRef_ListID))
                                    strOraSQLType += ",OverrideUOMSetRef_ListID"
                                    strOraSQLID += ",:OverrideUOMSetRef_ListID"
                                End If
                                If cEstimateRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_FullName", cEstimateRet.OverrideUOMSetRef_FullName))
                                    strOraSQLType += ",OverrideUOMSetRef_FullName"
                                    strOraSQLID += ",:OverrideUOMSetRef_FullName"
                                End If
                                ' IsPrintItemsInGroup is stored as the raw text received, like the
                                ' header's flag fields.
                                If cEstimateRet.IsPrintItemsInGroup <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsPrintItemsInGroup", cEstimateRet.IsPrintItemsInGroup))
                                    strOraSQLType += ",IsPrintItemsInGroup"
                                    strOraSQLID += ",:IsPrintItemsInGroup"
                                End If
                                ' The group's TotalAmount is parsed with InvariantCulture. It is
                                ' stored as given, not summed from the member lines.
                                If cEstimateRet.TotalAmount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(cEstimateRet.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                                    strOraSQLType += ",TotalAmount"
                                    strOraSQLID += ",:TotalAmount"
                                End If
                                If cEstimateRet.CustomField1 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", cEstimateRet.CustomField1))
                                    strOraSQLType += ",CustomField1"
                                    strOraSQLID += ",:CustomField1"
                                End If
                                If cEstimateRet.CustomField2 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", cEstimateRet.CustomField2))
                                    strOraSQLType += ",CustomField2"
                                    strOraSQLID += ",:CustomField2"
                                End If
                                If cEstimateRet.CustomField3 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", cEstimateRet.CustomField3))
                                    strOraSQLType += ",CustomField3"
                                    strOraSQLID += ",:CustomField3"
                                End If
                                If cEstimateRet.CustomField4 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", cEstimateRet.CustomField4))
                                    strOraSQLType += ",CustomField4"
                                    strOraSQLID += ",:CustomField4"
                                End If
                                If cEstimateRet.CustomField5 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", cEstimateRet.CustomField5))
                                    strOraSQLType += ",CustomField5"
                                    strOraSQLID += ",:CustomField5"
                                End If
                                If cEstimateRet.CustomField6 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", cEstimateRet.CustomField6))
                                    strOraSQLType += ",CustomField6"
                                    strOraSQLID += ",:CustomField6"
                                End If
                                If cEstimateRet.CustomField7 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", cEstimateRet.CustomField7))
                                    strOraSQLType += ",CustomField7"
                                    strOraSQLID += ",:CustomField7"
                                End If
                                If cEstimateRet.CustomField8 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", cEstimateRet.CustomField8))
                                    strOraSQLType += ",CustomField8"
                                    strOraSQLID += ",:CustomField8"
                                End If
                                If cEstimateRet.CustomField9 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", cEstimateRet.CustomField9))
                                    strOraSQLType += ",CustomField9"
                                    strOraSQLID += ",:CustomField9"
                                End If
                                If cEstimateRet.CustomField10 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", cEstimateRet.CustomField10))
                                    strOraSQLType += ",CustomField10"
                                    strOraSQLID += ",:CustomField10"
                                End If
                                If cEstimateRet.CustomField11 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", cEstimateRet.CustomField11))
                                    strOraSQLType += ",CustomField11"
                                    strOraSQLID += ",:CustomField11"
                                End If
                                If cEstimateRet.CustomField12 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", cEstimateRet.CustomField12))
                                    strOraSQLType += ",CustomField12"
                                    strOraSQLID += ",:CustomField12"
                                End If
                                If cEstimateRet.CustomField13 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", cEstimateRet.CustomField13))
                                    strOraSQLType += ",CustomField13"
                                    strOraSQLID += ",:CustomField13"
                                End If
                                If cEstimateRet.CustomField14 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", cEstimateRet.CustomField14))
                                    strOraSQLType += ",CustomField14"
                                    strOraSQLID += ",:CustomField14"
                                End If
                                If cEstimateRet.CustomField15 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", cEstimateRet.CustomField15))
                                    strOraSQLType += ",CustomField15"
                                    strOraSQLID += ",:CustomField15"
                                End If
                                ' The group row's parent keys are written as carried, each only
                                ' when it has text.
                                If cEstimateRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", cEstimateRet.PARENT_IDKEY))
                                    strOraSQLType += ",PARENT_IDKEY"
                                    strOraSQLID += ",:PARENT_IDKEY"
                                End If
                                If cEstimateRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("GroupPARENT_IDKEY", cEstimateRet.GroupPARENT_IDKEY))
                                    strOraSQLType += ",GroupPARENT_IDKEY"
                                    strOraSQLID += ",:GroupPARENT_IDKEY"
                                End If
                                ' -1 leaves SeqNum out of the group row as well; any other value
                                ' is bound as its string form.
                                If cEstimateRet.SeqNum <> -1 Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", cEstimateRet.SeqNum.ToString))
                                    strOraSQLType += ",SeqNum"
                                    strOraSQLID += ",:SeqNum"
                                End If
                                strOraSQL += strOraSQLType.TrimStart(","c) + " ) VALUES ( " + strOraSQLID.TrimStart(","c) + " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strOraSQL
                            End With
                            ' The group row is inserted before its members. If this INSERT throws,
                            ' the Catch skips its member lines and every later group of the same
                            ' estimate.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                            ' Member lines go into estimatelineret, the same table as direct
                            ' lines, with the same column set. The shared command and SQL
                            ' variables are reassigned for each member, so a failure logs the
                            ' member's statement.
                            For Each pEstimateGroupRet1 As EstimateLineRet In cEstimateRet.estimateLineRetList
                                ' i1 keeps counting on from the group rows, so member lines share
                                ' one progress sequence with the groups, up to j1.
                                i1 = i1 + 1
                                RaiseEvent RecordEvent(i1, j1)
                                strOraSQLType = ""
                                strOraSQLID = ""
                                strOraSQL = "INSERT INTO estimatelineret ( "
                                commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' This block repeats the direct-line field mapping. A change
                                    ' to the estimatelineret columns has to be made in both places
                                    ' to keep direct and member lines alike.
                                    If pEstimateGroupRet1.TxnLineID <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", pEstimateGroupRet1.TxnLineID))
                                        strOraSQLType += "TxnLineID"
                                        strOraSQLID += ":TxnLineID"
                                    End If
                                    If pEstimateGroupRet1.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_ListID", pEstimateGroupRet1.ItemRef_ListID))
                                        strOraSQLType += ",ItemRef_ListID"
                                        strOraSQLID += ",:ItemRef_ListID"
                                    End If
                                    If pEstimateGroupRet1.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_FullName", pEstimateGroupRet1.ItemRef_FullName))
                                        strOraSQLType += ",ItemRef_FullName"
                                        strOraSQLID += ",:ItemRef_FullName"
                                    End If
                                    ' Desc maps to Description here too, matching the direct-line
                                    ' block.
                                    If pEstimateGroupRet1.Desc <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", pEstimateGroupRet1.Desc))
                                        strOraSQLType += ",Description"
                                        strOraSQLID += ",:Description"
                                    End If
                                    ' Quantity, and the rates and amounts below it, use the same
                                    ' InvariantCulture parse as on direct lines.
                                    If pEstimateGroupRet1.Quantity <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Convert.ToDecimal(pEstimateGroupRet1.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                        strOraSQLType += ",Quantity"
                                        strOraSQLID += ",:Quantity"
                                    End If
                                    If pEstimateGroupRet1.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnitOfMeasure", pEstimateGroupRet1.UnitOfMeasure))
                                        strOraSQLType += ",UnitOfMeasure"
                                        strOraSQLID += ",:UnitOfMeasure"
                                    End If
                                    If pEstimateGroupRet1.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_ListID", pEstimateGroupRet1.OverrideUOMSetRef_ListID))
                                        strOraSQLType += ",OverrideUOMSetRef_ListID"
                                        strOraSQLID += ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If pEstimateGroupRet1.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_FullName", pEstimateGroupRet1.OverrideUOMSetRef_FullName))
                                        strOraSQLType += ",OverrideUOMSetRef_FullName"
                                        strOraSQLID += ",:OverrideUOMSetRef_FullName"
                                    End If
                                    If pEstimateGroupRet1.Rate <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Rate", Convert.ToDecimal(pEstimateGroupRet1.Rate, Globalization.CultureInfo.InvariantCulture)))
                                        strOraSQLType += ",Rate"
                                        strOraSQLID += ",:Rate"
                                    End If
                                    If pEstimateGroupRet1.RatePercent <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RatePercent", Convert.ToDecimal(pEstimateGroupRet1.RatePercent, Globalization.CultureInfo.InvariantCulture)))
                                        strOraSQLType += ",RatePercent"
                                        strOraSQLID += ",:RatePercent"
                                    End If
                                    If pEstimateGroupRet1.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", pEstimateGroupRet1.ClassRef_ListID))
                                        strOraSQLType += ",ClassRef_ListID"
                                        strOraSQLID += ",:ClassRef_ListID"
                                    End If
                                    If pEstimateGroupRet1.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", pEstimateGroupRet1.ClassRef_FullName))
                                        strOraSQLType += ",ClassRef_FullName"
                                        strOraSQLID += ",:ClassRef_FullName"
                                    End If
                                    If pEstimateGroupRet1.Amount <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(pEstimateGroupRet1.Amount, Globalization.CultureInfo.InvariantCulture)))
                                        strOraSQLType += ",Amount"
                                        strOraSQLID += ",:Amount"
                                    End If
                                    If pEstimateGroupRet1.TaxAmount <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxAmount", Convert.ToDecimal(pEstimateGroupRet1.TaxAmount, Globalization.CultureInfo.InvariantCulture)))
                                        strOraSQLType += ",TaxAmount"
                                        strOraSQLID += ",:TaxAmount"
                                    End If
                                    If pEstimateGroupRet1.InvSiteRef_ListID <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID", pEstimateGroupRet1.InvSiteRef_ListID))
                                        strOraSQLType += ",InvSiteRef_ListID"
                                        strOraSQLID += ",:InvSiteRef_ListID"
                                    End If
                                    If pEstimateGroupRet1.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName", pEstimateGroupRet1.InvSiteRef_FullName))
                                        strOraSQLType += ",InvSiteRef_FullName"
                                        strOraSQLID += ",:InvSiteRef_FullName"
                                    End If
                                    If pEstimateGroupRet1.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID", pEstimateGroupRet1.InvSiteLocRef_ListID))
                                        strOraSQLType += ",InvSiteLocRef_ListID"
                                        strOraSQLID += ",:InvSiteLocRef_ListID"
                                    End If
                                    If pEstimateGroupRet1.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName", pEstimateGroupRet1.InvSiteLocRef_FullName))
                                        strOraSQLType += ",InvSiteLocRef_FullName"
                                        strOraSQLID += ",:InvSiteLocRef_FullName"
                                    End If
                                    If pEstimateGroupRet1.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", pEstimateGroupRet1.SalesTaxCodeRef_ListID))
                                        strOraSQLType += ",SalesTaxCodeRef_ListID"
                                        strOraSQLID += ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If pEstimateGroupRet1.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", pEstimateGroupRet1.SalesTaxCodeRef_FullName))
                                        strOraSQLType += ",SalesTaxCodeRef_FullName"
                                        strOraSQLID += ",:SalesTaxCodeRef_FullName"
                                    End If
                                    If pEstimateGroupRet1.MarkupRate <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("MarkupRate", Convert.ToDecimal(pEstimateGroupRet1.MarkupRate, Globalization.CultureInfo.InvariantCulture)))
                                        strOraSQLType += ",MarkupRate"
                                        strOraSQLID += ",:MarkupRate"
                                    End If
                                    If pEstimateGroupRet1.MarkupRatePercent <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("MarkupRatePercent", Convert.ToDecimal(pEstimateGroupRet1.MarkupRatePercent, Globalization.CultureInfo.InvariantCulture)))
                                        strOraSQLType += ",MarkupRatePercent"
                                        strOraSQLID += ",:MarkupRatePercent"
                                    End If
                                    If pEstimateGroupRet1.Other1 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other1", pEstimateGroupRet1.Other1))
                                        strOraSQLType += ",Other1"
                                        strOraSQLID += ",:Other1"
                                    End If
                                    If pEstimateGroupRet1.Other2 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other2", pEstimateGroupRet1.Other2))
                                        strOraSQLType += ",Other2"
                                        strOraSQLID += ",:Other2"
                                    End If
                                    If pEstimateGroupRet1.CustomField1 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", pEstimateGroupRet1.CustomField1))
                                        strOraSQLType += ",CustomField1"
                                        strOraSQLID += ",:CustomField1"
                                    End If
                                    If pEstimateGroupRet1.CustomField2 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", pEstimateGroupRet1.CustomField2))
                                        strOraSQLType += ",CustomField2"
                                        strOraSQLID += ",:CustomField2"
                                    End If
                                    If pEstimateGroupRet1.CustomField3 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", pEstimateGroupRet1.CustomField3))
                                        strOraSQLType += ",CustomField3"
                                        strOraSQLID += ",:CustomField3"
                                    End If
                                    If pEstimateGroupRet1.CustomField4 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", pEstimateGroupRet1.CustomField4))
                                        strOraSQLType += ",CustomField4"
                                        strOraSQLID += ",:CustomField4"
                                    End If
                                    If pEstimateGroupRet1.CustomField5 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", pEstimateGroupRet1.CustomField5))
                                        strOraSQLType += ",CustomField5"
                                        strOraSQLID += ",:CustomField5"
                                    End If
                                    If pEstimateGroupRet1.CustomField6 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", pEstimateGroupRet1.CustomField6))
                                        strOraSQLType += ",CustomField6"
                                        strOraSQLID += ",:CustomField6"
                                    End If
                                    If pEstimateGroupRet1.CustomField7 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", pEstimateGroupRet1.CustomField7))
                                        strOraSQLType += ",CustomField7"
                                        strOraSQLID += ",:CustomField7"
                                    End If
                                    If pEstimateGroupRet1.CustomField8 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", pEstimateGroupRet1.CustomField8))
                                        strOraSQLType += ",CustomField8"
                                        strOraSQLID += ",:CustomField8"
                                    End If
                                    If pEstimateGroupRet1.CustomField9 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", pEstimateGroupRet1.CustomField9))
                                        strOraSQLType += ",CustomField9"
                                        strOraSQLID += ",:CustomField9"
                                    End If
                                    If pEstimateGroupRet1.CustomField10 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", pEstimateGroupRet1.CustomField10))
                                        strOraSQLType += ",CustomField10"
                                        strOraSQLID += ",:CustomField10"
                                    End If
                                    If pEstimateGroupRet1.CustomField11 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", pEstimateGroupRet1.CustomField11))
                                        strOraSQLType += ",CustomField11"
                                        strOraSQLID += ",:CustomField11"
                                    End If
                                    If pEstimateGroupRet1.CustomField12 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", pEstimateGroupRet1.CustomField12))
                                        strOraSQLType += ",CustomField12"
                                        strOraSQLID += ",:CustomField12"
                                    End If
                                    If pEstimateGroupRet1.CustomField13 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", pEstimateGroupRet1.CustomField13))
                                        strOraSQLType += ",CustomField13"
                                        strOraSQLID += ",:CustomField13"
                                    End If
                                    If pEstimateGroupRet1.CustomField14 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", pEstimateGroupRet1.CustomField14))
                                        strOraSQLType += ",CustomField14"
                                        strOraSQLID += ",:CustomField14"
                                    End If
                                    If pEstimateGroupRet1.CustomField15 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", pEstimateGroupRet1.CustomField15))
                                        strOraSQLType += ",CustomField15"
                                        strOraSQLID += ",:CustomField15"
                                    End If
                                    ' For a member line, GroupPARENT_IDKEY is written only if the
                                    ' line itself carries one. It is not taken from the enclosing
                                    ' group's fields.
                                    If pEstimateGroupRet1.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", pEstimateGroupRet1.PARENT_IDKEY))
                                        strOraSQLType += ",PARENT_IDKEY"
                                        strOraSQLID += ",:PARENT_IDKEY"
                                    End If
                                    If pEstimateGroupRet1.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("GroupPARENT_IDKEY", pEstimateGroupRet1.GroupPARENT_IDKEY))
                                        strOraSQLType += ",GroupPARENT_IDKEY"
                                        strOraSQLID += ",:GroupPARENT_IDKEY"
                                    End If
                                    ' The same SeqNum rule applies to member lines: -1 is omitted,
                                    ' anything else is bound as text.
                                    If pEstimateGroupRet1.SeqNum <> -1 Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", pEstimateGroupRet1.SeqNum.ToString))
                                        strOraSQLType += ",SeqNum"
                                        strOraSQLID += ",:SeqNum"
                                    End If
                                    ' The member line statement is assembled by the same
                                    ' trim-and-join step as every other INSERT in this method.
                                    strOraSQL += strOraSQLType.TrimStart(","c) + " ) VALUES ( " + strOraSQLID.TrimStart(","c) + " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = strOraSQL
                                End With
                                ' Each member line is its own statement. A failure here leaves the
                                ' group row and the earlier members of the estimate already
                                ' inserted.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()


                            Next
                        Next
                    Catch ex As Exception
                        ' One Catch covers all groups and members of an estimate. A failure
                        ' anywhere ends the group pass for that estimate only.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" + pEstimateRet.TxnID + ". " + strOraSQL + " " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' An estimate with no groups still has its estimatelinegroupret rows deleted.
                    ' This call is outside the Try, so its exceptions are not caught here.
                    DeleteChildRecordFromDB("estimatelinegroupret", pEstimateRet.TxnID)
                End If
            Next
        End If

    End Sub
End Class
