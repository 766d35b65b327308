Partial Public Class Estimates

#Region "Class Properties & Methods"
    'Private Helper Methods
    Private Sub MySQLServerPopulate(ByVal _estimateList As List(Of Estimate))

        ' Writes each estimate header to the estimate table. It updates the row whose TxnID
        ' matches, or inserts a new row when none is found. Then, when gSupportSubTablesPopulate
        ' is True, it rewrites the estimate's linked transactions, lines and line groups. A
        ' failure is logged for that estimate and the batch goes on with the next one. gCancel is
        ' checked before each estimate in every pass. An empty list writes nothing and raises no
        ' events.
        Dim sqlQueryString As String = ""
        ' These two strings are shared by the header INSERT and all three child passes, so each
        ' statement empties them before it starts building.
        Dim sqlSelectString As String = ""
        ' Both strings are emptied at the start of every INSERT the method builds, whether header
        ' or child. The header UPDATE branch does not use them at all and builds its SET list
        ' directly in sSQLCmd.
        Dim sqlValuesString As String = ""

        ' SqlValue is declared once for the whole loop, and only the count query assigns it. An
        ' estimate that skips the count is judged by the last count taken, or by this 0 if none
        ' has run yet, and 0 leads to the INSERT branch.
        Dim SqlValue As Object = 0
        ' sSQLCmd holds whichever statement is being assembled: the header UPDATE, the header
        ' INSERT or a child INSERT. Every Catch in the method logs it, so its value at failure
        ' time shows which statement was in progress.
        Dim sSQLCmd As String = ""


        ' qp takes its type from the list, so each pass of this loop works on one Estimate. When
        ' ModRecords reaches this method through SendResponseToDatabase, the list is the one
        ' parsed from the QuickBooks re-query response.
        For Each qp In _estimateList
            ' The Try covers all of the header work for one estimate: the existence count, every
            ' field conversion and the statement itself. An exception from parsing a field or from
            ' the server is caught here for that estimate alone.
            Try

                ' Checked once per estimate, before any work on it. A cancel keeps the estimates
                ' already written and skips every child-table pass below, because Exit Sub leaves
                ' the method.
                If gCancel = True Then
                    ' CancelEvent is raised before gRecordSent is increased for this estimate. The
                    ' counter therefore reflects only the estimates already attempted when the
                    ' method returns.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Counted before any database work, so estimates that fail still advance the
                ' position reported to RecordEvent against gtotalRecord.
                gRecordSent += 1

                ' Cleared for each estimate, so that a failure in the count query logs an empty
                ' statement rather than the SQL left over from the previous estimate.
                sSQLCmd = ""

                ' The status text is the same for every estimate. The position within the batch is
                ' reported by the RecordEvent call that follows.
                RaiseEvent StatusEvent("Sending to database: Estimate")

                ' gRecordSent is not reset in this method. With the counter at 0 on entry and
                ' three estimates, RecordEvent reports 1, 2 and 3 against gtotalRecord; with a
                ' higher starting value it continues from there.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup runs only under this condition. Otherwise the branch below
                ' relies on the SqlValue described where it is declared.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then   'do not overwrite the record file of assigned UserData value

                    ' COUNT(*) is used because only whether the TxnID is present matters here. The
                    ' TxnID is passed as a parameter, not concatenated into the text.
                    sqlQueryString = "SELECT COUNT(*) FROM estimate WHERE TxnID = @TxnID"

                    ' commandMySQL is not declared in this method. It is one reference reused for
                    ' every statement here: a new command replaces it each time and is disposed
                    ' after it runs. The Catch blocks dispose whatever command it holds when a
                    ' failure happens.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlQueryString, oConnMySQL)
                    ' This is the same TxnID that the UPDATE below matches in its WHERE clause, so
                    ' the count refers to the rows that statement would change.
                    commandMySQL.Parameters.AddWithValue("@TxnID", qp.TxnID)

                    ' COUNT(*) without GROUP BY always returns exactly one row, so ExecuteScalar
                    ' yields a number even when no row matches. No match gives 0, not Nothing.
                    SqlValue = commandMySQL.ExecuteScalar()
                    ' The count command is disposed before the UPDATE or INSERT command is
                    ' created. If ExecuteScalar throws, this line is skipped and the Catch
                    ' disposes the command instead.
                    commandMySQL.Dispose()

                End If

                ' ExecuteScalar returns the COUNT(*) boxed as a 64-bit integer, and this
                ' comparison with 0 is resolved at run time. Any count above 0, including 2 or
                ' more rows with the same TxnID, takes the UPDATE path.
                If SqlValue > 0 Then   'Record exist, run SQL Update statement
                    ' The statement is built field by field: each non-empty field adds
                    ' ",Column=@Column" and its parameter. For example, with only TimeCreated,
                    ' TxnNumber and TxnID set, the text becomes "UPDATE estimate Set
                    ' TimeCreated=@TimeCreated,TxnNumber=@TxnNumber,LSData=@LSData WHERE
                    ' TxnID=@TxnID".
                    sSQLCmd = "UPDATE estimate Set "

                    ' The command is created without text or connection. Both are set only after
                    ' every field has been examined, because the SET list is not known until then.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()

                        ' An empty property means no value was sent. On UPDATE the column is left
                        ' as it is in the row; it is never cleared this way. On INSERT the column
                        ' is left out, so the column default applies. The same rule holds for
                        ' every field in both statements.
                        If qp.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the text with the current culture. Text it
                            ' cannot read throws FormatException, which the Catch below logs, and
                            ' no row is written or changed for this estimate.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qp.TimeCreated))
                            ' This is the only SET entry with no leading comma, and every entry
                            ' after it starts with one. TimeCreated must therefore stay the first
                            ' entry appended after "UPDATE estimate Set ".
                            sSQLCmd = sSQLCmd & "TimeCreated=@TimeCreated"
                        End If

                        ' TimeModified uses the same current-culture date parsing as TimeCreated.
                        ' When TimeCreated is blank, this entry becomes the first one after "Set
                        ' ", and its leading comma is removed by the Replace that follows LSData.
                        If qp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qp.TimeModified))
                            sSQLCmd = sSQLCmd & ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is stored as text without conversion. When this method is
                        ' reached from ModRecords, the stored value is the EditSequence in the
                        ' re-query response, which is the one QuickBooks holds after the modify.
                        If qp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qp.EditSequence)
                            sSQLCmd = sSQLCmd & ",EditSequence=@EditSequence"
                        End If

                        If qp.TxnNumber <> "" Then
                            ' Int32.Parse throws FormatException on non-numeric text and
                            ' OverflowException on values above 2,147,483,647. Either one ends
                            ' this estimate in the Catch before any statement runs.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(qp.TxnNumber))
                            ' TxnNumber is the only header field converted to a 32-bit integer.
                            ' The column receives a numeric parameter rather than text.
                            sSQLCmd = sSQLCmd & ",TxnNumber=@TxnNumber"
                        End If

                        ' Reference fields come in ListID and FullName pairs, and each half is
                        ' tested on its own. A record that carries only the ListID updates that
                        ' column and leaves the stored FullName as it was.
                        If qp.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", qp.CustomerRef_ListID)
                            sSQLCmd = sSQLCmd & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If

                        ' The FullName half is written even when the ListID half is blank. An
                        ' UPDATE can therefore leave a row with a new name beside an older ListID.
                        If qp.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", qp.CustomerRef_FullName)
                            sSQLCmd = sSQLCmd & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If

                        If qp.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", qp.ClassRef_ListID)
                            sSQLCmd = sSQLCmd & ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If qp.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", qp.ClassRef_FullName)
                            sSQLCmd = sSQLCmd & ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        ' TemplateRef is written as two independent text columns, like the other
                        ' reference pairs above.
                        If qp.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", qp.TemplateRef_ListID)
                            sSQLCmd = sSQLCmd & ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If

                        If qp.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", qp.TemplateRef_FullName)
                            sSQLCmd = sSQLCmd & ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If

                        ' TxnDate is parsed with the current culture. Text whose day and month
                        ' order differs from the machine's settings can be read as another day or
                        ' fail to parse. A failure ends this estimate in the Catch, and no row is
                        ' written or changed.
                        If qp.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(qp.TxnDate))
                            sSQLCmd = sSQLCmd & ",TxnDate=@TxnDate"
                        End If

                        ' RefNumber is stored as text exactly as received, so leading zeros or
                        ' letters in it are kept.
                        If qp.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", qp.RefNumber)
                            sSQLCmd = sSQLCmd & ",RefNumber=@RefNumber"
                        End If

                        ' Each address line is a separate column tested separately. For example, a
                        ' bill address with only Addr1 and City set changes just those two columns
                        ' on UPDATE, and any Addr2 already stored stays.
                        If qp.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", qp.BillAddress_Addr1)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If

                        If qp.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", qp.BillAddress_Addr2)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If

                        If qp.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", qp.BillAddress_Addr3)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If

                        If qp.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", qp.BillAddress_Addr4)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If

                        If qp.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", qp.BillAddress_Addr5)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If

                        ' City, State, PostalCode and Country are plain text. PostalCode is not
                        ' converted to a number, so its characters reach the column as received.
                        If qp.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", qp.BillAddress_City)
                            sSQLCmd = sSQLCmd & ",BillAddress_City=@BillAddress_City"
                        End If

                        If qp.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", qp.BillAddress_State)
                            sSQLCmd = sSQLCmd & ",BillAddress_State=@BillAddress_State"
                        End If

                        If qp.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", qp.BillAddress_PostalCode)
                            sSQLCmd = sSQLCmd & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If

                        If qp.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", qp.BillAddress_Country)
                            sSQLCmd = sSQLCmd & ",BillAddress_Country=@BillAddress_Country"
                        End If

                        ' Note closes the bill-address block of ten columns. The ship-address
                        ' block below repeats the same ten columns in the same order.
                        If qp.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", qp.BillAddress_Note)
                            sSQLCmd = sSQLCmd & ",BillAddress_Note=@BillAddress_Note"
                        End If

                        ' The ship-address columns mirror the bill-address columns one for one.
                        ' The INSERT below appends them in the same order as this UPDATE does.
                        If qp.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", qp.ShipAddress_Addr1)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If

                        If qp.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", qp.ShipAddress_Addr2)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If

                        If qp.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", qp.ShipAddress_Addr3)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If

                        If qp.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", qp.ShipAddress_Addr4)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If

                        If qp.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", qp.ShipAddress_Addr5)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If

                        If qp.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", qp.ShipAddress_City)
                            sSQLCmd = sSQLCmd & ",ShipAddress_City=@ShipAddress_City"
                        End If

                        If qp.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", qp.ShipAddress_State)
                            sSQLCmd = sSQLCmd & ",ShipAddress_State=@ShipAddress_State"
                        End If

                        If qp.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", qp.ShipAddress_PostalCode)
                            sSQLCmd = sSQLCmd & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If

                        If qp.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", qp.ShipAddress_Country)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Country=@ShipAddress_Country"
                        End If

                        If qp.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", qp.ShipAddress_Note)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Note=@ShipAddress_Note"
                        End If

                        If qp.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any letter case
                            ' and with surrounding spaces. Text such as "1" or "yes" throws and
                            ' ends this estimate in the Catch. The parameter is a .NET Boolean.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qp.IsActive))
                            sSQLCmd = sSQLCmd & ",IsActive=@IsActive"
                        End If

                        If qp.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", qp.PONumber)
                            sSQLCmd = sSQLCmd & ",PONumber=@PONumber"
                        End If

                        ' TermsRef is another independent ListID and FullName pair.
                        If qp.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", qp.TermsRef_ListID)
                            sSQLCmd = sSQLCmd & ",TermsRef_ListID=@TermsRef_ListID"
                        End If

                        If qp.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", qp.TermsRef_FullName)
                            sSQLCmd = sSQLCmd & ",TermsRef_FullName=@TermsRef_FullName"
                        End If

                        ' DueDate uses the same current-culture parsing as TxnDate, so both dates
                        ' on an estimate are read under the same culture settings.
                        If qp.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(qp.DueDate))
                            sSQLCmd = sSQLCmd & ",DueDate=@DueDate"
                        End If

                        If qp.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", qp.SalesRepRef_ListID)
                            sSQLCmd = sSQLCmd & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If

                        If qp.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", qp.SalesRepRef_FullName)
                            sSQLCmd = sSQLCmd & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If

                        ' FOB is free text, written as received.
                        If qp.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", qp.FOB)
                            sSQLCmd = sSQLCmd & ",FOB=@FOB"
                        End If

                        If qp.Subtotal <> "" Then
                            ' Convert.ToDecimal parses with the invariant culture, so a period is
                            ' always the decimal separator and "12.50" is read as 12.50 on any
                            ' machine. Every decimal field below follows the same rule.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(qp.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",Subtotal=@Subtotal"
                        End If

                        ' ItemSalesTaxRef is a text reference pair. The percentage and total that
                        ' follow are converted to decimals.
                        If qp.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", qp.ItemSalesTaxRef_ListID)
                            sSQLCmd = sSQLCmd & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If

                        If qp.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", qp.ItemSalesTaxRef_FullName)
                            sSQLCmd = sSQLCmd & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If

                        ' SalesTaxPercentage is parsed as a decimal, so "7.5" becomes 7.5. A
                        ' percent sign in the text makes the parse fail and ends this estimate in
                        ' the Catch.
                        If qp.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(qp.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        ' SalesTaxTotal, TotalAmount and the home-currency total are each parsed
                        ' on their own. No check is made here that the totals agree with one
                        ' another.
                        If qp.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(qp.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        ' Under the invariant culture, a comma is a group separator. "1,234.50" is
                        ' read as 1234.50, and "12,50" is read as 1250 rather than 12.5.
                        If qp.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(qp.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",TotalAmount=@TotalAmount"
                        End If

                        If qp.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", qp.CurrencyRef_ListID)
                            sSQLCmd = sSQLCmd & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If qp.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", qp.CurrencyRef_FullName)
                            sSQLCmd = sSQLCmd & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        ' ExchangeRate is a decimal parsed with the invariant culture, like the
                        ' amounts. A blank rate leaves the stored rate unchanged.
                        If qp.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(qp.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",ExchangeRate=@ExchangeRate"
                        End If

                        ' TotalAmountInHomeCurrency is taken as received and is not computed from
                        ' TotalAmount and ExchangeRate. For example, TotalAmount 100, ExchangeRate
                        ' 1.5 and a home total of 149.99 store 149.99.
                        If qp.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(qp.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        ' Memo travels as a parameter value, so quotes or other characters in it
                        ' do not change the statement text.
                        If qp.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", qp.Memo)
                            sSQLCmd = sSQLCmd & ",Memo=@Memo"
                        End If

                        If qp.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", qp.CustomerMsgRef_ListID)
                            sSQLCmd = sSQLCmd & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If

                        If qp.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", qp.CustomerMsgRef_FullName)
                            sSQLCmd = sSQLCmd & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If

                        ' IsToBeEmailed and IsTaxIncluded follow the same Boolean parsing rule as
                        ' IsActive. Any other text ends this estimate in the Catch.
                        If qp.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(qp.IsToBeEmailed))
                            sSQLCmd = sSQLCmd & ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        If qp.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(qp.IsTaxIncluded))
                            sSQLCmd = sSQLCmd & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' ExternalGUID is stored as the text received. It is not parsed into a
                        ' Guid, so its format is not checked here.
                        If qp.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", qp.ExternalGUID)
                            sSQLCmd = sSQLCmd & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' The UPDATE writes CustSalesTaxCodeRef_ListID,
                        ' CustSalesTaxCodeRef_FullName and Other, as the INSERT below does. For
                        ' an existing row, a blank value leaves those columns as they are.
                        If qp.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", qp.CustSalesTaxCodeRef_ListID)
                            sSQLCmd = sSQLCmd & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If

                        If qp.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", qp.CustSalesTaxCodeRef_FullName)
                            sSQLCmd = sSQLCmd & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If

                        If qp.Other <> "" Then
                            .Parameters.AddWithValue("@Other", qp.Other)
                            sSQLCmd = sSQLCmd & ",Other=@Other"
                        End If

                        ' The fifteen custom-field columns follow the same rule that a blank value
                        ' means unchanged. In ModRecords the same fifteen values are sent to
                        ' QuickBooks as DataExt requests. A refresh then writes back whatever the
                        ' parsed re-query list holds in them.
                        If qp.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", qp.CustomField1)
                            sSQLCmd = sSQLCmd & ",CustomField1=@CustomField1"
                        End If

                        If qp.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", qp.CustomField2)
                            sSQLCmd = sSQLCmd & ",CustomField2=@CustomField2"
                        End If

                        If qp.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", qp.CustomField3)
                            sSQLCmd = sSQLCmd & ",CustomField3=@CustomField3"
                        End If

                        If qp.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", qp.CustomField4)
                            sSQLCmd = sSQLCmd & ",CustomField4=@CustomField4"
                        End If

                        If qp.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", qp.CustomField5)
                            sSQLCmd = sSQLCmd & ",CustomField5=@CustomField5"
                        End If

                        If qp.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", qp.CustomField6)
                            sSQLCmd = sSQLCmd & ",CustomField6=@CustomField6"
                        End If

                        If qp.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", qp.CustomField7)
                            sSQLCmd = sSQLCmd & ",CustomField7=@CustomField7"
                        End If

                        If qp.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", qp.CustomField8)
                            sSQLCmd = sSQLCmd & ",CustomField8=@CustomField8"
                        End If

                        If qp.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", qp.CustomField9)
                            sSQLCmd = sSQLCmd & ",CustomField9=@CustomField9"
                        End If

                        If qp.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", qp.CustomField10)
                            sSQLCmd = sSQLCmd & ",CustomField10=@CustomField10"
                        End If

                        If qp.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", qp.CustomField11)
                            sSQLCmd = sSQLCmd & ",CustomField11=@CustomField11"
                        End If

                        If qp.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", qp.CustomField12)
                            sSQLCmd = sSQLCmd & ",CustomField12=@CustomField12"
                        End If

                        If qp.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", qp.CustomField13)
                            sSQLCmd = sSQLCmd & ",CustomField13=@CustomField13"
                        End If

                        If qp.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", qp.CustomField14)
                            sSQLCmd = sSQLCmd & ",CustomField14=@CustomField14"
                        End If

                        If qp.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", qp.CustomField15)
                            sSQLCmd = sSQLCmd & ",CustomField15=@CustomField15"
                        End If

                        ' LSData is written on every update, always as an empty string. The INSERT
                        ' below never sets it, so a new row gets whatever the column default is.
                        .Parameters.AddWithValue("@LSData", "")
                        sSQLCmd = sSQLCmd & ",LSData=@LSData"
                        ' With TimeCreated blank and only EditSequence set, the text before this
                        ' line is "UPDATE estimate Set
                        ' ,EditSequence=@EditSequence,LSData=@LSData", and this line removes the
                        ' comma after Set. LSData is appended just before, so the SET list is
                        ' never empty when this runs. UserData is added after the Replace and
                        ' brings its own comma after LSData.
                        sSQLCmd = sSQLCmd.Replace("UPDATE estimate Set ,", "UPDATE estimate Set ")

                        ' UserData is written only when the incoming value is non-empty. A blank
                        ' UserData leaves the value already stored in the row as it is.
                        If qp.UserData <> "" Then
                            ' ModRecords sets UserData only on the first estimate of the refreshed
                            ' list. On that path the first row gets gUserData, and any further
                            ' rows keep the UserData already stored.
                            .Parameters.AddWithValue("@UserData", qp.UserData)
                            sSQLCmd = sSQLCmd & ",UserData=@UserData"
                        End If

                        ' If() turns a Nothing TxnID into an empty string, so the parameter always
                        ' has a string value. An empty TxnID then matches rows stored with an
                        ' empty TxnID.
                        .Parameters.AddWithValue("@TxnID", If(qp.TxnID, ""))
                        ' The WHERE clause is appended last. Any new SET column has to be
                        ' added above this block, or its text would land after WHERE. Every
                        ' row whose TxnID matches is updated, so duplicate rows all receive
                        ' the same values.
                        sSQLCmd = sSQLCmd & " WHERE TxnID=@TxnID"


                        ' oConnMySQL has to be open before this method runs. Every command here
                        ' uses it, and none of them opens or closes it.
                        .Connection = oConnMySQL
                        ' CommandType.Text tells the provider that the text is a plain SQL
                        ' statement, not a stored procedure name.
                        .CommandType = CommandType.Text
                        ' CommandText is assigned only after the WHERE clause is appended, so the
                        ' command runs the complete statement.
                        .CommandText = sSQLCmd

                    End With

                    ' An exception here skips the counter and the Dispose below and goes straight
                    ' to the Catch, which disposes the command.
                    commandMySQL.ExecuteNonQuery()

                    ' Reached only when the UPDATE returned without an exception. The command is
                    ' released before the counter is increased.
                    commandMySQL.Dispose()

                    ' This counts statements that ran without an exception, not rows changed. The
                    ' affected-row count from ExecuteNonQuery is not read, so an UPDATE that
                    ' matched no row still adds 1.
                    GlobalVariable.gRowsUpdated += 1

                Else    'Record does not exist, run SQL INSERT statement

                    ' Emptied before building, because the previous estimate or a child pass may
                    ' have left text in these shared strings.
                    sqlSelectString = ""
                    sqlValuesString = ""

                    ' Columns and values are built as two parallel lists that must stay in the
                    ' same order with the same number of entries. For example, with only TxnID,
                    ' TxnDate and TotalAmount set, the text is "INSERT INTO estimate (
                    ' TxnID,TxnDate,TotalAmount ) VALUES ( @TxnID,@TxnDate,@TotalAmount )".
                    sSQLCmd = "INSERT INTO estimate ( "

                    ' A new command is created for the INSERT. The count command from above has
                    ' already been disposed, or was not created for this estimate.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()

                        ' TxnID is the only entry with no leading comma, in both the column list
                        ' and the values list. Every later entry starts with a comma, so TxnID has
                        ' to stay first in both.
                        If qp.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", qp.TxnID)
                            sqlSelectString = sqlSelectString & "TxnID"
                            sqlValuesString = sqlValuesString & "@TxnID"
                        End If

                        ' The INSERT tests the same fields in the same order as the UPDATE, with
                        ' TxnID added at the front. LSData is the only UPDATE column with no
                        ' INSERT counterpart.
                        If qp.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qp.TimeCreated))
                            sqlSelectString = sqlSelectString & ",TimeCreated"
                            sqlValuesString = sqlValuesString & ",@TimeCreated"
                        End If

                        If qp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qp.TimeModified))
                            sqlSelectString = sqlSelectString & ",TimeModified"
                            sqlValuesString = sqlValuesString & ",@TimeModified"
                        End If

                        If qp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qp.EditSequence)
                            sqlSelectString = sqlSelectString & ",EditSequence"
                            sqlValuesString = sqlValuesString & ",@EditSequence"
                        End If

                        ' TxnNumber goes through Int32.Parse here too, with the same exceptions as
                        ' in the UPDATE.
                        If qp.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(qp.TxnNumber))
                            sqlSelectString = sqlSelectString & ",TxnNumber"
                            sqlValuesString = sqlValuesString & ",@TxnNumber"
                        End If

                        If qp.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", qp.CustomerRef_ListID)
                            sqlSelectString = sqlSelectString & ",CustomerRef_ListID"
                            sqlValuesString = sqlValuesString & ",@CustomerRef_ListID"
                        End If

                        If qp.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", qp.CustomerRef_FullName)
                            sqlSelectString = sqlSelectString & ",CustomerRef_FullName"
                            sqlValuesString = sqlValuesString & ",@CustomerRef_FullName"
                        End If

                        If qp.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", qp.ClassRef_ListID)
                            sqlSelectString = sqlSelectString & ",ClassRef_ListID"
                            sqlValuesString = sqlValuesString & ",@ClassRef_ListID"
                        End If

                        If qp.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", qp.ClassRef_FullName)
                            sqlSelectString = sqlSelectString & ",ClassRef_FullName"
                            sqlValuesString = sqlValuesString & ",@ClassRef_FullName"
                        End If

                        If qp.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", qp.TemplateRef_ListID)
                            sqlSelectString = sqlSelectString & ",TemplateRef_ListID"
                            sqlValuesString = sqlValuesString & ",@TemplateRef_ListID"
                        End If

                        If qp.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", qp.TemplateRef_FullName)
                            sqlSelectString = sqlSelectString & ",TemplateRef_FullName"
                            sqlValuesString = sqlValuesString & ",@TemplateRef_FullName"
                        End If

                        ' TxnDate uses current-culture parsing, as in the UPDATE. An estimate
                        ' inserted now and updated later is read under the same rules.
                        If qp.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(qp.TxnDate))
                            sqlSelectString = sqlSelectString & ",TxnDate"
                            sqlValuesString = sqlValuesString & ",@TxnDate"
                        End If

                        If qp.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", qp.RefNumber)
                            sqlSelectString = sqlSelectString & ",RefNumber"
                            sqlValuesString = sqlValuesString & ",@RefNumber"
                        End If

                        ' Address columns left out here take the column default from the table
                        ' definition. This method does not write an empty string for them.
                        If qp.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", qp.BillAddress_Addr1)
                            sqlSelectString = sqlSelectString & ",BillAddress_Addr1"
                            sqlValuesString = sqlValuesString & ",@BillAddress_Addr1"
                        End If

                        If qp.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", qp.BillAddress_Addr2)
                            sqlSelectString = sqlSelectString & ",BillAddress_Addr2"
                            sqlValuesString = sqlValuesString & ",@BillAddress_Addr2"
                        End If

                        If qp.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", qp.BillAddress_Addr3)
                            sqlSelectString = sqlSelectString & ",BillAddress_Addr3"
                            sqlValuesString = sqlValuesString & ",@BillAddress_Addr3"
                        End If

                        If qp.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", qp.BillAddress_Addr4)
                            sqlSelectString = sqlSelectString & ",BillAddress_Addr4"
                            sqlValuesString = sqlValuesString & ",@BillAddress_Addr4"
                        End If

                        If qp.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", qp.BillAddress_Addr5)
                            sqlSelectString = sqlSelectString & ",BillAddress_Addr5"
                            sqlValuesString = sqlValuesString & ",@BillAddress_Addr5"
                        End If

                        If qp.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", qp.BillAddress_City)
                            sqlSelectString = sqlSelectString & ",BillAddress_City"
                            sqlValuesString = sqlValuesString & ",@BillAddress_City"
                        End If

                        If qp.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", qp.BillAddress_State)
                            sqlSelectString = sqlSelectString & ",BillAddress_State"
                            sqlValuesString = sqlValuesString & ",@BillAddress_State"
                        End If

                        If qp.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", qp.BillAddress_PostalCode)
                            sqlSelectString = sqlSelectString & ",BillAddress_PostalCode"
                            sqlValuesString = sqlValuesString & ",@BillAddress_PostalCode"
                        End If

                        If qp.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", qp.BillAddress_Country)
                            sqlSelectString = sqlSelectString & ",BillAddress_Country"
                            sqlValuesString = sqlValuesString & ",@BillAddress_Country"
                        End If

                        If qp.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", qp.BillAddress_Note)
                            sqlSelectString = sqlSelectString & ",BillAddress_Note"
                            sqlValuesString = sqlValuesString & ",@BillAddress_Note"
                        End If

                        If qp.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", qp.ShipAddress_Addr1)
                            sqlSelectString = sqlSelectString & ",ShipAddress_Addr1"
                            sqlValuesString = sqlValuesString & ",@ShipAddress_Addr1"
                        End If

                        If qp.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", qp.ShipAddress_Addr2)
                            sqlSelectString = sqlSelectString & ",ShipAddress_Addr2"
                            sqlValuesString = sqlValuesString & ",@ShipAddress_Addr2"
                        End If

                        If qp.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", qp.ShipAddress_Addr3)
                            sqlSelectString = sqlSelectString & ",ShipAddress_Addr3"
                            sqlValuesString = sqlValuesString & ",@ShipAddress_Addr3"
                        End If

                        If qp.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", qp.ShipAddress_Addr4)
                            sqlSelectString = sqlSelectString & ",ShipAddress_Addr4"
                            sqlValuesString = sqlValuesString & ",@ShipAddress_Addr4"
                        End If

                        If qp.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", qp.ShipAddress_Addr5)
                            sqlSelectString = sqlSelectString & ",ShipAddress_Addr5"
                            sqlValuesString = sqlValuesString & ",@ShipAddress_Addr5"
                        End If

                        If qp.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", qp.ShipAddress_City)
                            sqlSelectString = sqlSelectString & ",ShipAddress_City"
                            sqlValuesString = sqlValuesString & ",@ShipAddress_City"
                        End If

                        If qp.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", qp.ShipAddress_State)
                            sqlSelectString = sqlSelectString & ",ShipAddress_State"
                            sqlValuesString = sqlValuesString & ",@ShipAddress_State"
                        End If

                        If qp.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", qp.ShipAddress_PostalCode)
                            sqlSelectString = sqlSelectString & ",ShipAddress_PostalCode"
                            sqlValuesString = sqlValuesString & ",@ShipAddress_PostalCode"
                        End If

                        If qp.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", qp.ShipAddress_Country)
                            sqlSelectString = sqlSelectString & ",ShipAddress_Country"
                            sqlValuesString = sqlValuesString & ",@ShipAddress_Country"
                        End If

                        If qp.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", qp.ShipAddress_Note)
                            sqlSelectString = sqlSelectString & ",ShipAddress_Note"
                            sqlValuesString = sqlValuesString & ",@ShipAddress_Note"
                        End If

                        ' IsActive reaches the server as a .NET Boolean parameter. How it is
                        ' stored depends on the column type.
                        If qp.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qp.IsActive))
                            sqlSelectString = sqlSelectString & ",IsActive"
                            sqlValuesString = sqlValuesString & ",@IsActive"
                        End If

                        If qp.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", qp.PONumber)
                            sqlSelectString = sqlSelectString & ",PONumber"
                            sqlValuesString = sqlValuesString & ",@PONumber"
                        End If

                        If qp.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", qp.TermsRef_ListID)
                            sqlSelectString = sqlSelectString & ",TermsRef_ListID"
                            sqlValuesString = sqlValuesString & ",@TermsRef_ListID"
                        End If

                        If qp.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", qp.TermsRef_FullName)
                            sqlSelectString = sqlSelectString & ",TermsRef_FullName"
                            sqlValuesString = sqlValuesString & ",@TermsRef_FullName"
                        End If

                        If qp.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(qp.DueDate))
                            sqlSelectString = sqlSelectString & ",DueDate"
                            sqlValuesString = sqlValuesString & ",@DueDate"
                        End If

                        If qp.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", qp.SalesRepRef_ListID)
                            sqlSelectString = sqlSelectString & ",SalesRepRef_ListID"
                            sqlValuesString = sqlValuesString & ",@SalesRepRef_ListID"
                        End If

                        If qp.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", qp.SalesRepRef_FullName)
                            sqlSelectString = sqlSelectString & ",SalesRepRef_FullName"
                            sqlValuesString = sqlValuesString & ",@SalesRepRef_FullName"
                        End If

                        If qp.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", qp.FOB)
                            sqlSelectString = sqlSelectString & ",FOB"
                            sqlValuesString = sqlValuesString & ",@FOB"
                        End If

                        ' Decimal fields use the invariant culture, as in the UPDATE, so the same
                        ' text yields the same stored amount on insert and on update.
                        If qp.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(qp.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            sqlSelectString = sqlSelectString & ",Subtotal"
                            sqlValuesString = sqlValuesString & ",@Subtotal"
                        End If

                        If qp.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", qp.ItemSalesTaxRef_ListID)
                            sqlSelectString = sqlSelectString & ",ItemSalesTaxRef_ListID"
                            sqlValuesString = sqlValuesString & ",@ItemSalesTaxRef_ListID"
                        End If

                        If qp.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", qp.ItemSalesTaxRef_FullName)
                            sqlSelectString = sqlSelectString & ",ItemSalesTaxRef_FullName"
                            sqlValuesString = sqlValuesString & ",@ItemSalesTaxRef_FullName"
                        End If

                        If qp.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(qp.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            sqlSelectString = sqlSelectString & ",SalesTaxPercentage"
                            sqlValuesString = sqlValuesString & ",@SalesTaxPercentage"
                        End If

                        If qp.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(qp.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            sqlSelectString = sqlSelectString & ",SalesTaxTotal"
                            sqlValuesString = sqlValuesString & ",@SalesTaxTotal"
                        End If

                        If qp.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(qp.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sqlSelectString = sqlSelectString & ",TotalAmount"
                            sqlValuesString = sqlValuesString & ",@TotalAmount"
                        End If

                        If qp.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", qp.CurrencyRef_ListID)
                            sqlSelectString = sqlSelectString & ",CurrencyRef_ListID"
                            sqlValuesString = sqlValuesString & ",@CurrencyRef_ListID"
                        End If

                        If qp.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", qp.CurrencyRef_FullName)
                            sqlSelectString = sqlSelectString & ",CurrencyRef_FullName"
                            sqlValuesString = sqlValuesString & ",@CurrencyRef_FullName"
                        End If

                        If qp.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(qp.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlSelectString = sqlSelectString & ",ExchangeRate"
                            sqlValuesString = sqlValuesString & ",@ExchangeRate"
                        End If

                        If qp.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(qp.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlSelectString = sqlSelectString & ",TotalAmountInHomeCurrency"
                            sqlValuesString = sqlValuesString & ",@TotalAmountInHomeCurrency"
                        End If

                        ' Memo is passed as a parameter on insert, as on update.
                        If qp.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", qp.Memo)
                            sqlSelectString = sqlSelectString & ",Memo"
                            sqlValuesString = sqlValuesString & ",@Memo"
                        End If

                        If qp.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", qp.CustomerMsgRef_ListID)
                            sqlSelectString = sqlSelectString & ",CustomerMsgRef_ListID"
                            sqlValuesString = sqlValuesString & ",@CustomerMsgRef_ListID"
                        End If

                        If qp.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", qp.CustomerMsgRef_FullName)
                            sqlSelectString = sqlSelectString & ",CustomerMsgRef_FullName"
                            sqlValuesString = sqlValuesString & ",@CustomerMsgRef_FullName"
                        End If

                        ' Boolean fields on insert accept only "True" or "False" text, like the
                        ' UPDATE.
                        If qp.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(qp.IsToBeEmailed))
                            sqlSelectString = sqlSelectString & ",IsToBeEmailed"
                            sqlValuesString = sqlValuesString & ",@IsToBeEmailed"
                        End If

                        If qp.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(qp.IsTaxIncluded))
                            sqlSelectString = sqlSelectString & ",IsTaxIncluded"
                            sqlValuesString = sqlValuesString & ",@IsTaxIncluded"
                        End If

                        ' ExternalGUID is inserted as received text, like the UPDATE.
                        If qp.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", qp.ExternalGUID)
                            sqlSelectString = sqlSelectString & ",ExternalGUID"
                            sqlValuesString = sqlValuesString & ",@ExternalGUID"
                        End If

                        ' The sales tax code pair and Other are inserted when present. These are
                        ' the same columns the UPDATE writes.
                        If qp.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", qp.CustSalesTaxCodeRef_ListID)
                            sqlSelectString = sqlSelectString & ",CustSalesTaxCodeRef_ListID"
                            sqlValuesString = sqlValuesString & ",@CustSalesTaxCodeRef_ListID"
                        End If

                        If qp.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", qp.CustSalesTaxCodeRef_FullName)
                            sqlSelectString = sqlSelectString & ",CustSalesTaxCodeRef_FullName"
                            sqlValuesString = sqlValuesString & ",@CustSalesTaxCodeRef_FullName"
                        End If

                        If qp.Other <> "" Then
                            .Parameters.AddWithValue("@Other", qp.Other)
                            sqlSelectString = sqlSelectString & ",Other"
                            sqlValuesString = sqlValuesString & ",@Other"
                        End If


                        ' Custom fields on a new row are inserted only when non-empty. A blank one
                        ' leaves the column at its default rather than an empty string.
                        If qp.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", qp.CustomField1)
                            sqlSelectString = sqlSelectString & ",CustomField1"
                            sqlValuesString = sqlValuesString & ",@CustomField1"
                        End If

                        If qp.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", qp.CustomField2)
                            sqlSelectString = sqlSelectString & ",CustomField2"
                            sqlValuesString = sqlValuesString & ",@CustomField2"
                        End If

                        If qp.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", qp.CustomField3)
                            sqlSelectString = sqlSelectString & ",CustomField3"
                            sqlValuesString = sqlValuesString & ",@CustomField3"
                        End If

                        If qp.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", qp.CustomField4)
                            sqlSelectString = sqlSelectString & ",CustomField4"
                            sqlValuesString = sqlValuesString & ",@CustomField4"
                        End If

                        If qp.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", qp.CustomField5)
                            sqlSelectString = sqlSelectString & ",CustomField5"
                            sqlValuesString = sqlValuesString & ",@CustomField5"
                        End If

                        If qp.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", qp.CustomField6)
                            sqlSelectString = sqlSelectString & ",CustomField6"
                            sqlValuesString = sqlValuesString & ",@CustomField6"
                        End If

                        If qp.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", qp.CustomField7)
                            sqlSelectString = sqlSelectString & ",CustomField7"
                            sqlValuesString = sqlValuesString & ",@CustomField7"
                        End If

                        If qp.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", qp.CustomField8)
                            sqlSelectString = sqlSelectString & ",CustomField8"
                            sqlValuesString = sqlValuesString & ",@CustomField8"
                        End If

                        If qp.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", qp.CustomField9)
                            sqlSelectString = sqlSelectString & ",CustomField9"
                            sqlValuesString = sqlValuesString & ",@CustomField9"
                        End If

                        If qp.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", qp.CustomField10)
                            sqlSelectString = sqlSelectString & ",CustomField10"
                            sqlValuesString = sqlValuesString & ",@CustomField10"
                        End If

                        If qp.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", qp.CustomField11)
                            sqlSelectString = sqlSelectString & ",CustomField11"
                            sqlValuesString = sqlValuesString & ",@CustomField11"
                        End If

                        If qp.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", qp.CustomField12)
                            sqlSelectString = sqlSelectString & ",CustomField12"
                            sqlValuesString = sqlValuesString & ",@CustomField12"
                        End If

                        If qp.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", qp.CustomField13)
                            sqlSelectString = sqlSelectString & ",CustomField13"
                            sqlValuesString = sqlValuesString & ",@CustomField13"
                        End If

                        If qp.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", qp.CustomField14)
                            sqlSelectString = sqlSelectString & ",CustomField14"
                            sqlValuesString = sqlValuesString & ",@CustomField14"
                        End If

                        If qp.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", qp.CustomField15)
                            sqlSelectString = sqlSelectString & ",CustomField15"
                            sqlValuesString = sqlValuesString & ",@CustomField15"
                        End If

                        ' UserData is included only when set. For a new row written by the
                        ' ModRecords refresh, only the first estimate carries gUserData.
                        If qp.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qp.UserData)
                            sqlSelectString = sqlSelectString & ",UserData"
                            sqlValuesString = sqlValuesString & ",@UserData"
                        End If


                        ' The two lists are joined here. The spaces around the parentheses carry
                        ' no meaning; only matching order and count between the lists matter.
                        sSQLCmd = sSQLCmd & sqlSelectString.TrimStart(","c) & " ) VALUES ( " & sqlValuesString.TrimStart(","c) & " )"

                        ' The TrimStart calls in the join above remove the leading comma that
                        ' remains when TxnID is blank. For example, with only TxnDate set, the
                        ' column list is "TxnDate" and the values list is "@TxnDate".
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' CommandText is set after the join, so the statement contains both closed
                        ' lists.
                        .CommandText = sSQLCmd

                    End With

                    ' An exception here skips the counter and the Dispose below and goes straight
                    ' to the Catch, which disposes the command.
                    commandMySQL.ExecuteNonQuery()

                    ' The INSERT command is disposed as soon as it has run, before the counter is
                    ' increased.
                    commandMySQL.Dispose()

                    ' Reached only when the INSERT returned without an exception. A failed insert
                    ' goes to the Catch and is not counted.
                    GlobalVariable.gRowsAdded += 1

                End If

            Catch ex As Exception
                ' The Nothing check covers a failure before any command has been assigned. A
                ' failure before this estimate creates its own command, such as one raised by an
                ' event handler, disposes the previous estimate's command again.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The log holds the statement text with its @ placeholders, not the parameter
                ' values, plus the TxnID and the exception message. After this the loop goes on
                ' with the next estimate, so one bad record does not stop the batch.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & qp.TxnID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)

                ' No per-field detail is passed on; the list stays Nothing.

                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try

        Next


        ' The child tables are written in three separate passes over the whole list, after every
        ' header has been tried. These passes include estimates whose header statement failed
        ' above, so their child rows are still rewritten.
        If gSupportSubTablesPopulate = True Then


            'Linked Txn
            For Each qp In _estimateList
                ' An estimate with no linked transactions gets only the delete in the Else below.
                ' Any linkedtxnret rows already stored for it are removed.
                If qp.linkedTxnList.Count > 0 Then

                    ' Each estimate's linked list has its own Try, so one failing estimate does
                    ' not stop the linked-transaction pass for the others.
                    Try

                        ' A cancel here leaves the header pass complete and the linked-transaction
                        ' pass partly written, and skips the line and group passes.
                        If gCancel = True Then
                            ' CancelEvent is raised before leaving, as in the header pass.
                            RaiseEvent CancelEvent()
                            ' The cancel check comes before START TRANSACTION, so leaving here
                            ' does not leave a transaction open.
                            Exit Sub
                        End If

                        'Delete all records before save
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The delete is keyed by the estimate's own TxnID, not by any value on the
                        ' linked rows.
                        DeleteChildRecordFromDB("linkedtxnret", qp.TxnID)

                        ' Child rows are replaced, not merged. The delete above and the inserts
                        ' run in one transaction. If an insert fails partway, the delete and the
                        ' rows inserted before it are rolled back, and the rest of this
                        ' estimate's linked list is not written.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                        ' rIndex restarts at 0 for each estimate, so RecordEvent reports progress
                        ' within this estimate's linked list, not across the batch.
                        Dim rIndex As Long = 0

                        ' Linked transactions are inserted in list order; no sorting is done here.
                        For Each qpd In qp.linkedTxnList

                            rIndex = rIndex + 1

                            ' For an estimate with 4 linked transactions, RecordEvent reports 1 of
                            ' 4 up to 4 of 4, although gRecordSent already counted this estimate
                            ' in the header pass.
                            RaiseEvent RecordEvent(rIndex, qp.linkedTxnList.Count)

                            ' Both lists are cleared for each row, because the previous row, or
                            ' the header pass, left its text in these shared strings.
                            sqlSelectString = ""
                            sqlValuesString = ""

                            sSQLCmd = "INSERT INTO linkedtxnret ( "

                            ' Every child row gets a new command in the same shared field, and the
                            ' command is disposed right after it runs.
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnID is the first entry and the only one without a leading
                                ' comma; keep it first in both lists.
                                If qpd.TxnID <> "" Then
                                    ' The TxnID written here comes from the linked item itself.
                                    ' The estimate's TxnID, used by the delete above, is not added
                                    ' by this statement.
                                    .Parameters.AddWithValue("@TxnID", qpd.TxnID)
                                    sqlSelectString = sqlSelectString & "TxnID"
                                    sqlValuesString = sqlValuesString & "@TxnID"
                                End If

                                ' TxnType is stored as text as received.
                                If qpd.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", qpd.TxnType)
                                    sqlSelectString = sqlSelectString & ",TxnType"
                                    sqlValuesString = sqlValuesString & ",@TxnType"
                                End If

                                If qpd.TxnDate <> "" Then
                                    ' Same current-culture date parsing as the header. A failure
                                    ' here ends the rest of this estimate's linked list in the
                                    ' Catch below.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(qpd.TxnDate))
                                    sqlSelectString = sqlSelectString & ",TxnDate"
                                    sqlValuesString = sqlValuesString & ",@TxnDate"
                                End If

                                ' RefNumber on a linked row is text, like the header RefNumber.
                                If qpd.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", qpd.RefNumber)
                                    sqlSelectString = sqlSelectString & ",RefNumber"
                                    sqlValuesString = sqlValuesString & ",@RefNumber"
                                End If

                                ' LinkType is stored as text as received.
                                If qpd.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", qpd.LinkType)
                                    sqlSelectString = sqlSelectString & ",LinkType"
                                    sqlValuesString = sqlValuesString & ",@LinkType"
                                End If

                                If qpd.Amount <> "" Then
                                    ' Amount is the only decimal on a linked row and is parsed
                                    ' with the invariant culture.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(qpd.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlSelectString = sqlSelectString & ",Amount"
                                    sqlValuesString = sqlValuesString & ",@Amount"
                                End If

                                If qpd.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied from the child object as text. This
                                    ' method does not compute it.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", qpd.PARENT_IDKEY)
                                    sqlSelectString = sqlSelectString & ",PARENT_IDKEY"
                                    sqlValuesString = sqlValuesString & ",@PARENT_IDKEY"
                                End If

                                ' SeqNum is an integer where -1 marks "no sequence"; other values
                                ' are sent as their string form.
                                If qpd.SeqNum <> -1 Then  'N/A in Sales Order or Estimate
                                    ' Sent as text, so the value reaches the server as a string
                                    ' rather than a numeric parameter.
                                    .Parameters.AddWithValue("@SeqNum", qpd.SeqNum.ToString)
                                    sqlSelectString = sqlSelectString & ",SeqNum"
                                    sqlValuesString = sqlValuesString & ",@SeqNum"
                                End If

                                ' TxnID comes first without a comma, and every optional column
                                ' after it carries one.
                                sSQLCmd = sSQLCmd & sqlSelectString.TrimStart(","c) & " ) VALUES ( " & sqlValuesString.TrimStart(","c) & " )"

                                ' Child statements use the same oConnMySQL connection as the
                                ' header statements.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd

                            End With

                            ' Each linked transaction is its own statement, inside this
                            ' estimate's transaction.
                            commandMySQL.ExecuteNonQuery()

                            commandMySQL.Dispose()
                        Next
                        ' COMMIT runs only after every linked row of this estimate was inserted.
                        ' Any exception before it sends control to the Catch instead.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        ' The failed command is disposed before the rollback is issued.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        RollbackMySQLTxn()
                        ' A failure ends only this estimate's linked-transaction list. The pass
                        ' continues with the next estimate, and the rows deleted for this one are
                        ' restored by the rollback above.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & qp.TxnID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)


                        ' The key argument is empty here, where ModRecords passes gIDKEYUpdating
                        ' for its own errors.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' This delete runs outside the Try, with no START TRANSACTION around it, and
                    ' gCancel is not checked for estimates without linked rows. Any exception that
                    ' comes out of this call is not caught in this method. SendResponseToDatabase
                    ' logs and rethrows it, and the outer Catch in ModRecords records it.
                    DeleteChildRecordFromDB("linkedtxnret", qp.TxnID)
                End If
            Next

            'Estimate Line Ret
            For Each qp In _estimateList
                ' An estimate with no lines gets only the delete in the Else below. Any
                ' estimatelineret rows already stored for it are removed by this pass.
                If qp.estimateLineRetList.Count > 0 Then

                    ' The line pass has the same per-estimate Try, transaction and cancel check as
                    ' the linked-transaction pass.
                    Try

                        ' A cancel here leaves the linked-transaction pass complete and this pass
                        ' partly written, and skips the group pass.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        'Delete all records before save
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The delete is keyed by the estimate's TxnID, on the table that also
                        ' receives the group pass's member lines.
                        DeleteChildRecordFromDB("estimatelineret", qp.TxnID)

                        ' Raised once per estimate that has lines, before its rows are sent.
                        RaiseEvent StatusEvent("Sending to database: " & "EstimateLineRet")

                        ' Restarts at 0 for each estimate, like the linked-transaction counter.
                        Dim rIndex As Long = 0

                        ' This pass writes qp.estimateLineRetList only. The lines held inside each
                        ' group object are written by the group pass.
                        For Each qpd In qp.estimateLineRetList

                            rIndex = rIndex + 1

                            ' For an estimate with 5 lines, RecordEvent goes from 1 of 5 to 5 of
                            ' 5.
                            RaiseEvent RecordEvent(rIndex, qp.estimateLineRetList.Count)

                            sqlSelectString = ""
                            sqlValuesString = ""

                            sSQLCmd = "INSERT INTO estimatelineret ( "

                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID is the only entry without a leading comma; it has to
                                ' stay first in both lists.
                                If qpd.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", qpd.TxnLineID)
                                    sqlSelectString = sqlSelectString & "TxnLineID"
                                    sqlValuesString = sqlValuesString & "@TxnLineID"
                                End If

                                If qpd.ItemRef_ListID <> "" Then
                                    ' ItemRef is a ListID and FullName pair. Each half is inserted
                                    ' only when present.
                                    .Parameters.AddWithValue("@ItemRef_ListID", qpd.ItemRef_ListID)
                                    sqlSelectString = sqlSelectString & ",ItemRef_ListID"
                                    sqlValuesString = sqlValuesString & ",@ItemRef_ListID"
                                End If

                                If qpd.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", qpd.ItemRef_FullName)
                                    sqlSelectString = sqlSelectString & ",ItemRef_FullName"
                                    sqlValuesString = sqlValuesString & ",@ItemRef_FullName"
                                End If

                                If qpd.Desc <> "" Then
                                    ' The property Desc is stored in the Description column under
                                    ' the parameter name @Description. DESC is a reserved word in
                                    ' MySQL.
                                    .Parameters.AddWithValue("@Description", qpd.Desc)
                                    sqlSelectString = sqlSelectString & ",Description"
                                    sqlValuesString = sqlValuesString & ",@Description"
                                End If

                                If qpd.Quantity <> "" Then
                                    ' Quantity, Rate, RatePercent, Amount, TaxAmount and the
                                    ' markup values all parse with the invariant culture. Text that
                                    ' cannot be parsed ends the rest of this estimate's lines in
                                    ' the Catch.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(qpd.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sqlSelectString = sqlSelectString & ",Quantity"
                                    sqlValuesString = sqlValuesString & ",@Quantity"
                                End If

                                If qpd.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is text. The OverrideUOMSetRef columns that
                                    ' follow are another ListID and FullName pair.
                                    .Parameters.AddWithValue("@UnitOfMeasure", qpd.UnitOfMeasure)
                                    sqlSelectString = sqlSelectString & ",UnitOfMeasure"
                                    sqlValuesString = sqlValuesString & ",@UnitOfMeasure"
                                End If

                                ' Each half of the OverrideUOMSetRef pair is optional and tested
                                ' on its own.
                                If qpd.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", qpd.OverrideUOMSetRef_ListID)
                                    sqlSelectString = sqlSelectString & ",OverrideUOMSetRef_ListID"
                                    sqlValuesString = sqlValuesString & ",@OverrideUOMSetRef_ListID"
                                End If

                                If qpd.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", qpd.OverrideUOMSetRef_FullName)
                                    sqlSelectString = sqlSelectString & ",OverrideUOMSetRef_FullName"
                                    sqlValuesString = sqlValuesString & ",@OverrideUOMSetRef_FullName"
                                End If

                                If qpd.Rate <> "" Then
                                    ' Rate and RatePercent are separate decimal columns, and both
                                    ' are written if both are present. Nothing here chooses
                                    ' between them.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(qpd.Rate, Globalization.CultureInfo.InvariantCulture))
                                    sqlSelectString = sqlSelectString & ",Rate"
                                    sqlValuesString = sqlValuesString & ",@Rate"
                                End If

                                If qpd.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(qpd.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    sqlSelectString = sqlSelectString & ",RatePercent"
                                    sqlValuesString = sqlValuesString & ",@RatePercent"
                                End If

                                If qpd.ClassRef_ListID <> "" Then
                                    ' The line's ClassRef pair is separate from the header's
                                    ' ClassRef columns and goes to estimatelineret.
                                    .Parameters.AddWithValue("@ClassRef_ListID", qpd.ClassRef_ListID)
                                    sqlSelectString = sqlSelectString & ",ClassRef_ListID"
                                    sqlValuesString = sqlValuesString & ",@ClassRef_ListID"
                                End If

                                If qpd.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", qpd.ClassRef_FullName)
                                    sqlSelectString = sqlSelectString & ",ClassRef_FullName"
                                    sqlValuesString = sqlValuesString & ",@ClassRef_FullName"
                                End If

                                If qpd.Amount <> "" Then
                                    ' Amount is stored as received and is not recomputed from
                                    ' Quantity and Rate. For example, Quantity 2, Rate 10.00 and
                                    ' Amount 19.00 store 19.00.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(qpd.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlSelectString = sqlSelectString & ",Amount"
                                    sqlValuesString = sqlValuesString & ",@Amount"
                                End If

                                If qpd.TaxAmount <> "" Then
                                    ' TaxAmount is parsed on its own with the invariant culture,
                                    ' like Amount.
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(qpd.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                    sqlSelectString = sqlSelectString & ",TaxAmount"
                                    sqlValuesString = sqlValuesString & ",@TaxAmount"
                                End If

                                If qpd.InvSiteRef_ListID <> "" Then
                                    ' The InvSite and InvSiteLoc pairs are four independent text
                                    ' columns, each written only when non-empty.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", qpd.InvSiteRef_ListID)
                                    sqlSelectString = sqlSelectString & ",InvSiteRef_ListID"
                                    sqlValuesString = sqlValuesString & ",@InvSiteRef_ListID"
                                End If

                                If qpd.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", qpd.InvSiteRef_FullName)
                                    sqlSelectString = sqlSelectString & ",InvSiteRef_FullName"
                                    sqlValuesString = sqlValuesString & ",@InvSiteRef_FullName"
                                End If

                                If qpd.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", qpd.InvSiteLocRef_ListID)
                                    sqlSelectString = sqlSelectString & ",InvSiteLocRef_ListID"
                                    sqlValuesString = sqlValuesString & ",@InvSiteLocRef_ListID"
                                End If

                                If qpd.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", qpd.InvSiteLocRef_FullName)
                                    sqlSelectString = sqlSelectString & ",InvSiteLocRef_FullName"
                                    sqlValuesString = sqlValuesString & ",@InvSiteLocRef_FullName"
                                End If

                                If qpd.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's SalesTaxCodeRef pair is written independently of
                                    ' the header's CustSalesTaxCodeRef columns.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", qpd.SalesTaxCodeRef_ListID)
                                    sqlSelectString = sqlSelectString & ",SalesTaxCodeRef_ListID"
                                    sqlValuesString = sqlValuesString & ",@SalesTaxCodeRef_ListID"
                                End If

                                If qpd.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", qpd.SalesTaxCodeRef_FullName)
                                    sqlSelectString = sqlSelectString & ",SalesTaxCodeRef_FullName"
                                    sqlValuesString = sqlValuesString & ",@SalesTaxCodeRef_FullName"
                                End If

                                If qpd.MarkupRate <> "" Then
                                    ' MarkupRate and MarkupRatePercent are decimals like Rate and
                                    ' RatePercent, and each is written independently.
                                    .Parameters.AddWithValue("@MarkupRate", Convert.ToDecimal(qpd.MarkupRate, Globalization.CultureInfo.InvariantCulture))
                                    sqlSelectString = sqlSelectString & ",MarkupRate"
                                    sqlValuesString = sqlValuesString & ",@MarkupRate"
                                End If

                                If qpd.MarkupRatePercent <> "" Then
                                    .Parameters.AddWithValue("@MarkupRatePercent", Convert.ToDecimal(qpd.MarkupRatePercent, Globalization.CultureInfo.InvariantCulture))
                                    sqlSelectString = sqlSelectString & ",MarkupRatePercent"
                                    sqlValuesString = sqlValuesString & ",@MarkupRatePercent"
                                End If

                                If qpd.Other1 <> "" Then
                                    ' Other1 and Other2 are stored as text as received.
                                    .Parameters.AddWithValue("@Other1", qpd.Other1)
                                    sqlSelectString = sqlSelectString & ",Other1"
                                    sqlValuesString = sqlValuesString & ",@Other1"
                                End If

                                If qpd.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", qpd.Other2)
                                    sqlSelectString = sqlSelectString & ",Other2"
                                    sqlValuesString = sqlValuesString & ",@Other2"
                                End If

                                If qpd.CustomField1 <> "" Then
                                    ' Line custom fields use the same column names as the
                                    ' header's, but they go to estimatelineret.
                                    .Parameters.AddWithValue("@CustomField1", qpd.CustomField1)
                                    sqlSelectString = sqlSelectString & ",CustomField1"
                                    sqlValuesString = sqlValuesString & ",@CustomField1"
                                End If

                                If qpd.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", qpd.CustomField2)
                                    sqlSelectString = sqlSelectString & ",CustomField2"
                                    sqlValuesString = sqlValuesString & ",@CustomField2"
                                End If

                                If qpd.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", qpd.CustomField3)
                                    sqlSelectString = sqlSelectString & ",CustomField3"
                                    sqlValuesString = sqlValuesString & ",@CustomField3"
                                End If

                                If qpd.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", qpd.CustomField4)
                                    sqlSelectString = sqlSelectString & ",CustomField4"
                                    sqlValuesString = sqlValuesString & ",@CustomField4"
                                End If

                                If qpd.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", qpd.CustomField5)
                                    sqlSelectString = sqlSelectString & ",CustomField5"
                                    sqlValuesString = sqlValuesString & ",@CustomField5"
                                End If

                                If qpd.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", qpd.CustomField6)
                                    sqlSelectString = sqlSelectString & ",CustomField6"
                                    sqlValuesString = sqlValuesString & ",@CustomField6"
                                End If

                                If qpd.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", qpd.CustomField7)
                                    sqlSelectString = sqlSelectString & ",CustomField7"
                                    sqlValuesString = sqlValuesString & ",@CustomField7"
                                End If

                                If qpd.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", qpd.CustomField8)
                                    sqlSelectString = sqlSelectString & ",CustomField8"
                                    sqlValuesString = sqlValuesString & ",@CustomField8"
                                End If

                                If qpd.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", qpd.CustomField9)
                                    sqlSelectString = sqlSelectString & ",CustomField9"
                                    sqlValuesString = sqlValuesString & ",@CustomField9"
                                End If

                                If qpd.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", qpd.CustomField10)
                                    sqlSelectString = sqlSelectString & ",CustomField10"
                                    sqlValuesString = sqlValuesString & ",@CustomField10"
                                End If

                                If qpd.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", qpd.CustomField11)
                                    sqlSelectString = sqlSelectString & ",CustomField11"
                                    sqlValuesString = sqlValuesString & ",@CustomField11"
                                End If

                                If qpd.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", qpd.CustomField12)
                                    sqlSelectString = sqlSelectString & ",CustomField12"
                                    sqlValuesString = sqlValuesString & ",@CustomField12"
                                End If

                                If qpd.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", qpd.CustomField13)
                                    sqlSelectString = sqlSelectString & ",CustomField13"
                                    sqlValuesString = sqlValuesString & ",@CustomField13"
                                End If

                                If qpd.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", qpd.CustomField14)
                                    sqlSelectString = sqlSelectString & ",CustomField14"
                                    sqlValuesString = sqlValuesString & ",@CustomField14"
                                End If

                                If qpd.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", qpd.CustomField15)
                                    sqlSelectString = sqlSelectString & ",CustomField15"
                                    sqlValuesString = sqlValuesString & ",@CustomField15"
                                End If

                                If qpd.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY and GroupPARENT_IDKEY are copied from the line
                                    ' object. A blank value leaves the column out of this INSERT.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", qpd.PARENT_IDKEY)
                                    sqlSelectString = sqlSelectString & ",PARENT_IDKEY"
                                    sqlValuesString = sqlValuesString & ",@PARENT_IDKEY"
                                End If

                                If qpd.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", qpd.GroupPARENT_IDKEY)
                                    sqlSelectString = sqlSelectString & ",GroupPARENT_IDKEY"
                                    sqlValuesString = sqlValuesString & ",@GroupPARENT_IDKEY"
                                End If

                                ' A SeqNum of 0 is sent as "0"; only -1 is left out.
                                If qpd.SeqNum <> -1 Then   'N/A for some record
                                    .Parameters.AddWithValue("@SeqNum", qpd.SeqNum.ToString)
                                    sqlSelectString = sqlSelectString & ",SeqNum"
                                    sqlValuesString = sqlValuesString & ",@SeqNum"
                                End If

                                ' The lists are joined the same way as in the header INSERT; the
                                ' order and count must match between them.
                                sSQLCmd = sSQLCmd & sqlSelectString.TrimStart(","c) & " ) VALUES ( " & sqlValuesString.TrimStart(","c) & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd

                            End With

                            ' One statement per line, inside this estimate's transaction.
                            commandMySQL.ExecuteNonQuery()

                            commandMySQL.Dispose()
                        Next
                        ' Reached only when every ungrouped line of this estimate was inserted
                        ' without an exception.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        RollbackMySQLTxn()
                        ' A failure ends the remaining lines of this estimate only. The next
                        ' estimate's lines are still written.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & qp.TxnID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)


                        ' The same empty key is passed as in the linked-transaction pass.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete follows the linked-transaction pattern: it is outside the Try,
                    ' has no transaction around it and has no cancel check.
                    DeleteChildRecordFromDB("estimatelineret", qp.TxnID)
                End If
            Next

            'Estimate Line Group Ret
            For Each qp In _estimateList
                ' This pass has to stay after the EstimateLineRet pass. That pass calls
                ' DeleteChildRecordFromDB on estimatelineret for the same TxnID, and the member
                ' lines written below also go into estimatelineret. If the order were swapped, the
                ' earlier delete would reach the rows written here.
                If qp.estimateLineGroupRetList.Count > 0 Then

                    ' Each estimate's groups and their member lines share one Try and one
                    ' transaction.
                    Try

                        ' A cancel here leaves the linked-transaction and line passes complete and
                        ' this pass partly written.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        'Delete all records before save
                        ExecMySQLTxnText("START TRANSACTION")
                        ' Only group rows are deleted here. Member lines in estimatelineret were
                        ' handled by the line pass's delete.
                        DeleteChildRecordFromDB("estimatelinegroupret", qp.TxnID)

                        ' The member lines below go to estimatelineret, which the line pass has
                        ' already cleared for this estimate.
                        RaiseEvent StatusEvent("Sending to database: " & "EstimateLineGroupRet")

                        ' Shared by the group rows and their member lines for this estimate, and
                        ' restarted at 0 for each estimate.
                        Dim rIndex As Long = 0

                        ' rTotal counts group rows plus all member lines. For example, group A
                        ' with 3 lines and group B with 1 line give 2 + 3 + 1 = 6. rIndex then
                        ' ends at 6 when every row succeeds.
                        Dim rTotal As Long = qp.estimateLineGroupRetList.Count
                        For Each qpg In qp.estimateLineGroupRetList
                            rTotal = rTotal + qpg.estimateLineRetList.Count
                        Next

                        ' Groups are written in list order, and each one is followed directly by
                        ' its own member lines.
                        For Each qpd In qp.estimateLineGroupRetList

                            ' rIndex advances once for the group row, and the member-line loop
                            ' adds one more per line.
                            rIndex = rIndex + 1

                            RaiseEvent RecordEvent(rIndex, rTotal)

                            sqlSelectString = ""
                            sqlValuesString = ""

                            sSQLCmd = "INSERT INTO estimatelinegroupret ( "

                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID is the only entry without a leading comma; keep it
                                ' first in both lists.
                                If qpd.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", qpd.TxnLineID)
                                    sqlSelectString = sqlSelectString & "TxnLineID"
                                    sqlValuesString = sqlValuesString & "@TxnLineID"
                                End If

                                If qpd.ItemGroupRef_ListID <> "" Then
                                    ' ItemGroupRef is a ListID and FullName pair, like ItemRef on
                                    ' the lines. Each half is optional.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", qpd.ItemGroupRef_ListID)
                                    sqlSelectString = sqlSelectString & ",ItemGroupRef_ListID"
                                    sqlValuesString = sqlValuesString & ",@ItemGroupRef_ListID"
                                End If

                                If qpd.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", qpd.ItemGroupRef_FullName)
                                    sqlSelectString = sqlSelectString & ",ItemGroupRef_FullName"
                                    sqlValuesString = sqlValuesString & ",@ItemGroupRef_FullName"
                                End If

                                If qpd.Desc <> "" Then
                                    ' Desc is stored as Description here too, for the same
                                    ' reserved-word reason as in the line pass.
                                    .Parameters.AddWithValue("@Description", qpd.Desc)
                                    sqlSelectString = sqlSelectString & ",Description"
                                    sqlValuesString = sqlValuesString & ",@Description"
                                End If

                                If qpd.Quantity <> "" Then
                                    ' The group Quantity is a decimal with invariant parsing, like
                                    ' line quantities.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(qpd.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sqlSelectString = sqlSelectString & ",Quantity"
                                    sqlValuesString = sqlValuesString & ",@Quantity"
                                End If

                                ' UnitOfMeasure on the group row is text, as on the lines.
                                If qpd.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", qpd.UnitOfMeasure)
                                    sqlSelectString = sqlSelectString & ",UnitOfMeasure"
                                    sqlValuesString = sqlValuesString & ",@UnitOfMeasure"
                                End If

                                If qpd.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", qpd.OverrideUOMSetRef_ListID)
                                    sqlSelectString = sqlSelectString & ",OverrideUOMSetRef_ListID"
                                    sqlValuesString = sqlValuesString & ",@OverrideUOMSetRef_ListID"
                                End If

                                If qpd.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", qpd.OverrideUOMSetRef_FullName)
                                    sqlSelectString = sqlSelectString & ",OverrideUOMSetRef_FullName"
                                    sqlValuesString = sqlValuesString & ",@OverrideUOMSetRef_FullName"
                                End If

                                If qpd.IsPrintItemsInGroup <> "" Then
                                    ' Same Boolean rule as the header: only "True" or "False" text
                                    ' is accepted, and anything else ends this estimate in the
                                    ' Catch.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(qpd.IsPrintItemsInGroup))
                                    sqlSelectString = sqlSelectString & ",IsPrintItemsInGroup"
                                    sqlValuesString = sqlValuesString & ",@IsPrintItemsInGroup"
                                End If

                                If qpd.TotalAmount <> "" Then
                                    ' The group TotalAmount is stored as received and is not
                                    ' checked against the member amounts. For example, member
                                    ' lines of 10.00 and 5.00 with a TotalAmount of 16.00 store
                                    ' 16.00.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(qpd.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    sqlSelectString = sqlSelectString & ",TotalAmount"
                                    sqlValuesString = sqlValuesString & ",@TotalAmount"
                                End If

                                If qpd.CustomField1 <> "" Then
                                    ' Group custom fields go to estimatelinegroupret, separate
                                    ' from the member lines' custom fields.
                                    .Parameters.AddWithValue("@CustomField1", qpd.CustomField1)
                                    sqlSelectString = sqlSelectString & ",CustomField1"
                                    sqlValuesString = sqlValuesString & ",@CustomField1"
                                End If

                                If qpd.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", qpd.CustomField2)
                                    sqlSelectString = sqlSelectString & ",CustomField2"
                                    sqlValuesString = sqlValuesString & ",@CustomField2"
                                End If

                                If qpd.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", qpd.CustomField3)
                                    sqlSelectString = sqlSelectString & ",CustomField3"
                                    sqlValuesString = sqlValuesString & ",@CustomField3"
                                End If

                                If qpd.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", qpd.CustomField4)
                                    sqlSelectString = sqlSelectString & ",CustomField4"
                                    sqlValuesString = sqlValuesString & ",@CustomField4"
                                End If

                                If qpd.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", qpd.CustomField5)
                                    sqlSelectString = sqlSelectString & ",CustomField5"
                                    sqlValuesString = sqlValuesString & ",@CustomField5"
                                End If

                                If qpd.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", qpd.CustomField6)
                                    sqlSelectString = sqlSelectString & ",CustomField6"
                                    sqlValuesString = sqlValuesString & ",@CustomField6"
                                End If

                                If qpd.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", qpd.CustomField7)
                                    sqlSelectString = sqlSelectString & ",CustomField7"
                                    sqlValuesString = sqlValuesString & ",@CustomField7"
                                End If

                                If qpd.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", qpd.CustomField8)
                                    sqlSelectString = sqlSelectString & ",CustomField8"
                                    sqlValuesString = sqlValuesString & ",@CustomField8"
                                End If

                                If qpd.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", qpd.CustomField9)
                                    sqlSelectString = sqlSelectString & ",CustomField9"
                                    sqlValuesString = sqlValuesString & ",@CustomField9"
                                End If

                                If qpd.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", qpd.CustomField10)
                                    sqlSelectString = sqlSelectString & ",CustomField10"
                                    sqlValuesString = sqlValuesString & ",@CustomField10"
                                End If

                                If qpd.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", qpd.CustomField11)
                                    sqlSelectString = sqlSelectString & ",CustomField11"
                                    sqlValuesString = sqlValuesString & ",@CustomField11"
                                End If

                                If qpd.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", qpd.CustomField12)
                                    sqlSelectString = sqlSelectString & ",CustomField12"
                                    sqlValuesString = sqlValuesString & ",@CustomField12"
                                End If

                                If qpd.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", qpd.CustomField13)
                                    sqlSelectString = sqlSelectString & ",CustomField13"
                                    sqlValuesString = sqlValuesString & ",@CustomField13"
                                End If

                                If qpd.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", qpd.CustomField14)
                                    sqlSelectString = sqlSelectString & ",CustomField14"
                                    sqlValuesString = sqlValuesString & ",@CustomField14"
                                End If

                                If qpd.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", qpd.CustomField15)
                                    sqlSelectString = sqlSelectString & ",CustomField15"
                                    sqlValuesString = sqlValuesString & ",@CustomField15"
                                End If

                                If qpd.PARENT_IDKEY <> "" Then
                                    ' The group row's PARENT_IDKEY and GroupPARENT_IDKEY are
                                    ' copied from the group object, and a blank value is left out.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", qpd.PARENT_IDKEY)
                                    sqlSelectString = sqlSelectString & ",PARENT_IDKEY"
                                    sqlValuesString = sqlValuesString & ",@PARENT_IDKEY"
                                End If

                                If qpd.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", qpd.GroupPARENT_IDKEY)
                                    sqlSelectString = sqlSelectString & ",GroupPARENT_IDKEY"
                                    sqlValuesString = sqlValuesString & ",@GroupPARENT_IDKEY"
                                End If

                                If qpd.SeqNum <> -1 Then  'N/A for some record
                                    .Parameters.AddWithValue("@SeqNum", qpd.SeqNum.ToString)
                                    sqlSelectString = sqlSelectString & ",SeqNum"
                                    sqlValuesString = sqlValuesString & ",@SeqNum"
                                End If

                                ' The lists are joined the same way as in the header INSERT.
                                sSQLCmd = sSQLCmd & sqlSelectString.TrimStart(","c) & " ) VALUES ( " & sqlValuesString.TrimStart(","c) & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd

                            End With

                            ' The group row is written before its member lines, so the member
                            ' lines never run without their group row having been inserted first.
                            commandMySQL.ExecuteNonQuery()

                            ' The group command is disposed before the member lines start, since
                            ' each member line creates its own command in the same field.
                            commandMySQL.Dispose()

                            'Line Item saved in "EstimateLineRet"
                            For Each qpl In qpd.estimateLineRetList
                                ' rIndex keeps counting from the group rows, so it advances once
                                ' per group and once per member line.
                                rIndex = rIndex + 1

                                ' In the example above, the third RecordEvent call reports 3 of 6
                                ' for the second member line of group A.
                                RaiseEvent RecordEvent(rIndex, rTotal)

                                sqlSelectString = ""
                                sqlValuesString = ""

                                ' Member lines are written to estimatelineret, the same table as
                                ' ungrouped lines. The group pass does not delete from that table.
                                sSQLCmd = "INSERT INTO estimatelineret ( "

                                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                                With commandMySQL
                                    .Parameters.Clear()

                                    ' Member lines follow the same column rules as ungrouped
                                    ' lines: TxnLineID first without a comma, empty fields left
                                    ' out, and -1 SeqNum omitted.
                                    If qpl.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", qpl.TxnLineID)
                                        sqlSelectString = sqlSelectString & "TxnLineID"
                                        sqlValuesString = sqlValuesString & "@TxnLineID"
                                    End If

                                    If qpl.ItemRef_ListID <> "" Then
                                        ' Member-line columns and their order match the ungrouped
                                        ' line INSERT, so estimatelineret receives the same shape
                                        ' of row from both passes.
                                        .Parameters.AddWithValue("@ItemRef_ListID", qpl.ItemRef_ListID)
                                        sqlSelectString = sqlSelectString & ",ItemRef_ListID"
                                        sqlValuesString = sqlValuesString & ",@ItemRef_ListID"
                                    End If

                                    If qpl.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", qpl.ItemRef_FullName)
                                        sqlSelectString = sqlSelectString & ",ItemRef_FullName"
                                        sqlValuesString = sqlValuesString & ",@ItemRef_FullName"
                                    End If

                                    If qpl.Desc <> "" Then
                                        ' Desc is written to the Description column, as in the
                                        ' line pass.
                                        .Parameters.AddWithValue("@Description", qpl.Desc)
                                        sqlSelectString = sqlSelectString & ",Description"
                                        sqlValuesString = sqlValuesString & ",@Description"
                                    End If

                                    If qpl.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(qpl.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        sqlSelectString = sqlSelectString & ",Quantity"
                                        sqlValuesString = sqlValuesString & ",@Quantity"
                                    End If

                                    If qpl.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", qpl.UnitOfMeasure)
                                        sqlSelectString = sqlSelectString & ",UnitOfMeasure"
                                        sqlValuesString = sqlValuesString & ",@UnitOfMeasure"
                                    End If

                                    If qpl.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", qpl.OverrideUOMSetRef_ListID)
                                        sqlSelectString = sqlSelectString & ",OverrideUOMSetRef_ListID"
                                        sqlValuesString = sqlValuesString & ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If qpl.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", qpl.OverrideUOMSetRef_FullName)
                                        sqlSelectString = sqlSelectString & ",OverrideUOMSetRef_FullName"
                                        sqlValuesString = sqlValuesString & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    ' Member Rate and RatePercent are separate decimals, as on
                                    ' ungrouped lines.
                                    If qpl.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(qpl.Rate, Globalization.CultureInfo.InvariantCulture))
                                        sqlSelectString = sqlSelectString & ",Rate"
                                        sqlValuesString = sqlValuesString & ",@Rate"
                                    End If

                                    If qpl.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(qpl.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                        sqlSelectString = sqlSelectString & ",RatePercent"
                                        sqlValuesString = sqlValuesString & ",@RatePercent"
                                    End If

                                    If qpl.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", qpl.ClassRef_ListID)
                                        sqlSelectString = sqlSelectString & ",ClassRef_ListID"
                                        sqlValuesString = sqlValuesString & ",@ClassRef_ListID"
                                    End If

                                    If qpl.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", qpl.ClassRef_FullName)
                                        sqlSelectString = sqlSelectString & ",ClassRef_FullName"
                                        sqlValuesString = sqlValuesString & ",@ClassRef_FullName"
                                    End If

                                    If qpl.Amount <> "" Then
                                        ' A member line's Amount is stored as received, like an
                                        ' ungrouped line's.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(qpl.Amount, Globalization.CultureInfo.InvariantCulture))
                                        sqlSelectString = sqlSelectString & ",Amount"
                                        sqlValuesString = sqlValuesString & ",@Amount"
                                    End If

                                    If qpl.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(qpl.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                        sqlSelectString = sqlSelectString & ",TaxAmount"
                                        sqlValuesString = sqlValuesString & ",@TaxAmount"
                                    End If

                                    If qpl.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", qpl.InvSiteRef_ListID)
                                        sqlSelectString = sqlSelectString & ",InvSiteRef_ListID"
                                        sqlValuesString = sqlValuesString & ",@InvSiteRef_ListID"
                                    End If

                                    If qpl.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", qpl.InvSiteRef_FullName)
                                        sqlSelectString = sqlSelectString & ",InvSiteRef_FullName"
                                        sqlValuesString = sqlValuesString & ",@InvSiteRef_FullName"
                                    End If

                                    If qpl.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", qpl.InvSiteLocRef_ListID)
                                        sqlSelectString = sqlSelectString & ",InvSiteLocRef_ListID"
                                        sqlValuesString = sqlValuesString & ",@InvSiteLocRef_ListID"
                                    End If

                                    If qpl.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", qpl.InvSiteLocRef_FullName)
                                        sqlSelectString = sqlSelectString & ",InvSiteLocRef_FullName"
                                        sqlValuesString = sqlValuesString & ",@InvSiteLocRef_FullName"
                                    End If

                                    If qpl.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", qpl.SalesTaxCodeRef_ListID)
                                        sqlSelectString = sqlSelectString & ",SalesTaxCodeRef_ListID"
                                        sqlValuesString = sqlValuesString & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If qpl.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", qpl.SalesTaxCodeRef_FullName)
                                        sqlSelectString = sqlSelectString & ",SalesTaxCodeRef_FullName"
                                        sqlValuesString = sqlValuesString & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If qpl.MarkupRate <> "" Then
                                        .Parameters.AddWithValue("@MarkupRate", Convert.ToDecimal(qpl.MarkupRate, Globalization.CultureInfo.InvariantCulture))
                                        sqlSelectString = sqlSelectString & ",MarkupRate"
                                        sqlValuesString = sqlValuesString & ",@MarkupRate"
                                    End If

                                    If qpl.MarkupRatePercent <> "" Then
                                        .Parameters.AddWithValue("@MarkupRatePercent", Convert.ToDecimal(qpl.MarkupRatePercent, Globalization.CultureInfo.InvariantCulture))
                                        sqlSelectString = sqlSelectString & ",MarkupRatePercent"
                                        sqlValuesString = sqlValuesString & ",@MarkupRatePercent"
                                    End If

                                    If qpl.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", qpl.Other1)
                                        sqlSelectString = sqlSelectString & ",Other1"
                                        sqlValuesString = sqlValuesString & ",@Other1"
                                    End If

                                    If qpl.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", qpl.Other2)
                                        sqlSelectString = sqlSelectString & ",Other2"
                                        sqlValuesString = sqlValuesString & ",@Other2"
                                    End If

                                    ' Member-line custom fields fill the same CustomField columns
                                    ' of estimatelineret as ungrouped lines.
                                    If qpl.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", qpl.CustomField1)
                                        sqlSelectString = sqlSelectString & ",CustomField1"
                                        sqlValuesString = sqlValuesString & ",@CustomField1"
                                    End If

                                    If qpl.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", qpl.CustomField2)
                                        sqlSelectString = sqlSelectString & ",CustomField2"
                                        sqlValuesString = sqlValuesString & ",@CustomField2"
                                    End If

                                    If qpl.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", qpl.CustomField3)
                                        sqlSelectString = sqlSelectString & ",CustomField3"
                                        sqlValuesString = sqlValuesString & ",@CustomField3"
                                    End If

                                    If qpl.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", qpl.CustomField4)
                                        sqlSelectString = sqlSelectString & ",CustomField4"
                                        sqlValuesString = sqlValuesString & ",@CustomField4"
                                    End If

                                    If qpl.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", qpl.CustomField5)
                                        sqlSelectString = sqlSelectString & ",CustomField5"
                                        sqlValuesString = sqlValuesString & ",@CustomField5"
                                    End If

                                    If qpl.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", qpl.CustomField6)
                                        sqlSelectString = sqlSelectString & ",CustomField6"
                                        sqlValuesString = sqlValuesString & ",@CustomField6"
                                    End If

                                    If qpl.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", qpl.CustomField7)
                                        sqlSelectString = sqlSelectString & ",CustomField7"
                                        sqlValuesString = sqlValuesString & ",@CustomField7"
                                    End If

                                    If qpl.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", qpl.CustomField8)
                                        sqlSelectString = sqlSelectString & ",CustomField8"
                                        sqlValuesString = sqlValuesString & ",@CustomField8"
                                    End If

                                    If qpl.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", qpl.CustomField9)
                                        sqlSelectString = sqlSelectString & ",CustomField9"
                                        sqlValuesString = sqlValuesString & ",@CustomField9"
                                    End If

                                    If qpl.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", qpl.CustomField10)
                                        sqlSelectString = sqlSelectString & ",CustomField10"
                                        sqlValuesString = sqlValuesString & ",@CustomField10"
                                    End If

                                    If qpl.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", qpl.CustomField11)
                                        sqlSelectString = sqlSelectString & ",CustomField11"
                                        sqlValuesString = sqlValuesString & ",@CustomField11"
                                    End If

                                    If qpl.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", qpl.CustomField12)
                                        sqlSelectString = sqlSelectString & ",CustomField12"
                                        sqlValuesString = sqlValuesString & ",@CustomField12"
                                    End If

                                    If qpl.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", qpl.CustomField13)
                                        sqlSelectString = sqlSelectString & ",CustomField13"
                                        sqlValuesString = sqlValuesString & ",@CustomField13"
                                    End If

                                    If qpl.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", qpl.CustomField14)
                                        sqlSelectString = sqlSelectString & ",CustomField14"
                                        sqlValuesString = sqlValuesString & ",@CustomField14"
                                    End If

                                    If qpl.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", qpl.CustomField15)
                                        sqlSelectString = sqlSelectString & ",CustomField15"
                                        sqlValuesString = sqlValuesString & ",@CustomField15"
                                    End If

                                    If qpl.PARENT_IDKEY <> "" Then
                                        ' A member line's PARENT_IDKEY and GroupPARENT_IDKEY come
                                        ' from the line object. Nothing here copies them from the
                                        ' group row.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", qpl.PARENT_IDKEY)
                                        sqlSelectString = sqlSelectString & ",PARENT_IDKEY"
                                        sqlValuesString = sqlValuesString & ",@PARENT_IDKEY"
                                    End If

                                    If qpl.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", qpl.GroupPARENT_IDKEY)
                                        sqlSelectString = sqlSelectString & ",GroupPARENT_IDKEY"
                                        sqlValuesString = sqlValuesString & ",@GroupPARENT_IDKEY"
                                    End If

                                    ' Same -1 marker as in the other passes; the value is sent as
                                    ' its string form.
                                    If qpl.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", qpl.SeqNum.ToString)
                                        sqlSelectString = sqlSelectString & ",SeqNum"
                                        sqlValuesString = sqlValuesString & ",@SeqNum"
                                    End If

                                    ' Each member line is inserted right after its group row, so a
                                    ' failure here still leaves the group row and any earlier
                                    ' member lines in place.
                                    sSQLCmd = sSQLCmd & sqlSelectString.TrimStart(","c) & " ) VALUES ( " & sqlValuesString.TrimStart(","c) & " )"

                                    ' The member line uses the same connection as its group row.
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sSQLCmd

                                End With

                                ' Each member line runs as its own statement. A failure jumps
                                ' straight to the Catch and skips the Dispose below and the
                                ' COMMIT.
                                commandMySQL.ExecuteNonQuery()

                                commandMySQL.Dispose()
                            Next
                        Next
                        ' COMMIT is reached only after every group and every member line of this
                        ' estimate ran without an exception.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        RollbackMySQLTxn()
                        ' The group loop and its member-line loop share this one Try. A failure in
                        ' any member line also ends the remaining groups of this estimate; the
                        ' pass then moves on to the next estimate.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & qp.TxnID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)


                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' With no groups, only estimatelinegroupret is cleared for this estimate. As
                    ' in the other passes, this delete is outside the Try and has no cancel check.
                    DeleteChildRecordFromDB("estimatelinegroupret", qp.TxnID)
                End If
            Next
        End If

    End Sub

#End Region
End Class
