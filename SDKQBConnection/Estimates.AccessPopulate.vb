Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Partial Public Class Estimates
#Region "Access"
    ''' <summary>
    ''' Writes each estimate into the Access estimate table. A row whose TxnID already exists is
    ''' updated, otherwise one is inserted. When sub-tables are enabled, the linked transactions,
    ''' lines and line groups are then rewritten for each estimate. Errors are logged per record,
    ''' and cancellation is honoured between records.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _estimateList As List(Of Estimate))
        ' query holds only the existence lookup. SQLStmt is rebuilt for each update and each
        ' insert, and it is the text the Catch blocks log.
        Dim query As String = ""
        Dim SQLStmt As String = ""
        ' On inserts, StmtItemLine collects column names and ValueItemLine the matching
        ' placeholders. The two grow in step, one entry per non-empty field, and are cleared
        ' before every insert.
        Dim StmtItemLine As String = ""
        Dim ValueItemLine As String = ""
        ' _id holds the COUNT(*) result. It is declared once, outside the loop, so it keeps its
        ' value from one estimate to the next and changes only when the lookup below runs.
        Dim _id As Object = 0

        ' Each estimate is written inside its own Try, so a failure in one record is logged and
        ' skipped and does not end the loop.
        For Each dataRecord As Estimate In _estimateList
            Try
                ' Cancellation is checked before each estimate. Exit Sub leaves the whole method,
                ' so no child table phase runs after a cancel. Rows already written stay in the
                ' database.
                If gCancel = True Then
                    ' CancelEvent is raised before leaving, so listeners learn that the run
                    ' stopped early. gCancel itself is not reset here.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The counter is raised before the write, so it counts attempts, including records
                ' that then fail, and drives the progress event below.
                gRecordSent += 1
                ' Cleared so that, if this estimate fails before any text is built, the Catch does
                ' not log the previous estimate's statement.
                SQLStmt = ""

                ' StatusEvent carries a fixed label and RecordEvent gives the position. Both fire
                ' once per estimate, before the database is touched.
                RaiseEvent StatusEvent("Sending to database: Estimate")
                ' Example: if gRecordSent was 4 before this estimate, the event reports 5 against
                ' gtotalRecord.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)


                ' The existence lookup runs only when user data is supported, no append mode is
                ' set or a refresh is writing. If all three flags stay fixed for the run and the lookup
                ' is skipped, _id keeps its starting 0 and every estimate takes the insert branch.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The placeholder is named @TxnID, but OleDb matches parameters by position.
                    ' With a single parameter, the order cannot go wrong.
                    query = "SELECT COUNT(*) FROM estimate WHERE TxnID = @TxnID"
                    ' commandAccess and oConnAccess are not declared in this method. The same
                    ' command field is reassigned for the lookup, for the update or insert, and
                    ' for every child row.
                    commandAccess = New OleDbCommand(query, oConnAccess)
                    ' A null TxnID is passed as an empty string so the parameter always carries a
                    ' value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(dataRecord.TxnID, ""))
                    ' ExecuteScalar returns the first column of the first row, here the number of
                    ' stored rows with this TxnID. That is 0 for a new estimate and 1 when it is
                    ' stored once. It can be more, in which case the UPDATE below changes every
                    ' matching row.
                    _id = commandAccess.ExecuteScalar
                    ' Disposed at once, because only the count is needed. The next statement gets
                    ' a new command.
                    commandAccess.Dispose()
                End If


                ' COUNT(*) comes back as an Object. Option Strict Off lets this compare
                ' late-bound, and any count above zero sends the record down the update path.
                If _id > 0 Then
                    ' Only non-empty fields are written, so an empty string leaves the stored
                    ' column as it was. Example: with only TimeCreated and TxnID set, the text
                    ' becomes "UPDATE estimate Set TimeCreated=@TimeCreated,LSData=@LSData WHERE
                    ' TxnID=@TxnID" and the parameters are bound in that same order.
                    SQLStmt = "UPDATE estimate Set "

                    ' A fresh command with no connection yet. The parameters are added first and
                    ' the connection and text are set afterwards, which works because nothing runs
                    ' until ExecuteNonQuery.
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        ' OleDb binds these parameters by position, not by name, so each
                        ' AddWithValue must stay paired with the text it appends and in the same
                        ' order. Moving one block, or adding a parameter without its placeholder,
                        ' shifts every later value into the wrong column.
                        .Parameters.Clear()

                        ' This column opens the SET list without a comma, and every later column
                        ' adds its own. This block has to stay first in the list.
                        If dataRecord.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws, and the whole estimate is skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dataRecord.TimeCreated))
                            ' Example: with TimeCreated set, the text starts "UPDATE estimate Set
                            ' TimeCreated=@TimeCreated". When it is empty, the next column
                            ' appended begins with a comma, which the Replace further down strips.
                            SQLStmt = SQLStmt & "TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified, TxnDate and DueDate use the same culture-dependent
                        ' Convert.ToDateTime as TimeCreated. The same date text can therefore
                        ' parse differently, or fail, on machines with different regional
                        ' settings.
                        If dataRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dataRecord.TimeModified))
                            SQLStmt = SQLStmt & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is bound as text, exactly as held in the record.
                        If dataRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dataRecord.EditSequence)
                            SQLStmt = SQLStmt & ",EditSequence=@EditSequence"
                        End If
                        If dataRecord.TxnNumber <> "" Then
                            ' Integer.Parse throws on text that is not a whole number, such as
                            ' "12.5", and on values outside the Int32 range, such as "2147483648".
                            ' Either exception sends the record to the catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dataRecord.TxnNumber))
                            SQLStmt = SQLStmt & ",TxnNumber=@TxnNumber"
                        End If
                        ' Each reference is stored as two independent columns. If only FullName is
                        ' set, only that column is written and the stored ListID keeps its old
                        ' value, so the pair can end up holding values from different updates.
                        If dataRecord.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", dataRecord.CustomerRef_ListID)
                            SQLStmt = SQLStmt & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If dataRecord.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dataRecord.CustomerRef_FullName)
                            SQLStmt = SQLStmt & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If dataRecord.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", dataRecord.ClassRef_ListID)
                            SQLStmt = SQLStmt & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If dataRecord.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", dataRecord.ClassRef_FullName)
                            SQLStmt = SQLStmt & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If dataRecord.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", dataRecord.TemplateRef_ListID)
                            SQLStmt = SQLStmt & ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If
                        If dataRecord.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", dataRecord.TemplateRef_FullName)
                            SQLStmt = SQLStmt & ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If
                        If dataRecord.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dataRecord.TxnDate))
                            SQLStmt = SQLStmt & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is bound as a string. Unlike TxnNumber it is not parsed, so
                        ' this code accepts any text for it.
                        If dataRecord.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dataRecord.RefNumber)
                            SQLStmt = SQLStmt & ",RefNumber=@RefNumber"
                        End If
                        ' The bill-to address spans ten columns: Addr1 to Addr5, City, State,
                        ' PostalCode, Country and Note. Each is set only from its own field.
                        If dataRecord.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", dataRecord.BillAddress_Addr1)
                            SQLStmt = SQLStmt & ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If
                        If dataRecord.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", dataRecord.BillAddress_Addr2)
                            SQLStmt = SQLStmt & ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If
                        If dataRecord.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", dataRecord.BillAddress_Addr3)
                            SQLStmt = SQLStmt & ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If
                        If dataRecord.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", dataRecord.BillAddress_Addr4)
                            SQLStmt = SQLStmt & ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If
                        If dataRecord.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", dataRecord.BillAddress_Addr5)
                            SQLStmt = SQLStmt & ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If
                        If dataRecord.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", dataRecord.BillAddress_City)
                            SQLStmt = SQLStmt & ",BillAddress_City=@BillAddress_City"
                        End If
                        If dataRecord.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", dataRecord.BillAddress_State)
                            SQLStmt = SQLStmt & ",BillAddress_State=@BillAddress_State"
                        End If
                        If dataRecord.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", dataRecord.BillAddress_PostalCode)
                            SQLStmt = SQLStmt & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If
                        If dataRecord.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", dataRecord.BillAddress_Country)
                            SQLStmt = SQLStmt & ",BillAddress_Country=@BillAddress_Country"
                        End If
                        If dataRecord.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", dataRecord.BillAddress_Note)
                            SQLStmt = SQLStmt & ",BillAddress_Note=@BillAddress_Note"
                        End If
                        ' The ship-to address mirrors the bill-to columns one for one, with the
                        ' same skip-when-empty rule.
                        If dataRecord.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", dataRecord.ShipAddress_Addr1)
                            SQLStmt = SQLStmt & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If
                        If dataRecord.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", dataRecord.ShipAddress_Addr2)
                            SQLStmt = SQLStmt & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If
                        If dataRecord.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", dataRecord.ShipAddress_Addr3)
                            SQLStmt = SQLStmt & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If
                        If dataRecord.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", dataRecord.ShipAddress_Addr4)
                            SQLStmt = SQLStmt & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If
                        If dataRecord.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", dataRecord.ShipAddress_Addr5)
                            SQLStmt = SQLStmt & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If
                        If dataRecord.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", dataRecord.ShipAddress_City)
                            SQLStmt = SQLStmt & ",ShipAddress_City=@ShipAddress_City"
                        End If
                        If dataRecord.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", dataRecord.ShipAddress_State)
                            SQLStmt = SQLStmt & ",ShipAddress_State=@ShipAddress_State"
                        End If
                        If dataRecord.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", dataRecord.ShipAddress_PostalCode)
                            SQLStmt = SQLStmt & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If
                        If dataRecord.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", dataRecord.ShipAddress_Country)
                            SQLStmt = SQLStmt & ",ShipAddress_Country=@ShipAddress_Country"
                        End If
                        If dataRecord.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", dataRecord.ShipAddress_Note)
                            SQLStmt = SQLStmt & ",ShipAddress_Note=@ShipAddress_Note"
                        End If
                        If dataRecord.IsActive <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case. Other text, such as "1", throws a FormatException and
                            ' the estimate is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(dataRecord.IsActive))
                            SQLStmt = SQLStmt & ",IsActive=@IsActive"
                        End If
                        ' PONumber, the Terms reference and FOB are plain text parameters with no
                        ' conversion.
                        If dataRecord.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", dataRecord.PONumber)
                            SQLStmt = SQLStmt & ",PONumber=@PONumber"
                        End If
                        If dataRecord.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", dataRecord.TermsRef_ListID)
                            SQLStmt = SQLStmt & ",TermsRef_ListID=@TermsRef_ListID"
                        End If
                        If dataRecord.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", dataRecord.TermsRef_FullName)
                            SQLStmt = SQLStmt & ",TermsRef_FullName=@TermsRef_FullName"
                        End If
                        If dataRecord.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(dataRecord.DueDate))
                            SQLStmt = SQLStmt & ",DueDate=@DueDate"
                        End If
                        ' The sales rep reference follows the same two-column pattern as the
                        ' customer and class references.
                        If dataRecord.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", dataRecord.SalesRepRef_ListID)
                            SQLStmt = SQLStmt & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If
                        If dataRecord.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", dataRecord.SalesRepRef_FullName)
                            SQLStmt = SQLStmt & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If
                        If dataRecord.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", dataRecord.FOB)
                            SQLStmt = SQLStmt & ",FOB=@FOB"
                        End If
                        If dataRecord.Subtotal <> "" Then
                            ' Convert.ToDecimal uses the invariant culture's decimal separator. Text
                            ' that does not parse throws and skips the record.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(dataRecord.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            SQLStmt = SQLStmt & ",Subtotal=@Subtotal"
                        End If
                        ' The item sales tax reference is stored as its ListID and FullName
                        ' columns. The tax figures that follow are decimals.
                        If dataRecord.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", dataRecord.ItemSalesTaxRef_ListID)
                            SQLStmt = SQLStmt & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If
                        If dataRecord.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", dataRecord.ItemSalesTaxRef_FullName)
                            SQLStmt = SQLStmt & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If
                        ' SalesTaxPercentage and SalesTaxTotal are parsed the same invariant way
                        ' as Subtotal. Example: "7.25" gives 7.25 on any machine, unlike the date
                        ' fields, which follow the machine's culture.
                        If dataRecord.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(dataRecord.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            SQLStmt = SQLStmt & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        If dataRecord.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(dataRecord.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            SQLStmt = SQLStmt & ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        ' TotalAmount is also parsed with the invariant culture, so every money
                        ' column in this statement reads the period as the decimal point.
                        If dataRecord.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dataRecord.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            SQLStmt = SQLStmt & ",TotalAmount=@TotalAmount"
                        End If
                        ' The currency reference, the exchange rate and the home-currency total
                        ' are each written only when present.
                        If dataRecord.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dataRecord.CurrencyRef_ListID)
                            SQLStmt = SQLStmt & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If dataRecord.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dataRecord.CurrencyRef_FullName)
                            SQLStmt = SQLStmt & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate and TotalAmountInHomeCurrency are decimals as well. For
                        ' example, the text "1.3" becomes 1.3.
                        If dataRecord.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dataRecord.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            SQLStmt = SQLStmt & ",ExchangeRate=@ExchangeRate"
                        End If
                        If dataRecord.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dataRecord.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            SQLStmt = SQLStmt & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If dataRecord.Memo <> "" Then
                            ' The parameter is named @FooMemo, not after the column. With
                            ' positional binding, only its place in the collection counts.
                            .Parameters.AddWithValue("@FooMemo", dataRecord.Memo)
                            ' Memo is a reserved word in Access SQL, so the column name is
                            ' bracketed.
                            SQLStmt = SQLStmt & ",[Memo]=@FooMemo"
                        End If
                        ' The customer message reference follows the same two-column pattern.
                        If dataRecord.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", dataRecord.CustomerMsgRef_ListID)
                            SQLStmt = SQLStmt & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If
                        If dataRecord.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", dataRecord.CustomerMsgRef_FullName)
                            SQLStmt = SQLStmt & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If
                        ' IsToBeEmailed and IsTaxIncluded go through Convert.ToBoolean like
                        ' IsActive, so only "True" or "False" text is accepted.
                        If dataRecord.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(dataRecord.IsToBeEmailed))
                            SQLStmt = SQLStmt & ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If dataRecord.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(dataRecord.IsTaxIncluded))
                            SQLStmt = SQLStmt & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' ExternalGUID is bound as text and is not converted to a Guid, so this
                        ' code does not check its format.
                        If dataRecord.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dataRecord.ExternalGUID)
                            SQLStmt = SQLStmt & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' The customer sales tax code reference is stored as two columns, like the
                        ' other references.
                        If dataRecord.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", dataRecord.CustSalesTaxCodeRef_ListID)
                            SQLStmt = SQLStmt & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If
                        If dataRecord.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", dataRecord.CustSalesTaxCodeRef_FullName)
                            SQLStmt = SQLStmt & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If
                        ' Other is free text bound as a string.
                        If dataRecord.Other <> "" Then
                            .Parameters.AddWithValue("@Other", dataRecord.Other)
                            SQLStmt = SQLStmt & ",Other=@Other"
                        End If
                        ' Custom fields 1 to 15 each map to a column of the same name and are
                        ' written only when non-empty.
                        If dataRecord.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", dataRecord.CustomField1)
                            SQLStmt = SQLStmt & ",CustomField1=@CustomField1"
                        End If
                        If dataRecord.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", dataRecord.CustomField2)
                            SQLStmt = SQLStmt & ",CustomField2=@CustomField2"
                        End If
                        If dataRecord.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", dataRecord.CustomField3)
                            SQLStmt = SQLStmt & ",CustomField3=@CustomField3"
                        End If
                        If dataRecord.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", dataRecord.CustomField4)
                            SQLStmt = SQLStmt & ",CustomField4=@CustomField4"
                        End If
                        If dataRecord.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", dataRecord.CustomField5)
                            SQLStmt = SQLStmt & ",CustomField5=@CustomField5"
                        End If
                        If dataRecord.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", dataRecord.CustomField6)
                            SQLStmt = SQLStmt & ",CustomField6=@CustomField6"
                        End If
                        If dataRecord.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", dataRecord.CustomField7)
                            SQLStmt = SQLStmt & ",CustomField7=@CustomField7"
                        End If
                        If dataRecord.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", dataRecord.CustomField8)
                            SQLStmt = SQLStmt & ",CustomField8=@CustomField8"
                        End If
                        If dataRecord.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", dataRecord.CustomField9)
                            SQLStmt = SQLStmt & ",CustomField9=@CustomField9"
                        End If
                        If dataRecord.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", dataRecord.CustomField10)
                            SQLStmt = SQLStmt & ",CustomField10=@CustomField10"
                        End If
                        If dataRecord.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", dataRecord.CustomField11)
                            SQLStmt = SQLStmt & ",CustomField11=@CustomField11"
                        End If
                        If dataRecord.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", dataRecord.CustomField12)
                            SQLStmt = SQLStmt & ",CustomField12=@CustomField12"
                        End If
                        If dataRecord.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", dataRecord.CustomField13)
                            SQLStmt = SQLStmt & ",CustomField13=@CustomField13"
                        End If
                        If dataRecord.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", dataRecord.CustomField14)
                            SQLStmt = SQLStmt & ",CustomField14=@CustomField14"
                        End If
                        If dataRecord.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", dataRecord.CustomField15)
                            SQLStmt = SQLStmt & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is written on every update, whatever the record holds, so each
                        ' update resets it to an empty string.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is always appended, so the SET list is never empty, even for an
                        ' estimate with no other field set. There is always at least one column
                        ' before the WHERE clause.
                        SQLStmt = SQLStmt & ",LSData=@LSData"
                        ' Example: with TimeCreated empty and only EditSequence set, the text is
                        ' "UPDATE estimate Set ,EditSequence=@EditSequence,LSData=@LSData". The
                        ' Replace turns it into "UPDATE estimate Set
                        ' EditSequence=@EditSequence,LSData=@LSData". The parameters need no
                        ' change, because the comma was only text.
                        SQLStmt = SQLStmt.Replace("UPDATE estimate Set ,", "UPDATE estimate Set ")

                        ' UserData is added after the Replace. LSData always comes before it, so
                        ' its leading comma is never the first character of the SET list.
                        If dataRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dataRecord.UserData)
                            SQLStmt = SQLStmt & ",UserData=@UserData"
                        End If
                        ' TxnID is added last because its placeholder is in the WHERE clause at
                        ' the very end of the text. With positional binding, its value must be the
                        ' last parameter in the collection.
                        .Parameters.AddWithValue("@TxnID", If(dataRecord.TxnID, ""))
                        ' Example: TxnID "ABC-1" updates the rows whose TxnID is "ABC-1". A
                        ' Nothing TxnID becomes "" through If(), which matches only rows stored
                        ' with an empty TxnID.
                        SQLStmt = SQLStmt & " WHERE TxnID=@TxnID"

                        ' The shared oConnAccess is used as it is. This method neither opens nor
                        ' closes it, so it must already be open when AccessPopulate is called.
                        .Connection = oConnAccess
                        .CommandType = System.Data.CommandType.Text

                        .CommandText = SQLStmt
                    End With

                    ' If the statement fails, the exception skips the counter below, so
                    ' gRowsUpdated counts only successful updates. The Catch disposes the command.
                    commandAccess.ExecuteNonQuery()

                    commandAccess.Dispose()

                    ' Raised only after the update succeeds.
                    gRowsUpdated += 1
                Else
                    ' Insert path, used when the lookup found no row or did not run. Only
                    ' non-empty fields become columns.
                    StmtItemLine = ""
                    ValueItemLine = ""
                    ' The column list and the value list are joined only after every field has
                    ' been checked, where SQLStmt is assembled further down.
                    SQLStmt = "INSERT INTO estimate ( "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' TxnID opens both the column list and the value list without a comma, and
                        ' every later field adds its own. This block has to stay first.
                        If dataRecord.TxnID <> "" Then
                            ' In VB a Nothing string compares equal to "", so a Nothing TxnID also
                            ' skips this block. In that case no TxnID column is written for the
                            ' new row.
                            .Parameters.AddWithValue("@TxnID", dataRecord.TxnID)
                            StmtItemLine = StmtItemLine & "TxnID"
                            ValueItemLine = ValueItemLine & "@TxnID"
                        End If
                        ' If TxnID was empty, StmtItemLine now starts with ",TimeCreated" and
                        ' ValueItemLine with ",@TimeCreated". TrimStart removes both leading
                        ' commas when the statement is assembled.
                        If dataRecord.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dataRecord.TimeCreated))
                            StmtItemLine = StmtItemLine & ",TimeCreated"
                            ValueItemLine = ValueItemLine & ",@TimeCreated"
                        End If
                        If dataRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dataRecord.TimeModified))
                            StmtItemLine = StmtItemLine & ",TimeModified"
                            ValueItemLine = ValueItemLine & ",@TimeModified"
                        End If
                        If dataRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dataRecord.EditSequence)
                            StmtItemLine = StmtItemLine & ",EditSequence"
                            ValueItemLine = ValueItemLine & ",@EditSequence"
                        End If
                        If dataRecord.TxnNumber <> "" Then
                            ' TxnNumber goes through Integer.Parse as on the update path, so text
                            ' that fails there fails here as well.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dataRecord.TxnNumber))
                            StmtItemLine = StmtItemLine & ",TxnNumber"
                            ValueItemLine = ValueItemLine & ",@TxnNumber"
                        End If
                        If dataRecord.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", dataRecord.CustomerRef_ListID)
                            StmtItemLine = StmtItemLine & ",CustomerRef_ListID"
                            ValueItemLine = ValueItemLine & ",@CustomerRef_ListID"
                        End If
                        If dataRecord.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dataRecord.CustomerRef_FullName)
                            StmtItemLine = StmtItemLine & ",CustomerRef_FullName"
                            ValueItemLine = ValueItemLine & ",@CustomerRef_FullName"
                        End If
                        If dataRecord.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", dataRecord.ClassRef_ListID)
                            StmtItemLine = StmtItemLine & ",ClassRef_ListID"
                            ValueItemLine = ValueItemLine & ",@ClassRef_ListID"
                        End If
                        If dataRecord.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", dataRecord.ClassRef_FullName)
                            StmtItemLine = StmtItemLine & ",ClassRef_FullName"
                            ValueItemLine = ValueItemLine & ",@ClassRef_FullName"
                        End If
                        If dataRecord.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", dataRecord.TemplateRef_ListID)
                            StmtItemLine = StmtItemLine & ",TemplateRef_ListID"
                            ValueItemLine = ValueItemLine & ",@TemplateRef_ListID"
                        End If
                        If dataRecord.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", dataRecord.TemplateRef_FullName)
                            StmtItemLine = StmtItemLine & ",TemplateRef_FullName"
                            ValueItemLine = ValueItemLine & ",@TemplateRef_FullName"
                        End If
                        If dataRecord.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dataRecord.TxnDate))
                            StmtItemLine = StmtItemLine & ",TxnDate"
                            ValueItemLine = ValueItemLine & ",@TxnDate"
                        End If
                        If dataRecord.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dataRecord.RefNumber)
                            StmtItemLine = StmtItemLine & ",RefNumber"
                            ValueItemLine = ValueItemLine & ",@RefNumber"
                        End If
                        If dataRecord.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", dataRecord.BillAddress_Addr1)
                            StmtItemLine = StmtItemLine & ",BillAddress_Addr1"
                            ValueItemLine = ValueItemLine & ",@BillAddress_Addr1"
                        End If
                        If dataRecord.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", dataRecord.BillAddress_Addr2)
                            StmtItemLine = StmtItemLine & ",BillAddress_Addr2"
                            ValueItemLine = ValueItemLine & ",@BillAddress_Addr2"
                        End If
                        If dataRecord.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", dataRecord.BillAddress_Addr3)
                            StmtItemLine = StmtItemLine & ",BillAddress_Addr3"
                            ValueItemLine = ValueItemLine & ",@BillAddress_Addr3"
                        End If
                        If dataRecord.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", dataRecord.BillAddress_Addr4)
                            StmtItemLine = StmtItemLine & ",BillAddress_Addr4"
                            ValueItemLine = ValueItemLine & ",@BillAddress_Addr4"
                        End If
                        If dataRecord.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", dataRecord.BillAddress_Addr5)
                            StmtItemLine = StmtItemLine & ",BillAddress_Addr5"
                            ValueItemLine = ValueItemLine & ",@BillAddress_Addr5"
                        End If
                        If dataRecord.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", dataRecord.BillAddress_City)
                            StmtItemLine = StmtItemLine & ",BillAddress_City"
                            ValueItemLine = ValueItemLine & ",@BillAddress_City"
                        End If
                        If dataRecord.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", dataRecord.BillAddress_State)
                            StmtItemLine = StmtItemLine & ",BillAddress_State"
                            ValueItemLine = ValueItemLine & ",@BillAddress_State"
                        End If
                        ' PostalCode is passed as a string, so this code does not turn a code such
                        ' as "01234" into a number.
                        If dataRecord.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", dataRecord.BillAddress_PostalCode)
                            StmtItemLine = StmtItemLine & ",BillAddress_PostalCode"
                            ValueItemLine = ValueItemLine & ",@BillAddress_PostalCode"
                        End If
                        If dataRecord.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", dataRecord.BillAddress_Country)
                            StmtItemLine = StmtItemLine & ",BillAddress_Country"
                            ValueItemLine = ValueItemLine & ",@BillAddress_Country"
                        End If
                        If dataRecord.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", dataRecord.BillAddress_Note)
                            StmtItemLine = StmtItemLine & ",BillAddress_Note"
                            ValueItemLine = ValueItemLine & ",@BillAddress_Note"
                        End If
                        If dataRecord.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", dataRecord.ShipAddress_Addr1)
                            StmtItemLine = StmtItemLine & ",ShipAddress_Addr1"
                            ValueItemLine = ValueItemLine & ",@ShipAddress_Addr1"
                        End If
                        If dataRecord.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", dataRecord.ShipAddress_Addr2)
                            StmtItemLine = StmtItemLine & ",ShipAddress_Addr2"
                            ValueItemLine = ValueItemLine & ",@ShipAddress_Addr2"
                        End If
                        If dataRecord.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", dataRecord.ShipAddress_Addr3)
                            StmtItemLine = StmtItemLine & ",ShipAddress_Addr3"
                            ValueItemLine = ValueItemLine & ",@ShipAddress_Addr3"
                        End If
                        If dataRecord.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", dataRecord.ShipAddress_Addr4)
                            StmtItemLine = StmtItemLine & ",ShipAddress_Addr4"
                            ValueItemLine = ValueItemLine & ",@ShipAddress_Addr4"
                        End If
                        If dataRecord.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", dataRecord.ShipAddress_Addr5)
                            StmtItemLine = StmtItemLine & ",ShipAddress_Addr5"
                            ValueItemLine = ValueItemLine & ",@ShipAddress_Addr5"
                        End If
                        If dataRecord.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", dataRecord.ShipAddress_City)
                            StmtItemLine = StmtItemLine & ",ShipAddress_City"
                            ValueItemLine = ValueItemLine & ",@ShipAddress_City"
                        End If
                        If dataRecord.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", dataRecord.ShipAddress_State)
                            StmtItemLine = StmtItemLine & ",ShipAddress_State"
                            ValueItemLine = ValueItemLine & ",@ShipAddress_State"
                        End If
                        If dataRecord.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", dataRecord.ShipAddress_PostalCode)
                            StmtItemLine = StmtItemLine & ",ShipAddress_PostalCode"
                            ValueItemLine = ValueItemLine & ",@ShipAddress_PostalCode"
                        End If
                        If dataRecord.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", dataRecord.ShipAddress_Country)
                            StmtItemLine = StmtItemLine & ",ShipAddress_Country"
                            ValueItemLine = ValueItemLine & ",@ShipAddress_Country"
                        End If
                        If dataRecord.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", dataRecord.ShipAddress_Note)
                            StmtItemLine = StmtItemLine & ",ShipAddress_Note"
                            ValueItemLine = ValueItemLine & ",@ShipAddress_Note"
                        End If
                        If dataRecord.IsActive <> "" Then
                            ' IsActive, IsToBeEmailed and IsTaxIncluded use Convert.ToBoolean here
                            ' too. A value such as "1" therefore fails the insert just as it fails
                            ' the update.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(dataRecord.IsActive))
                            StmtItemLine = StmtItemLine & ",IsActive"
                            ValueItemLine = ValueItemLine & ",@IsActive"
                        End If
                        If dataRecord.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", dataRecord.PONumber)
                            StmtItemLine = StmtItemLine & ",PONumber"
                            ValueItemLine = ValueItemLine & ",@PONumber"
                        End If
                        If dataRecord.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", dataRecord.TermsRef_ListID)
                            StmtItemLine = StmtItemLine & ",TermsRef_ListID"
                            ValueItemLine = ValueItemLine & ",@TermsRef_ListID"
                        End If
                        If dataRecord.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", dataRecord.TermsRef_FullName)
                            StmtItemLine = StmtItemLine & ",TermsRef_FullName"
                            ValueItemLine = ValueItemLine & ",@TermsRef_FullName"
                        End If
                        If dataRecord.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(dataRecord.DueDate))
                            StmtItemLine = StmtItemLine & ",DueDate"
                            ValueItemLine = ValueItemLine & ",@DueDate"
                        End If
                        If dataRecord.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", dataRecord.SalesRepRef_ListID)
                            StmtItemLine = StmtItemLine & ",SalesRepRef_ListID"
                            ValueItemLine = ValueItemLine & ",@SalesRepRef_ListID"
                        End If
                        If dataRecord.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", dataRecord.SalesRepRef_FullName)
                            StmtItemLine = StmtItemLine & ",SalesRepRef_FullName"
                            ValueItemLine = ValueItemLine & ",@SalesRepRef_FullName"
                        End If
                        If dataRecord.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", dataRecord.FOB)
                            StmtItemLine = StmtItemLine & ",FOB"
                            ValueItemLine = ValueItemLine & ",@FOB"
                        End If
                        If dataRecord.Subtotal <> "" Then
                            ' Amounts use the invariant culture here as well, so the update and
                            ' insert paths produce the same decimal from the same text.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(dataRecord.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            StmtItemLine = StmtItemLine & ",Subtotal"
                            ValueItemLine = ValueItemLine & ",@Subtotal"
                        End If
                        If dataRecord.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", dataRecord.ItemSalesTaxRef_ListID)
                            StmtItemLine = StmtItemLine & ",ItemSalesTaxRef_ListID"
                            ValueItemLine = ValueItemLine & ",@ItemSalesTaxRef_ListID"
                        End If
                        If dataRecord.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", dataRecord.ItemSalesTaxRef_FullName)
                            StmtItemLine = StmtItemLine & ",ItemSalesTaxRef_FullName"
                            ValueItemLine = ValueItemLine & ",@ItemSalesTaxRef_FullName"
                        End If
                        If dataRecord.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(dataRecord.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            StmtItemLine = StmtItemLine & ",SalesTaxPercentage"
                            ValueItemLine = ValueItemLine & ",@SalesTaxPercentage"
                        End If
                        If dataRecord.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(dataRecord.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            StmtItemLine = StmtItemLine & ",SalesTaxTotal"
                            ValueItemLine = ValueItemLine & ",@SalesTaxTotal"
                        End If
                        If dataRecord.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dataRecord.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            StmtItemLine = StmtItemLine & ",TotalAmount"
                            ValueItemLine = ValueItemLine & ",@TotalAmount"
                        End If
                        If dataRecord.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dataRecord.CurrencyRef_ListID)
                            StmtItemLine = StmtItemLine & ",CurrencyRef_ListID"
                            ValueItemLine = ValueItemLine & ",@CurrencyRef_ListID"
                        End If
                        If dataRecord.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dataRecord.CurrencyRef_FullName)
                            StmtItemLine = StmtItemLine & ",CurrencyRef_FullName"
                            ValueItemLine = ValueItemLine & ",@CurrencyRef_FullName"
                        End If
                        If dataRecord.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dataRecord.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            StmtItemLine = StmtItemLine & ",ExchangeRate"
                            ValueItemLine = ValueItemLine & ",@ExchangeRate"
                        End If
                        If dataRecord.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dataRecord.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            StmtItemLine = StmtItemLine & ",TotalAmountInHomeCurrency"
                            ValueItemLine = ValueItemLine & ",@TotalAmountInHomeCurrency"
                        End If
                        If dataRecord.Memo <> "" Then
                            ' Memo is bracketed and bound through @FooMemo, as on the update path.
                            .Parameters.AddWithValue("@FooMemo", dataRecord.Memo)
                            StmtItemLine = StmtItemLine & ",[Memo]"
                            ValueItemLine = ValueItemLine & ",@FooMemo"
                        End If
                        If dataRecord.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", dataRecord.CustomerMsgRef_ListID)
                            StmtItemLine = StmtItemLine & ",CustomerMsgRef_ListID"
                            ValueItemLine = ValueItemLine & ",@CustomerMsgRef_ListID"
                        End If
                        If dataRecord.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", dataRecord.CustomerMsgRef_FullName)
                            StmtItemLine = StmtItemLine & ",CustomerMsgRef_FullName"
                            ValueItemLine = ValueItemLine & ",@CustomerMsgRef_FullName"
                        End If
                        If dataRecord.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(dataRecord.IsToBeEmailed))
                            StmtItemLine = StmtItemLine & ",IsToBeEmailed"
                            ValueItemLine = ValueItemLine & ",@IsToBeEmailed"
                        End If
                        If dataRecord.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(dataRecord.IsTaxIncluded))
                            StmtItemLine = StmtItemLine & ",IsTaxIncluded"
                            ValueItemLine = ValueItemLine & ",@IsTaxIncluded"
                        End If
                        If dataRecord.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dataRecord.ExternalGUID)
                            StmtItemLine = StmtItemLine & ",ExternalGUID"
                            ValueItemLine = ValueItemLine & ",@ExternalGUID"
                        End If
                        If dataRecord.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", dataRecord.CustSalesTaxCodeRef_ListID)
                            StmtItemLine = StmtItemLine & ",CustSalesTaxCodeRef_ListID"
                            ValueItemLine = ValueItemLine & ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If dataRecord.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", dataRecord.CustSalesTaxCodeRef_FullName)
                            StmtItemLine = StmtItemLine & ",CustSalesTaxCodeRef_FullName"
                            ValueItemLine = ValueItemLine & ",@CustSalesTaxCodeRef_FullName"
                        End If
                        If dataRecord.Other <> "" Then
                            .Parameters.AddWithValue("@Other", dataRecord.Other)
                            StmtItemLine = StmtItemLine & ",Other"
                            ValueItemLine = ValueItemLine & ",@Other"
                        End If
                        If dataRecord.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", dataRecord.CustomField1)
                            StmtItemLine = StmtItemLine & ",CustomField1"
                            ValueItemLine = ValueItemLine & ",@CustomField1"
                        End If
                        If dataRecord.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", dataRecord.CustomField2)
                            StmtItemLine = StmtItemLine & ",CustomField2"
                            ValueItemLine = ValueItemLine & ",@CustomField2"
                        End If
                        If dataRecord.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", dataRecord.CustomField3)
                            StmtItemLine = StmtItemLine & ",CustomField3"
                            ValueItemLine = ValueItemLine & ",@CustomField3"
                        End If
                        If dataRecord.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", dataRecord.CustomField4)
                            StmtItemLine = StmtItemLine & ",CustomField4"
                            ValueItemLine = ValueItemLine & ",@CustomField4"
                        End If
                        If dataRecord.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", dataRecord.CustomField5)
                            StmtItemLine = StmtItemLine & ",CustomField5"
                            ValueItemLine = ValueItemLine & ",@CustomField5"
                        End If
                        If dataRecord.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", dataRecord.CustomField6)
                            StmtItemLine = StmtItemLine & ",CustomField6"
                            ValueItemLine = ValueItemLine & ",@CustomField6"
                        End If
                        If dataRecord.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", dataRecord.CustomField7)
                            StmtItemLine = StmtItemLine & ",CustomField7"
                            ValueItemLine = ValueItemLine & ",@CustomField7"
                        End If
                        If dataRecord.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", dataRecord.CustomField8)
                            StmtItemLine = StmtItemLine & ",CustomField8"
                            ValueItemLine = ValueItemLine & ",@CustomField8"
                        End If
                        If dataRecord.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", dataRecord.CustomField9)
                            StmtItemLine = StmtItemLine & ",CustomField9"
                            ValueItemLine = ValueItemLine & ",@CustomField9"
                        End If
                        If dataRecord.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", dataRecord.CustomField10)
                            StmtItemLine = StmtItemLine & ",CustomField10"
                            ValueItemLine = ValueItemLine & ",@CustomField10"
                        End If
                        If dataRecord.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", dataRecord.CustomField11)
                            StmtItemLine = StmtItemLine & ",CustomField11"
                            ValueItemLine = ValueItemLine & ",@CustomField11"
                        End If
                        If dataRecord.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", dataRecord.CustomField12)
                            StmtItemLine = StmtItemLine & ",CustomField12"
                            ValueItemLine = ValueItemLine & ",@CustomField12"
                        End If
                        If dataRecord.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", dataRecord.CustomField13)
                            StmtItemLine = StmtItemLine & ",CustomField13"
                            ValueItemLine = ValueItemLine & ",@CustomField13"
                        End If
                        If dataRecord.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", dataRecord.CustomField14)
                            StmtItemLine = StmtItemLine & ",CustomField14"
                            ValueItemLine = ValueItemLine & ",@CustomField14"
                        End If
                        If dataRecord.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", dataRecord.CustomField15)
                            StmtItemLine = StmtItemLine & ",CustomField15"
                            ValueItemLine = ValueItemLine & ",@CustomField15"
                        End If
                        ' UserData is the last insert column. Unlike the update, no LSData column
                        ' is named here, so a new row's LSData takes the table's default.
                        If dataRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dataRecord.UserData)
                            StmtItemLine = StmtItemLine & ",UserData"
                            ValueItemLine = ValueItemLine & ",@UserData"
                        End If

                        ' Example: with only TxnID, TxnDate and TotalAmount set, this gives
                        ' "INSERT INTO estimate ( TxnID,TxnDate,TotalAmount ) VALUES (
                        ' @TxnID,@TxnDate,@TotalAmount )". The three parameters are added in that
                        ' order. Fields left empty are not named, so those columns take the
                        ' table's default.
                        SQLStmt = SQLStmt & StmtItemLine.TrimStart(","c) & " ) " & "VALUES ( " & ValueItemLine.TrimStart(","c) & " )"

                        ' The insert uses the same shared connection as the lookup and the update.
                        .Connection = oConnAccess
                        .CommandType = System.Data.CommandType.Text

                        .CommandText = SQLStmt
                    End With

                    commandAccess.ExecuteNonQuery()

                    ' When the insert fails, the Catch disposes the command instead.
                    commandAccess.Dispose()

                    ' gRowsAdded is raised only after ExecuteNonQuery returns without error.
                    gRowsAdded += 1
                End If

            Catch exAdd As Exception
                ' At this point commandAccess is normally the command built for the step that
                ' failed, so this Dispose releases it before the next estimate.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The logged SQLStmt is the statement as far as it had been built when the
                ' exception was raised. If a conversion fails part way through, only part of the
                ' text appears. The text holds placeholders, not values, so TxnID is logged
                ' separately to identify the record.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dataRecord.TxnID & ". " & _
                          SQLStmt & " " & exAdd.Message, gMyName, False)
                ' The exception is recorded and the loop moves on to the next estimate, so one bad
                ' record does not stop the rest of the batch.
                NewError(TableNameQB, "Populating Access", exAdd.Message, "")

            End Try
        Next

        'update linked txn child table
        If Module_SDKCore.gSupportSubTablesPopulate = True Then
            ' iCounter is declared once and shared by all three child passes. Each estimate in
            ' each pass sets it back to 0.
            Dim iCounter As Long 'for status bar
            For Each dataRecord As Estimate In _estimateList
                ' The reinsert runs only for an estimate with at least one linked transaction.
                ' Stored rows for an estimate whose list is empty are deleted and nothing is
                ' written in their place.
                If dataRecord.linkedTxnList.Count > 0 Then
                    ' The Try wraps the cancel check, the delete and all inserts for one estimate,
                    ' so a failure in DeleteChildRecordFromDB is also caught and logged here.
                    Try
                        ' During the child passes, cancellation is checked once per estimate, not
                        ' once per child row.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Exit Sub also skips the later passes, so after a cancel here no
                            ' lines or groups are rewritten for any estimate.
                            Exit Sub
                        End If

                        ' Existing linked rows for this TxnID are removed first and then the
                        ' current list is written, so the table ends up replaced rather than
                        ' merged. If an insert below throws, the rows already written stay and the
                        ' rest of this estimate's list is not written.
                        Call DeleteChildRecordFromDB("linkedtxnret", dataRecord.TxnID)

                        ' Raised once per estimate in this pass, not once per linked row.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                        ' The progress counter restarts for each estimate and is reported against
                        ' that estimate's own list size.
                        iCounter = 0
                        Dim listCount As Long
                        ' listCount is the size of this estimate's linked list only. It is not a
                        ' total across estimates.
                        listCount = dataRecord.linkedTxnList.Count

                        For Each dataComponentRecord As LinkedTxn In dataRecord.linkedTxnList

                            iCounter = iCounter + 1
                            ' Example: an estimate with 3 linked transactions reports (1, 3), (2,
                            ' 3) and (3, 3).
                            RaiseEvent RecordEvent(iCounter, listCount)


                            ' Both builders are cleared for each row, so one row's columns never
                            ' carry into the next.
                            StmtItemLine = ""
                            ValueItemLine = ""
                            ' Child rows are only inserted, with no lookup or update path. The
                            ' child pass relies on the delete above to avoid piling up copies.
                            SQLStmt = "INSERT INTO linkedtxnret ( "
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' This TxnID belongs to the linked-transaction record, not to the
                                ' estimate. The estimate's own TxnID is used only by the delete
                                ' above.
                                If dataComponentRecord.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", dataComponentRecord.TxnID)
                                    StmtItemLine = StmtItemLine & "TxnID"
                                    ValueItemLine = ValueItemLine & "@TxnID"
                                End If
                                If dataComponentRecord.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", dataComponentRecord.TxnType)
                                    StmtItemLine = StmtItemLine & ",TxnType"
                                    ValueItemLine = ValueItemLine & ",@TxnType"
                                End If
                                If dataComponentRecord.TxnDate <> "" Then
                                    ' The linked transaction date uses the current culture, like
                                    ' the estimate's dates.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dataComponentRecord.TxnDate))
                                    StmtItemLine = StmtItemLine & ",TxnDate"
                                    ValueItemLine = ValueItemLine & ",@TxnDate"
                                End If
                                If dataComponentRecord.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", dataComponentRecord.RefNumber)
                                    StmtItemLine = StmtItemLine & ",RefNumber"
                                    ValueItemLine = ValueItemLine & ",@RefNumber"
                                End If
                                If dataComponentRecord.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", dataComponentRecord.LinkType)
                                    StmtItemLine = StmtItemLine & ",LinkType"
                                    ValueItemLine = ValueItemLine & ",@LinkType"
                                End If
                                If dataComponentRecord.Amount <> "" Then
                                    ' The linked Amount is parsed with the invariant culture.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dataComponentRecord.Amount, Globalization.CultureInfo.InvariantCulture))
                                    StmtItemLine = StmtItemLine & ",Amount"
                                    ValueItemLine = ValueItemLine & ",@Amount"
                                End If

                                ' PARENT_IDKEY is copied from the child record as it stands. The
                                ' code does not fill it from the estimate, so a child without one
                                ' is stored without that column.
                                If dataComponentRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", dataComponentRecord.PARENT_IDKEY)
                                    StmtItemLine = StmtItemLine & ",PARENT_IDKEY"
                                    ValueItemLine = ValueItemLine & ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 marks the sequence as unset, so the column is
                                ' left out. Any other value is passed as its string form.
                                If dataComponentRecord.SeqNum <> -1 Then
                                    ' Example: SeqNum 0 is written as "0" and SeqNum 12 as "12";
                                    ' only -1 is skipped. The value is bound as a string, not as
                                    ' an Integer.
                                    .Parameters.AddWithValue("@SeqNum", dataComponentRecord.SeqNum.ToString)
                                    StmtItemLine = StmtItemLine & ",SeqNum"
                                    ValueItemLine = ValueItemLine & ",@SeqNum"
                                End If

                                ' Example: a linked row with TxnID, TxnType and Amount set gives
                                ' "INSERT INTO linkedtxnret ( TxnID,TxnType,Amount ) VALUES (
                                ' @TxnID,@TxnType,@Amount )".
                                SQLStmt = SQLStmt & StmtItemLine.TrimStart(","c) & " ) " & "VALUES ( " & ValueItemLine.TrimStart(","c) & " )"

                                .Connection = oConnAccess
                                .CommandType = System.Data.CommandType.Text

                                .CommandText = SQLStmt
                            End With

                            ' Child inserts raise no counter such as gRowsAdded. Only the progress
                            ' event tracks them.
                            commandAccess.ExecuteNonQuery()

                            commandAccess.Dispose()

                        Next dataComponentRecord

                    Catch exADD As Exception
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' This catch sits outside the inner loop, so one failing child row stops
                        ' the remaining children of this estimate only. The next estimate is still
                        ' processed.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dataRecord.TxnID & ". " & _
                                  SQLStmt & " " & exADD.Message, gMyName, False)
                        ' The error is recorded under the parent table name TableNameQB. The
                        ' estimate's TxnID appears only in the log text.
                        NewError(TableNameQB, "Populating Access", exADD.Message, "")

                    End Try
                Else
                    ' This delete sits outside the Try. Any exception that DeleteChildRecordFromDB
                    ' lets escape leaves AccessPopulate altogether, skipping the remaining
                    ' estimates and passes.
                    Call DeleteChildRecordFromDB("linkedtxnret", dataRecord.TxnID)
                End If
            Next dataRecord

            ' This second pass writes the ungrouped estimate lines for each estimate, again only
            ' when that estimate's list is non-empty.
            For Each dataRecord As Estimate In _estimateList
                ' The cancel check is inside this If. An estimate with no lines still has its
                ' stored lines deleted after a cancel request, until the next estimate that has
                ' lines.
                If dataRecord.estimateLineRetList.Count > 0 Then
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Stored lines for this TxnID are cleared before the current list is
                        ' inserted. A failure part way through leaves the table holding only the
                        ' lines written before it.
                        Call DeleteChildRecordFromDB("estimatelineret", dataRecord.TxnID)

                        ' The status label changes for this pass, and RecordEvent restarts at 1
                        ' for each estimate.
                        RaiseEvent StatusEvent("Sending to database: EstimateLineRet")

                        iCounter = 0
                        Dim listCount As Long
                        listCount = dataRecord.estimateLineRetList.Count

                        ' Lines are written in list order. SeqNum, when set, is stored as given
                        ' and is not recomputed from the position.
                        For Each dataComponentRecord As EstimateLineRet In dataRecord.estimateLineRetList

                            iCounter = iCounter + 1
                            RaiseEvent RecordEvent(iCounter, listCount)


                            StmtItemLine = ""
                            ValueItemLine = ""
                            SQLStmt = "INSERT INTO estimatelineret ( "
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' If TxnLineID is empty, the first column named carries a comma,
                                ' which TrimStart removes below.
                                If dataComponentRecord.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", dataComponentRecord.TxnLineID)
                                    StmtItemLine = StmtItemLine & "TxnLineID"
                                    ValueItemLine = ValueItemLine & "@TxnLineID"
                                End If
                                If dataComponentRecord.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", dataComponentRecord.ItemRef_ListID)
                                    StmtItemLine = StmtItemLine & ",ItemRef_ListID"
                                    ValueItemLine = ValueItemLine & ",@ItemRef_ListID"
                                End If
                                If dataComponentRecord.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", dataComponentRecord.ItemRef_FullName)
                                    StmtItemLine = StmtItemLine & ",ItemRef_FullName"
                                    ValueItemLine = ValueItemLine & ",@ItemRef_FullName"
                                End If
                                If dataComponentRecord.Desc <> "" Then
                                    ' The parameter is named @FooDesc while the column is [Desc].
                                    ' Only its position in the collection ties it to the
                                    ' placeholder.
                                    .Parameters.AddWithValue("@FooDesc", dataComponentRecord.Desc)
                                    ' Desc is a reserved word in Access SQL, so the column name is
                                    ' bracketed.
                                    StmtItemLine = StmtItemLine & ",[Desc]"
                                    ValueItemLine = ValueItemLine & ",@FooDesc"
                                End If
                                If dataComponentRecord.Quantity <> "" Then
                                    ' Quantity is parsed here with the invariant culture, while
                                    ' the XML builders use Decimal.Parse under the current
                                    ' culture. The two paths therefore read decimal separators by
                                    ' different rules.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(dataComponentRecord.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    StmtItemLine = StmtItemLine & ",Quantity"
                                    ValueItemLine = ValueItemLine & ",@Quantity"
                                End If
                                If dataComponentRecord.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", dataComponentRecord.UnitOfMeasure)
                                    StmtItemLine = StmtItemLine & ",UnitOfMeasure"
                                    ValueItemLine = ValueItemLine & ",@UnitOfMeasure"
                                End If
                                ' OverrideUOMSetRef is stored for every line, although only the
                                ' modify request sends it to QuickBooks.
                                If dataComponentRecord.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", dataComponentRecord.OverrideUOMSetRef_ListID)
                                    StmtItemLine = StmtItemLine & ",OverrideUOMSetRef_ListID"
                                    ValueItemLine = ValueItemLine & ",@OverrideUOMSetRef_ListID"
                                End If
                                If dataComponentRecord.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", dataComponentRecord.OverrideUOMSetRef_FullName)
                                    StmtItemLine = StmtItemLine & ",OverrideUOMSetRef_FullName"
                                    ValueItemLine = ValueItemLine & ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Rate and RatePercent are separate decimal columns, each written
                                ' only when its own text is set.
                                If dataComponentRecord.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(dataComponentRecord.Rate, Globalization.CultureInfo.InvariantCulture))
                                    StmtItemLine = StmtItemLine & ",Rate"
                                    ValueItemLine = ValueItemLine & ",@Rate"
                                End If
                                If dataComponentRecord.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(dataComponentRecord.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    StmtItemLine = StmtItemLine & ",RatePercent"
                                    ValueItemLine = ValueItemLine & ",@RatePercent"
                                End If
                                If dataComponentRecord.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", dataComponentRecord.ClassRef_ListID)
                                    StmtItemLine = StmtItemLine & ",ClassRef_ListID"
                                    ValueItemLine = ValueItemLine & ",@ClassRef_ListID"
                                End If
                                If dataComponentRecord.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", dataComponentRecord.ClassRef_FullName)
                                    StmtItemLine = StmtItemLine & ",ClassRef_FullName"
                                    ValueItemLine = ValueItemLine & ",@ClassRef_FullName"
                                End If
                                If dataComponentRecord.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dataComponentRecord.Amount, Globalization.CultureInfo.InvariantCulture))
                                    StmtItemLine = StmtItemLine & ",Amount"
                                    ValueItemLine = ValueItemLine & ",@Amount"
                                End If
                                ' TaxAmount is stored here even though neither XML builder sends
                                ' it.
                                If dataComponentRecord.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(dataComponentRecord.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                    StmtItemLine = StmtItemLine & ",TaxAmount"
                                    ValueItemLine = ValueItemLine & ",@TaxAmount"
                                End If
                                ' Site and location references are stored whatever gQBVersion or
                                ' the multi-location preference is. The XML builders apply those
                                ' gates; this writer does not.
                                If dataComponentRecord.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", dataComponentRecord.InvSiteRef_ListID)
                                    StmtItemLine = StmtItemLine & ",InvSiteRef_ListID"
                                    ValueItemLine = ValueItemLine & ",@InvSiteRef_ListID"
                                End If
                                If dataComponentRecord.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", dataComponentRecord.InvSiteRef_FullName)
                                    StmtItemLine = StmtItemLine & ",InvSiteRef_FullName"
                                    ValueItemLine = ValueItemLine & ",@InvSiteRef_FullName"
                                End If
                                If dataComponentRecord.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", dataComponentRecord.InvSiteLocRef_ListID)
                                    StmtItemLine = StmtItemLine & ",InvSiteLocRef_ListID"
                                    ValueItemLine = ValueItemLine & ",@InvSiteLocRef_ListID"
                                End If
                                If dataComponentRecord.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", dataComponentRecord.InvSiteLocRef_FullName)
                                    StmtItemLine = StmtItemLine & ",InvSiteLocRef_FullName"
                                    ValueItemLine = ValueItemLine & ",@InvSiteLocRef_FullName"
                                End If
                                If dataComponentRecord.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", dataComponentRecord.SalesTaxCodeRef_ListID)
                                    StmtItemLine = StmtItemLine & ",SalesTaxCodeRef_ListID"
                                    ValueItemLine = ValueItemLine & ",@SalesTaxCodeRef_ListID"
                                End If
                                If dataComponentRecord.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", dataComponentRecord.SalesTaxCodeRef_FullName)
                                    StmtItemLine = StmtItemLine & ",SalesTaxCodeRef_FullName"
                                    ValueItemLine = ValueItemLine & ",@SalesTaxCodeRef_FullName"
                                End If
                                ' Markup values are decimals parsed with the invariant culture,
                                ' like the other rates.
                                If dataComponentRecord.MarkupRate <> "" Then
                                    .Parameters.AddWithValue("@MarkupRate", Convert.ToDecimal(dataComponentRecord.MarkupRate, Globalization.CultureInfo.InvariantCulture))
                                    StmtItemLine = StmtItemLine & ",MarkupRate"
                                    ValueItemLine = ValueItemLine & ",@MarkupRate"
                                End If
                                If dataComponentRecord.MarkupRatePercent <> "" Then
                                    .Parameters.AddWithValue("@MarkupRatePercent", Convert.ToDecimal(dataComponentRecord.MarkupRatePercent, Globalization.CultureInfo.InvariantCulture))
                                    StmtItemLine = StmtItemLine & ",MarkupRatePercent"
                                    ValueItemLine = ValueItemLine & ",@MarkupRatePercent"
                                End If
                                ' Other1 and Other2 are stored as text.
                                If dataComponentRecord.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", dataComponentRecord.Other1)
                                    StmtItemLine = StmtItemLine & ",Other1"
                                    ValueItemLine = ValueItemLine & ",@Other1"
                                End If
                                If dataComponentRecord.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", dataComponentRecord.Other2)
                                    StmtItemLine = StmtItemLine & ",Other2"
                                    ValueItemLine = ValueItemLine & ",@Other2"
                                End If
                                ' The line table has the same fifteen custom columns as the
                                ' estimate table, filled the same way.
                                If dataComponentRecord.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", dataComponentRecord.CustomField1)
                                    StmtItemLine = StmtItemLine & ",CustomField1"
                                    ValueItemLine = ValueItemLine & ",@CustomField1"
                                End If
                                If dataComponentRecord.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", dataComponentRecord.CustomField2)
                                    StmtItemLine = StmtItemLine & ",CustomField2"
                                    ValueItemLine = ValueItemLine & ",@CustomField2"
                                End If
                                If dataComponentRecord.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", dataComponentRecord.CustomField3)
                                    StmtItemLine = StmtItemLine & ",CustomField3"
                                    ValueItemLine = ValueItemLine & ",@CustomField3"
                                End If
                                If dataComponentRecord.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", dataComponentRecord.CustomField4)
                                    StmtItemLine = StmtItemLine & ",CustomField4"
                                    ValueItemLine = ValueItemLine & ",@CustomField4"
                                End If
                                If dataComponentRecord.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", dataComponentRecord.CustomField5)
                                    StmtItemLine = StmtItemLine & ",CustomField5"
                                    ValueItemLine = ValueItemLine & ",@CustomField5"
                                End If
                                If dataComponentRecord.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", dataComponentRecord.CustomField6)
                                    StmtItemLine = StmtItemLine & ",CustomField6"
                                    ValueItemLine = ValueItemLine & ",@CustomField6"
                                End If
                                If dataComponentRecord.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", dataComponentRecord.CustomField7)
                                    StmtItemLine = StmtItemLine & ",CustomField7"
                                    ValueItemLine = ValueItemLine & ",@CustomField7"
                                End If
                                If dataComponentRecord.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", dataComponentRecord.CustomField8)
                                    StmtItemLine = StmtItemLine & ",CustomField8"
                                    ValueItemLine = ValueItemLine & ",@CustomField8"
                                End If
                                If dataComponentRecord.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", dataComponentRecord.CustomField9)
                                    StmtItemLine = StmtItemLine & ",CustomField9"
                                    ValueItemLine = ValueItemLine & ",@CustomField9"
                                End If
                                If dataComponentRecord.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", dataComponentRecord.CustomField10)
                                    StmtItemLine = StmtItemLine & ",CustomField10"
                                    ValueItemLine = ValueItemLine & ",@CustomField10"
                                End If
                                If dataComponentRecord.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", dataComponentRecord.CustomField11)
                                    StmtItemLine = StmtItemLine & ",CustomField11"
                                    ValueItemLine = ValueItemLine & ",@CustomField11"
                                End If
                                If dataComponentRecord.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", dataComponentRecord.CustomField12)
                                    StmtItemLine = StmtItemLine & ",CustomField12"
                                    ValueItemLine = ValueItemLine & ",@CustomField12"
                                End If
                                If dataComponentRecord.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", dataComponentRecord.CustomField13)
                                    StmtItemLine = StmtItemLine & ",CustomField13"
                                    ValueItemLine = ValueItemLine & ",@CustomField13"
                                End If
                                If dataComponentRecord.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", dataComponentRecord.CustomField14)
                                    StmtItemLine = StmtItemLine & ",CustomField14"
                                    ValueItemLine = ValueItemLine & ",@CustomField14"
                                End If
                                If dataComponentRecord.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", dataComponentRecord.CustomField15)
                                    StmtItemLine = StmtItemLine & ",CustomField15"
                                    ValueItemLine = ValueItemLine & ",@CustomField15"
                                End If

                                If dataComponentRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", dataComponentRecord.PARENT_IDKEY)
                                    StmtItemLine = StmtItemLine & ",PARENT_IDKEY"
                                    ValueItemLine = ValueItemLine & ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when set. A line with it empty
                                ' gets the table's default for that column.
                                If dataComponentRecord.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", dataComponentRecord.GroupPARENT_IDKEY)
                                    StmtItemLine = StmtItemLine & ",GroupPARENT_IDKEY"
                                    ValueItemLine = ValueItemLine & ",@GroupPARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means unset, so the column is left out.
                                If dataComponentRecord.SeqNum <> -1 Then
                                    ' The SeqNum rule matches the linked-transaction pass: -1 is
                                    ' left out, and anything else is bound as text.
                                    .Parameters.AddWithValue("@SeqNum", dataComponentRecord.SeqNum.ToString)
                                    StmtItemLine = StmtItemLine & ",SeqNum"
                                    ValueItemLine = ValueItemLine & ",@SeqNum"
                                End If

                                ' Example: a line with TxnLineID, Desc and Quantity set gives
                                ' "INSERT INTO estimatelineret ( TxnLineID,[Desc],Quantity )
                                ' VALUES ( @TxnLineID,@FooDesc,@Quantity )".
                                SQLStmt = SQLStmt & StmtItemLine.TrimStart(","c) & " ) " & "VALUES ( " & ValueItemLine.TrimStart(","c) & " )"

                                .Connection = oConnAccess
                                .CommandType = System.Data.CommandType.Text

                                .CommandText = SQLStmt
                            End With

                            commandAccess.ExecuteNonQuery()

                            commandAccess.Dispose()

                        Next dataComponentRecord

                    Catch exADD As Exception
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' SQLStmt is rebuilt for every line, so the log shows the insert of the
                        ' line that failed.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dataRecord.TxnID & ". " & _
                                  SQLStmt & " " & exADD.Message, gMyName, False)
                        ' A failing line ends this estimate's line pass, and the lines already
                        ' written for it remain.
                        NewError(TableNameQB, "Populating Access", exADD.Message, "")

                    End Try
                Else
                    ' Both branches delete from estimatelineret. Each estimate's stored lines are
                    ' therefore cleared in this pass before the group pass inserts any member
                    ' lines.
                    Call DeleteChildRecordFromDB("estimatelineret", dataRecord.TxnID)
                End If
            Next dataRecord


            ' This third pass writes the line groups, each followed by its member lines.
            For Each dataRecord As Estimate In _estimateList
                ' Estimates without groups get only the delete, so their stored group rows are
                ' removed.
                If dataRecord.estimateLineGroupRetList.Count > 0 Then
                    ' As in the other passes, the cancel check and the delete run inside the Try,
                    ' before any group row is written.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Leaving here ends the method, so no later estimate's groups are
                            ' written.
                            Exit Sub
                        End If

                        ' The group table is cleared here. The member lines inserted below go to
                        ' estimatelineret, which the line pass above has already cleared for this
                        ' estimate.
                        Call DeleteChildRecordFromDB("estimatelinegroupret", dataRecord.TxnID)

                        ' A single status message covers both the group rows and their member
                        ' lines.
                        RaiseEvent StatusEvent("Sending to database: EstimateLineGroupRet")

                        ' iCounter restarts, but listCount counts groups and member lines
                        ' together, as summed below.
                        iCounter = 0
                        Dim listCount As Long
                        listCount = dataRecord.estimateLineGroupRetList.Count
                        For Each dataComponentRecord As EstimateLineGroupRet In dataRecord.estimateLineGroupRetList
                            ' Example: two groups holding 3 and 1 lines give listCount 2 + 3 + 1 =
                            ' 6, and the counter reaches 6 after the last member line.
                            listCount = listCount + dataComponentRecord.estimateLineRetList.Count
                        Next

                        ' Each group row is inserted before its own member lines, so in insert
                        ' order every group comes just ahead of its lines.
                        For Each dataComponentRecord As EstimateLineGroupRet In dataRecord.estimateLineGroupRetList

                            iCounter = iCounter + 1
                            RaiseEvent RecordEvent(iCounter, listCount)


                            StmtItemLine = ""
                            ValueItemLine = ""
                            ' Group rows go to estimatelinegroupret. The member lines below go to
                            ' estimatelineret.
                            SQLStmt = "INSERT INTO estimatelinegroupret ( "
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' If the group's TxnLineID is empty, TrimStart removes the comma
                                ' in front of the first column that is set.
                                If dataComponentRecord.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", dataComponentRecord.TxnLineID)
                                    StmtItemLine = StmtItemLine & "TxnLineID"
                                    ValueItemLine = ValueItemLine & "@TxnLineID"
                                End If
                                ' A group refers to an item group through ItemGroupRef, where a
                                ' line uses ItemRef.
                                If dataComponentRecord.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", dataComponentRecord.ItemGroupRef_ListID)
                                    StmtItemLine = StmtItemLine & ",ItemGroupRef_ListID"
                                    ValueItemLine = ValueItemLine & ",@ItemGroupRef_ListID"
                                End If
                                If dataComponentRecord.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", dataComponentRecord.ItemGroupRef_FullName)
                                    StmtItemLine = StmtItemLine & ",ItemGroupRef_FullName"
                                    ValueItemLine = ValueItemLine & ",@ItemGroupRef_FullName"
                                End If
                                If dataComponentRecord.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", dataComponentRecord.Desc)
                                    ' Desc is bracketed for the same reason as in the line table.
                                    StmtItemLine = StmtItemLine & ",[Desc]"
                                    ValueItemLine = ValueItemLine & ",@FooDesc"
                                End If
                                ' The group Quantity is parsed with the invariant culture, like
                                ' line quantities.
                                If dataComponentRecord.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(dataComponentRecord.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    StmtItemLine = StmtItemLine & ",Quantity"
                                    ValueItemLine = ValueItemLine & ",@Quantity"
                                End If
                                If dataComponentRecord.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", dataComponentRecord.UnitOfMeasure)
                                    StmtItemLine = StmtItemLine & ",UnitOfMeasure"
                                    ValueItemLine = ValueItemLine & ",@UnitOfMeasure"
                                End If
                                If dataComponentRecord.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", dataComponentRecord.OverrideUOMSetRef_ListID)
                                    StmtItemLine = StmtItemLine & ",OverrideUOMSetRef_ListID"
                                    ValueItemLine = ValueItemLine & ",@OverrideUOMSetRef_ListID"
                                End If
                                If dataComponentRecord.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", dataComponentRecord.OverrideUOMSetRef_FullName)
                                    StmtItemLine = StmtItemLine & ",OverrideUOMSetRef_FullName"
                                    ValueItemLine = ValueItemLine & ",@OverrideUOMSetRef_FullName"
                                End If
                                If dataComponentRecord.IsPrintItemsInGroup <> "" Then
                                    ' IsPrintItemsInGroup is parsed like the other flags. Only
                                    ' "True" or "False" text is accepted, and any other value
                                    ' sends this estimate's whole group pass to the Catch.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(dataComponentRecord.IsPrintItemsInGroup))
                                    StmtItemLine = StmtItemLine & ",IsPrintItemsInGroup"
                                    ValueItemLine = ValueItemLine & ",@IsPrintItemsInGroup"
                                End If
                                If dataComponentRecord.TotalAmount <> "" Then
                                    ' The group's TotalAmount is stored as a decimal.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dataComponentRecord.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    StmtItemLine = StmtItemLine & ",TotalAmount"
                                    ValueItemLine = ValueItemLine & ",@TotalAmount"
                                End If
                                ' Group rows carry their own fifteen custom columns, separate from
                                ' those of their member lines.
                                If dataComponentRecord.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", dataComponentRecord.CustomField1)
                                    StmtItemLine = StmtItemLine & ",CustomField1"
                                    ValueItemLine = ValueItemLine & ",@CustomField1"
                                End If
                                If dataComponentRecord.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", dataComponentRecord.CustomField2)
                                    StmtItemLine = StmtItemLine & ",CustomField2"
                                    ValueItemLine = ValueItemLine & ",@CustomField2"
                                End If
                                If dataComponentRecord.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", dataComponentRecord.CustomField3)
                                    StmtItemLine = StmtItemLine & ",CustomField3"
                                    ValueItemLine = ValueItemLine & ",@CustomField3"
                                End If
                                If dataComponentRecord.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", dataComponentRecord.CustomField4)
                                    StmtItemLine = StmtItemLine & ",CustomField4"
                                    ValueItemLine = ValueItemLine & ",@CustomField4"
                                End If
                                If dataComponentRecord.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", dataComponentRecord.CustomField5)
                                    StmtItemLine = StmtItemLine & ",CustomField5"
                                    ValueItemLine = ValueItemLine & ",@CustomField5"
                                End If
                                If dataComponentRecord.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", dataComponentRecord.CustomField6)
                                    StmtItemLine = StmtItemLine & ",CustomField6"
                                    ValueItemLine = ValueItemLine & ",@CustomField6"
                                End If
                                If dataComponentRecord.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", dataComponentRecord.CustomField7)
                                    StmtItemLine = StmtItemLine & ",CustomField7"
                                    ValueItemLine = ValueItemLine & ",@CustomField7"
                                End If
                                If dataComponentRecord.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", dataComponentRecord.CustomField8)
                                    StmtItemLine = StmtItemLine & ",CustomField8"
                                    ValueItemLine = ValueItemLine & ",@CustomField8"
                                End If
                                If dataComponentRecord.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", dataComponentRecord.CustomField9)
                                    StmtItemLine = StmtItemLine & ",CustomField9"
                                    ValueItemLine = ValueItemLine & ",@CustomField9"
                                End If
                                If dataComponentRecord.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", dataComponentRecord.CustomField10)
                                    StmtItemLine = StmtItemLine & ",CustomField10"
                                    ValueItemLine = ValueItemLine & ",@CustomField10"
                                End If
                                If dataComponentRecord.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", dataComponentRecord.CustomField11)
                                    StmtItemLine = StmtItemLine & ",CustomField11"
                                    ValueItemLine = ValueItemLine & ",@CustomField11"
                                End If
                                If dataComponentRecord.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", dataComponentRecord.CustomField12)
                                    StmtItemLine = StmtItemLine & ",CustomField12"
                                    ValueItemLine = ValueItemLine & ",@CustomField12"
                                End If
                                If dataComponentRecord.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", dataComponentRecord.CustomField13)
                                    StmtItemLine = StmtItemLine & ",CustomField13"
                                    ValueItemLine = ValueItemLine & ",@CustomField13"
                                End If
                                If dataComponentRecord.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", dataComponentRecord.CustomField14)
                                    StmtItemLine = StmtItemLine & ",CustomField14"
                                    ValueItemLine = ValueItemLine & ",@CustomField14"
                                End If
                                If dataComponentRecord.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", dataComponentRecord.CustomField15)
                                    StmtItemLine = StmtItemLine & ",CustomField15"
                                    ValueItemLine = ValueItemLine & ",@CustomField15"
                                End If

                                If dataComponentRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", dataComponentRecord.PARENT_IDKEY)
                                    StmtItemLine = StmtItemLine & ",PARENT_IDKEY"
                                    ValueItemLine = ValueItemLine & ",@PARENT_IDKEY"
                                End If
                                ' A group row's GroupPARENT_IDKEY is copied from the group record.
                                ' The code does not set it.
                                If dataComponentRecord.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", dataComponentRecord.GroupPARENT_IDKEY)
                                    StmtItemLine = StmtItemLine & ",GroupPARENT_IDKEY"
                                    ValueItemLine = ValueItemLine & ",@GroupPARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means unset, so the column is left out.
                                If dataComponentRecord.SeqNum <> -1 Then
                                    ' SeqNum follows the same -1 rule as lines and linked
                                    ' transactions.
                                    .Parameters.AddWithValue("@SeqNum", dataComponentRecord.SeqNum.ToString)
                                    StmtItemLine = StmtItemLine & ",SeqNum"
                                    ValueItemLine = ValueItemLine & ",@SeqNum"
                                End If

                                ' The assembled text names only the non-empty group fields, in the
                                ' order they were checked.
                                SQLStmt = SQLStmt & StmtItemLine.TrimStart(","c) & " ) " & "VALUES ( " & ValueItemLine.TrimStart(","c) & " )"

                                .Connection = oConnAccess
                                .CommandType = System.Data.CommandType.Text

                                .CommandText = SQLStmt
                            End With

                            commandAccess.ExecuteNonQuery()

                            ' Disposed before the member-line loop reassigns the commandAccess
                            ' field.
                            commandAccess.Dispose()

                            ' Lines belonging to a group are written to estimatelineret, the same
                            ' table as ungrouped lines. They are written right after their group
                            ' row and inside the same Try, so a failing line also stops the
                            ' remaining groups of this estimate.
                            For Each esRet As EstimateLineRet In dataComponentRecord.estimateLineRetList


                                ' Member lines advance the same counter that the groups use.
                                iCounter = iCounter + 1
                                RaiseEvent RecordEvent(iCounter, listCount)

                                ' Reusing StmtItemLine, ValueItemLine and SQLStmt overwrites the
                                ' group's statement, so from here a failure log shows the member
                                ' line's insert.
                                StmtItemLine = ""
                                ValueItemLine = ""
                                ' The column set matches the ungrouped line pass, so grouped and
                                ' ungrouped rows in estimatelineret share one layout.
                                SQLStmt = "INSERT INTO estimatelineret ( "
                                commandAccess = New OleDbCommand()
                                With commandAccess
                                    .Parameters.Clear()

                                    ' Member lines take the same leading-comma handling as
                                    ' ungrouped lines when TxnLineID is empty.
                                    If esRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", esRet.TxnLineID)
                                        StmtItemLine = StmtItemLine & "TxnLineID"
                                        ValueItemLine = ValueItemLine & "@TxnLineID"
                                    End If
                                    If esRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", esRet.ItemRef_ListID)
                                        StmtItemLine = StmtItemLine & ",ItemRef_ListID"
                                        ValueItemLine = ValueItemLine & ",@ItemRef_ListID"
                                    End If
                                    If esRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", esRet.ItemRef_FullName)
                                        StmtItemLine = StmtItemLine & ",ItemRef_FullName"
                                        ValueItemLine = ValueItemLine & ",@ItemRef_FullName"
                                    End If
                                    If esRet.Desc <> "" Then
                                        ' Desc is bracketed here as well because it is a reserved
                                        ' word in Access SQL.
                                        .Parameters.AddWithValue("@FooDesc", esRet.Desc)
                                        StmtItemLine = StmtItemLine & ",[Desc]"
                                        ValueItemLine = ValueItemLine & ",@FooDesc"
                                    End If
                                    If esRet.Quantity <> "" Then
                                        ' Member quantities use the invariant culture, as in the
                                        ' line pass.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(esRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        StmtItemLine = StmtItemLine & ",Quantity"
                                        ValueItemLine = ValueItemLine & ",@Quantity"
                                    End If
                                    If esRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", esRet.UnitOfMeasure)
                                        StmtItemLine = StmtItemLine & ",UnitOfMeasure"
                                        ValueItemLine = ValueItemLine & ",@UnitOfMeasure"
                                    End If
                                    If esRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", esRet.OverrideUOMSetRef_ListID)
                                        StmtItemLine = StmtItemLine & ",OverrideUOMSetRef_ListID"
                                        ValueItemLine = ValueItemLine & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If esRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", esRet.OverrideUOMSetRef_FullName)
                                        StmtItemLine = StmtItemLine & ",OverrideUOMSetRef_FullName"
                                        ValueItemLine = ValueItemLine & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    ' Member rates are decimals, parsed like the ungrouped lines.
                                    If esRet.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(esRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                        StmtItemLine = StmtItemLine & ",Rate"
                                        ValueItemLine = ValueItemLine & ",@Rate"
                                    End If
                                    If esRet.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(esRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                        StmtItemLine = StmtItemLine & ",RatePercent"
                                        ValueItemLine = ValueItemLine & ",@RatePercent"
                                    End If
                                    If esRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", esRet.ClassRef_ListID)
                                        StmtItemLine = StmtItemLine & ",ClassRef_ListID"
                                        ValueItemLine = ValueItemLine & ",@ClassRef_ListID"
                                    End If
                                    If esRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", esRet.ClassRef_FullName)
                                        StmtItemLine = StmtItemLine & ",ClassRef_FullName"
                                        ValueItemLine = ValueItemLine & ",@ClassRef_FullName"
                                    End If
                                    ' Member Amount and TaxAmount are stored as decimals, even
                                    ' though TaxAmount is never sent in the XML.
                                    If esRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(esRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        StmtItemLine = StmtItemLine & ",Amount"
                                        ValueItemLine = ValueItemLine & ",@Amount"
                                    End If
                                    If esRet.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(esRet.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                        StmtItemLine = StmtItemLine & ",TaxAmount"
                                        ValueItemLine = ValueItemLine & ",@TaxAmount"
                                    End If
                                    ' Member site and location references are stored without the
                                    ' version and preference gates used by the XML builders.
                                    If esRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", esRet.InvSiteRef_ListID)
                                        StmtItemLine = StmtItemLine & ",InvSiteRef_ListID"
                                        ValueItemLine = ValueItemLine & ",@InvSiteRef_ListID"
                                    End If
                                    If esRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", esRet.InvSiteRef_FullName)
                                        StmtItemLine = StmtItemLine & ",InvSiteRef_FullName"
                                        ValueItemLine = ValueItemLine & ",@InvSiteRef_FullName"
                                    End If
                                    If esRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", esRet.InvSiteLocRef_ListID)
                                        StmtItemLine = StmtItemLine & ",InvSiteLocRef_ListID"
                                        ValueItemLine = ValueItemLine & ",@InvSiteLocRef_ListID"
                                    End If
                                    If esRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", esRet.InvSiteLocRef_FullName)
                                        StmtItemLine = StmtItemLine & ",InvSiteLocRef_FullName"
                                        ValueItemLine = ValueItemLine & ",@InvSiteLocRef_FullName"
                                    End If
                                    If esRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", esRet.SalesTaxCodeRef_ListID)
                                        StmtItemLine = StmtItemLine & ",SalesTaxCodeRef_ListID"
                                        ValueItemLine = ValueItemLine & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If esRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", esRet.SalesTaxCodeRef_FullName)
                                        StmtItemLine = StmtItemLine & ",SalesTaxCodeRef_FullName"
                                        ValueItemLine = ValueItemLine & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If esRet.MarkupRate <> "" Then
                                        .Parameters.AddWithValue("@MarkupRate", Convert.ToDecimal(esRet.MarkupRate, Globalization.CultureInfo.InvariantCulture))
                                        StmtItemLine = StmtItemLine & ",MarkupRate"
                                        ValueItemLine = ValueItemLine & ",@MarkupRate"
                                    End If
                                    If esRet.MarkupRatePercent <> "" Then
                                        .Parameters.AddWithValue("@MarkupRatePercent", Convert.ToDecimal(esRet.MarkupRatePercent, Globalization.CultureInfo.InvariantCulture))
                                        StmtItemLine = StmtItemLine & ",MarkupRatePercent"
                                        ValueItemLine = ValueItemLine & ",@MarkupRatePercent"
                                    End If
                                    If esRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", esRet.Other1)
                                        StmtItemLine = StmtItemLine & ",Other1"
                                        ValueItemLine = ValueItemLine & ",@Other1"
                                    End If
                                    If esRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", esRet.Other2)
                                        StmtItemLine = StmtItemLine & ",Other2"
                                        ValueItemLine = ValueItemLine & ",@Other2"
                                    End If
                                    If esRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", esRet.CustomField1)
                                        StmtItemLine = StmtItemLine & ",CustomField1"
                                        ValueItemLine = ValueItemLine & ",@CustomField1"
                                    End If
                                    If esRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", esRet.CustomField2)
                                        StmtItemLine = StmtItemLine & ",CustomField2"
                                        ValueItemLine = ValueItemLine & ",@CustomField2"
                                    End If
                                    If esRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", esRet.CustomField3)
                                        StmtItemLine = StmtItemLine & ",CustomField3"
                                        ValueItemLine = ValueItemLine & ",@CustomField3"
                                    End If
                                    If esRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", esRet.CustomField4)
                                        StmtItemLine = StmtItemLine & ",CustomField4"
                                        ValueItemLine = ValueItemLine & ",@CustomField4"
                                    End If
                                    If esRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", esRet.CustomField5)
                                        StmtItemLine = StmtItemLine & ",CustomField5"
                                        ValueItemLine = ValueItemLine & ",@CustomField5"
                                    End If
                                    If esRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", esRet.CustomField6)
                                        StmtItemLine = StmtItemLine & ",CustomField6"
                                        ValueItemLine = ValueItemLine & ",@CustomField6"
                                    End If
                                    If esRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", esRet.CustomField7)
                                        StmtItemLine = StmtItemLine & ",CustomField7"
                                        ValueItemLine = ValueItemLine & ",@CustomField7"
                                    End If
                                    If esRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", esRet.CustomField8)
                                        StmtItemLine = StmtItemLine & ",CustomField8"
                                        ValueItemLine = ValueItemLine & ",@CustomField8"
                                    End If
                                    If esRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", esRet.CustomField9)
                                        StmtItemLine = StmtItemLine & ",CustomField9"
                                        ValueItemLine = ValueItemLine & ",@CustomField9"
                                    End If
                                    If esRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", esRet.CustomField10)
                                        StmtItemLine = StmtItemLine & ",CustomField10"
                                        ValueItemLine = ValueItemLine & ",@CustomField10"
                                    End If
                                    If esRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", esRet.CustomField11)
                                        StmtItemLine = StmtItemLine & ",CustomField11"
                                        ValueItemLine = ValueItemLine & ",@CustomField11"
                                    End If
                                    If esRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", esRet.CustomField12)
                                        StmtItemLine = StmtItemLine & ",CustomField12"
                                        ValueItemLine = ValueItemLine & ",@CustomField12"
                                    End If
                                    If esRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", esRet.CustomField13)
                                        StmtItemLine = StmtItemLine & ",CustomField13"
                                        ValueItemLine = ValueItemLine & ",@CustomField13"
                                    End If
                                    If esRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", esRet.CustomField14)
                                        StmtItemLine = StmtItemLine & ",CustomField14"
                                        ValueItemLine = ValueItemLine & ",@CustomField14"
                                    End If
                                    If esRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", esRet.CustomField15)
                                        StmtItemLine = StmtItemLine & ",CustomField15"
                                        ValueItemLine = ValueItemLine & ",@CustomField15"
                                    End If

                                    ' The member's PARENT_IDKEY and GroupPARENT_IDKEY are copied
                                    ' from the EstimateLineRet as they stand. Nothing here derives
                                    ' GroupPARENT_IDKEY from the group row just written.
                                    If esRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", esRet.PARENT_IDKEY)
                                        StmtItemLine = StmtItemLine & ",PARENT_IDKEY"
                                        ValueItemLine = ValueItemLine & ",@PARENT_IDKEY"
                                    End If
                                    If esRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", esRet.GroupPARENT_IDKEY)
                                        StmtItemLine = StmtItemLine & ",GroupPARENT_IDKEY"
                                        ValueItemLine = ValueItemLine & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' A SeqNum of -1 means unset, so the column is left out.
                                    If esRet.SeqNum <> -1 Then
                                        ' Member SeqNum follows the same -1 rule.
                                        .Parameters.AddWithValue("@SeqNum", esRet.SeqNum.ToString)
                                        StmtItemLine = StmtItemLine & ",SeqNum"
                                        ValueItemLine = ValueItemLine & ",@SeqNum"
                                    End If

                                    ' The assembled text matches the ungrouped line format, for
                                    ' example "INSERT INTO estimatelineret ( TxnLineID,Amount )
                                    ' VALUES ( @TxnLineID,@Amount )".
                                    SQLStmt = SQLStmt & StmtItemLine.TrimStart(","c) & " ) " & "VALUES ( " & ValueItemLine.TrimStart(","c) & " )"

                                    .Connection = oConnAccess
                                    .CommandType = System.Data.CommandType.Text

                                    .CommandText = SQLStmt
                                End With

                                ' A failure here leaves the group row and any earlier member lines
                                ' of this estimate in place.
                                commandAccess.ExecuteNonQuery()

                                commandAccess.Dispose()

                            Next

                        Next

                    Catch exADD As Exception
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' SQLStmt is whichever insert, for a group or a member line, was being
                        ' built when the error came.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dataRecord.TxnID & ". " & _
                                  SQLStmt & " " & exADD.Message, gMyName, False)
                        ' A failure in a group or in one of its member lines ends this estimate's
                        ' group pass. The next estimate is still processed.
                        NewError(TableNameQB, "Populating Access", exADD.Message, "")

                    End Try
                Else
                    ' Member lines are not touched here. When an estimate has no groups, its
                    ' stored lines were already handled by the line pass.
                    Call DeleteChildRecordFromDB("estimatelinegroupret", dataRecord.TxnID)
                End If
            Next dataRecord
        End If


    End Sub

#End Region

End Class
