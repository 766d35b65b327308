Option Strict Off
Option Explicit On

Partial Public Class Estimates
    ''' <summary>
    ''' Writes each estimate to the estimate table: an update when the COUNT finds its TxnID,
    ''' otherwise an insert. When sub-tables are enabled, each estimate's linked transactions, lines
    ''' and groups are then deleted and written again. Each estimate's errors are logged and do not
    ''' stop the rest. gCancel is checked once per estimate in every pass.
    ''' </summary>
    Private Sub SQLServerPopulate(_estimateList As List(Of Estimate))
        ' isql holds the statement being built and is shared by the parent pass and all three
        ' child passes. Every Catch logs it, so the logged text is whatever was last assigned.
        ' That can be a partly built UPDATE when a conversion throws midway. In a child pass it
        ' can be a statement from an earlier row or estimate, when the failure comes before the
        ' current row's INSERT text is set.
        Dim isql As String = ""
        ' Holds only the COUNT text and is read only by the COUNT command, so it never appears in
        ' the error log.
        Dim iSQLSelect As String = ""
        ' iSQLInsert collects column names and iSQLValue the matching parameter placeholders for
        ' whichever INSERT is being built. Both are cleared before each insert, in the parent pass
        ' and for every child row, so columns from one row never carry into the next statement.
        ' The update path does not use them.
        Dim iSQLInsert As String = ""
        Dim iSQLValue As String = ""
        ' Starts at 0 and is declared outside the loop. When the COUNT query below is skipped, the
        ' value from the previous estimate is kept. For the first estimate that value is 0, which
        ' means insert.
        Dim iExist As Object = 0
        ' This first pass writes only the estimate table. Child tables are not touched until every
        ' estimate in the list has been through this loop, so while it runs they still hold what
        ' they held before the call.
        For Each qbEstimate In _estimateList
            ' The Try covers one estimate at a time. An exception from the COUNT, from any text
            ' conversion, or from the UPDATE or INSERT lands in the Catch below, and the loop
            ' moves on to the next estimate. There is no Finally, so the Exit Sub for a cancel
            ' leaves at once.
            Try
                'for user cancel
                If gCancel = True Then
                    ' Exiting here skips the remaining estimates and all three child passes. Rows
                    ' already written for earlier estimates stay.
                    RaiseEvent CancelEvent()
                    ' The cancel check comes before any counter moves. A cancelled estimate is
                    ' therefore not counted in gRecordSent, and gRowsAdded and gRowsUpdated
                    ' reflect only the estimates written before the cancel.
                    Exit Sub
                End If
                ' Counts every estimate attempted, including ones that later fail. With 10
                ' estimates, the third reports 3 of 10.
                gRecordSent = gRecordSent + 1
                isql = ""
                ' The status text is the same for every estimate; the progress numbers reach
                ' listeners only through the RecordEvent that follows.
                RaiseEvent StatusEvent("Sending to database: Estimate")

                ' gtotalRecord is read here but never changed in this method, so the ratio shown
                ' depends on the value it already holds when the method is called. With
                ' gtotalRecord at 10 and gRecordSent at 2 before this estimate, listeners receive
                ' 3 and 10.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The COUNT runs only when user data fields are supported, no append data is
                ' set or a refresh is writing. Otherwise iExist is not refreshed for this estimate.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The query text is fixed and TxnID travels only as a parameter, so the same
                    ' statement text is used for every estimate whatever characters the TxnID
                    ' contains.
                    iSQLSelect = "SELECT COUNT(*) FROM estimate WHERE TxnID = @TxnID"
                    'check if in SDK database
                    commandSQL = New SqlClient.SqlCommand(iSQLSelect, oConnSQL)
                    ' A Nothing TxnID is replaced by an empty string. SqlClient reports a
                    ' parameter whose Value is Nothing as not supplied.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(qbEstimate.TxnID, ""))
                    ' ExecuteScalar returns the first column of the first row, boxed as Object.
                    ' COUNT(*) always yields exactly one row, so the value is a number, 0 when no
                    ' row has this TxnID, and never Nothing. With Option Strict Off, the later
                    ' iExist > 0 comparison on this Object is resolved at run time.
                    iExist = commandSQL.ExecuteScalar
                    ' If ExecuteScalar throws, this Dispose is skipped. The Catch below then
                    ' disposes the COUNT command through commandSQL, since that field still refers
                    ' to it.
                    commandSQL.Dispose()
                End If


                ' Any matching row, even more than one, sends the estimate to the update path. The
                ' UPDATE then changes every row carrying this TxnID.
                If iExist > 0 Then
                    ' Only the TimeCreated clause has no leading comma; the comma left in front
                    ' when TimeCreated is empty is removed below. Each field is written only when
                    ' its text is non-empty, so an empty value never clears a column that is
                    ' already stored.
                    isql = "UPDATE estimate Set "
                    ' The update command is created without text or connection. Parameters are
                    ' added while the SET list grows, and the finished text and the connection are
                    ' attached only at the end, once every field has been checked. SqlClient pairs
                    ' parameters with the text by name when the command runs, so the order in
                    ' which they are added does not matter.
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' Every <> "" test in this method is also false for Nothing, because VB's
                        ' string comparison treats Nothing as an empty string. A text property
                        ' left as Nothing is therefore skipped exactly like one holding empty
                        ' text.
                        If qbEstimate.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, so day and month
                            ' order follows the machine's settings. AddWithValue types a DateTime
                            ' as SQL datetime, which rejects dates before 1753. A parse or range
                            ' failure is caught below, and the estimate is skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbEstimate.TimeCreated))
                            ' When TimeCreated is present, every later clause follows it as
                            ' ,Name=@Name. With TimeCreated and EditSequence set, the text so far
                            ' reads UPDATE estimate Set
                            ' TimeCreated=@TimeCreated,EditSequence=@EditSequence.
                            isql = isql & "TimeCreated=@TimeCreated"
                        End If
                        ' A conversion that throws stops the build partway. If TimeCreated was
                        ' present and TimeModified cannot be parsed, the Catch logs isql as UPDATE
                        ' estimate Set TimeCreated=@TimeCreated. Nothing is written for this
                        ' estimate, because the command never runs.
                        If qbEstimate.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbEstimate.TimeModified))
                            isql = isql & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is passed as the string it arrives as, with no conversion.
                        ' AddWithValue gives a String parameter the nvarchar type, sized from the
                        ' text, and the server converts it to the column's type if the two differ.
                        If qbEstimate.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbEstimate.EditSequence)
                            isql = isql & ",EditSequence=@EditSequence"
                        End If
                        If qbEstimate.TxnNumber <> "" Then
                            ' Integer.Parse throws on text that is not a whole number or that
                            ' exceeds 2,147,483,647. The Catch below then skips the whole
                            ' estimate.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(qbEstimate.TxnNumber))
                            isql = isql & ",TxnNumber=@TxnNumber"
                        End If
                        ' Each ListID and FullName pair is updated independently. Suppose an
                        ' estimate arrives with CustomerRef_FullName set but CustomerRef_ListID
                        ' empty. Only the name column changes, and the stored ListID keeps
                        ' whatever it held before, so the stored pair is only as consistent as the
                        ' values that arrive together.
                        If qbEstimate.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", qbEstimate.CustomerRef_ListID)
                            isql = isql & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If qbEstimate.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", qbEstimate.CustomerRef_FullName)
                            isql = isql & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If qbEstimate.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", qbEstimate.ClassRef_ListID)
                            isql = isql & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If qbEstimate.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", qbEstimate.ClassRef_FullName)
                            isql = isql & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If qbEstimate.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", qbEstimate.TemplateRef_ListID)
                            isql = isql & ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If
                        If qbEstimate.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", qbEstimate.TemplateRef_FullName)
                            isql = isql & ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If
                        ' Convert.ToDateTime keeps any time of day in the text; text holding only
                        ' a date becomes that date at midnight. TimeCreated, TimeModified and
                        ' DueDate go through the same call and the same culture rule, so all four
                        ' date columns parse alike.
                        If qbEstimate.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(qbEstimate.TxnDate))
                            isql = isql & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber stays text and is never converted to a number, so leading
                        ' zeros and letters survive: 007 is stored as 007, not 7.
                        If qbEstimate.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", qbEstimate.RefNumber)
                            isql = isql & ",RefNumber=@RefNumber"
                        End If
                        ' Address lines follow the same non-empty rule as every other field, which
                        ' matters most for multi-line addresses. If the stored address had three
                        ' lines and the new one has two, Addr1 and Addr2 are overwritten while
                        ' Addr3 keeps the old third line.
                        If qbEstimate.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", qbEstimate.BillAddress_Addr1)
                            isql = isql & ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If
                        If qbEstimate.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", qbEstimate.BillAddress_Addr2)
                            isql = isql & ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If
                        If qbEstimate.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", qbEstimate.BillAddress_Addr3)
                            isql = isql & ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If
                        If qbEstimate.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", qbEstimate.BillAddress_Addr4)
                            isql = isql & ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If
                        If qbEstimate.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", qbEstimate.BillAddress_Addr5)
                            isql = isql & ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If
                        ' City, State and Country are free text here. Nothing checks them against
                        ' each other or against a list of known values.
                        If qbEstimate.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", qbEstimate.BillAddress_City)
                            isql = isql & ",BillAddress_City=@BillAddress_City"
                        End If
                        If qbEstimate.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", qbEstimate.BillAddress_State)
                            isql = isql & ",BillAddress_State=@BillAddress_State"
                        End If
                        ' Postal codes are kept as text, so a code beginning with 0 keeps that
                        ' zero.
                        If qbEstimate.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", qbEstimate.BillAddress_PostalCode)
                            isql = isql & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If
                        If qbEstimate.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", qbEstimate.BillAddress_Country)
                            isql = isql & ",BillAddress_Country=@BillAddress_Country"
                        End If
                        If qbEstimate.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", qbEstimate.BillAddress_Note)
                            isql = isql & ",BillAddress_Note=@BillAddress_Note"
                        End If
                        ' The ship-address clauses mirror the bill-address ones. The order of SET
                        ' clauses has no effect on the result; what matters is that each column
                        ' and each parameter name is added at most once per command.
                        If qbEstimate.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", qbEstimate.ShipAddress_Addr1)
                            isql = isql & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If

                        If qbEstimate.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", qbEstimate.ShipAddress_Addr2)
                            isql = isql & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If

                        If qbEstimate.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", qbEstimate.ShipAddress_Addr3)
                            isql = isql & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If

                        If qbEstimate.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", qbEstimate.ShipAddress_Addr4)
                            isql = isql & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If

                        If qbEstimate.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", qbEstimate.ShipAddress_Addr5)
                            isql = isql & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If

                        If qbEstimate.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", qbEstimate.ShipAddress_City)
                            isql = isql & ",ShipAddress_City=@ShipAddress_City"
                        End If

                        If qbEstimate.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", qbEstimate.ShipAddress_State)
                            isql = isql & ",ShipAddress_State=@ShipAddress_State"
                        End If

                        If qbEstimate.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", qbEstimate.ShipAddress_PostalCode)
                            isql = isql & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If

                        If qbEstimate.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", qbEstimate.ShipAddress_Country)
                            isql = isql & ",ShipAddress_Country=@ShipAddress_Country"
                        End If

                        If qbEstimate.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", qbEstimate.ShipAddress_Note)
                            isql = isql & ",ShipAddress_Note=@ShipAddress_Note"
                        End If

                        If qbEstimate.IsActive <> "" Then
                            ' Convert.ToBoolean on a string accepts only "true" or "false", in any
                            ' case and with surrounding spaces. Text such as "1" or "0" throws,
                            ' and the estimate is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbEstimate.IsActive))
                            isql = isql & ",IsActive=@IsActive"
                        End If

                        ' PONumber, like RefNumber, is passed as text without any numeric parsing.
                        If qbEstimate.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", qbEstimate.PONumber)
                            isql = isql & ",PONumber=@PONumber"
                        End If

                        If qbEstimate.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", qbEstimate.TermsRef_ListID)
                            isql = isql & ",TermsRef_ListID=@TermsRef_ListID"
                        End If

                        If qbEstimate.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", qbEstimate.TermsRef_FullName)
                            isql = isql & ",TermsRef_FullName=@TermsRef_FullName"
                        End If

                        ' DueDate is parsed with the machine's culture like the other dates. Text
                        ' that does not parse as a date costs the estimate its whole update, not
                        ' just this column, since the exception ends the build before the command
                        ' runs.
                        If qbEstimate.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(qbEstimate.DueDate))
                            isql = isql & ",DueDate=@DueDate"
                        End If

                        If qbEstimate.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", qbEstimate.SalesRepRef_ListID)
                            isql = isql & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If

                        If qbEstimate.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", qbEstimate.SalesRepRef_FullName)
                            isql = isql & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If

                        If qbEstimate.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", qbEstimate.FOB)
                            isql = isql & ",FOB=@FOB"
                        End If

                        If qbEstimate.Subtotal <> "" Then
                            ' Convert.ToDecimal uses the invariant culture's separators, so "12.5"
                            ' reads as 12.5 whatever the machine's regional settings.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(qbEstimate.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            isql = isql & ",Subtotal=@Subtotal"
                        End If

                        If qbEstimate.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", qbEstimate.ItemSalesTaxRef_ListID)
                            isql = isql & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If

                        If qbEstimate.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", qbEstimate.ItemSalesTaxRef_FullName)
                            isql = isql & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If

                        ' SalesTaxPercentage goes through the same invariant parse as the money
                        ' fields. That parse accepts a decimal point, thousands separators,
                        ' surrounding spaces and a leading or trailing sign, but not a percent
                        ' sign or an exponent. So 7.25 becomes 7.25, while 7.25% throws and sends
                        ' the estimate to the Catch.
                        If qbEstimate.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(qbEstimate.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            isql = isql & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        ' The same parse accepts a trailing sign, so 5- reads as -5. It also reads
                        ' 1,234.50 as 1234.50, because the comma is taken as the invariant
                        ' thousands separator.
                        If qbEstimate.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(qbEstimate.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            isql = isql & ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        ' TotalAmount is stored as it arrives; nothing here checks it against
                        ' Subtotal plus SalesTaxTotal.
                        If qbEstimate.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(qbEstimate.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            isql = isql & ",TotalAmount=@TotalAmount"
                        End If

                        ' CurrencyRef_ListID and CurrencyRef_FullName are updated only when
                        ' present. A row can therefore keep a currency reference from an earlier
                        ' write while its ExchangeRate changes.
                        If qbEstimate.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", qbEstimate.CurrencyRef_ListID)
                            isql = isql & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If qbEstimate.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", qbEstimate.CurrencyRef_FullName)
                            isql = isql & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        ' ExchangeRate uses the same parse, so a value written with an exponent,
                        ' such as 1E-3, throws instead of being read as 0.001.
                        If qbEstimate.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(qbEstimate.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            isql = isql & ",ExchangeRate=@ExchangeRate"
                        End If

                        ' TotalAmountInHomeCurrency is likewise taken as sent; it is not derived
                        ' here from TotalAmount and ExchangeRate.
                        If qbEstimate.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(qbEstimate.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            isql = isql & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        ' Memo is passed as text of any length, and AddWithValue sizes the
                        ' parameter from the string. When the text is longer than the column
                        ' allows, the server rejects the statement and the estimate goes to the
                        ' Catch.
                        If qbEstimate.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", qbEstimate.Memo)
                            isql = isql & ",Memo=@Memo"
                        End If

                        If qbEstimate.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", qbEstimate.CustomerMsgRef_ListID)
                            isql = isql & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If

                        If qbEstimate.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", qbEstimate.CustomerMsgRef_FullName)
                            isql = isql & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If

                        ' IsToBeEmailed and IsTaxIncluded use the same true-or-false parse as
                        ' IsActive. A value the parse rejects costs the whole estimate's update.
                        If qbEstimate.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(qbEstimate.IsToBeEmailed))
                            isql = isql & ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        If qbEstimate.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(qbEstimate.IsTaxIncluded))
                            isql = isql & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' ExternalGUID is stored as the text given and never parsed as a Guid, so
                        ' its format, with braces or without, passes through unchanged.
                        If qbEstimate.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", qbEstimate.ExternalGUID)
                            isql = isql & ",ExternalGUID=@ExternalGUID"
                        End If

                        If qbEstimate.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", qbEstimate.CustSalesTaxCodeRef_ListID)
                            isql = isql & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If

                        If qbEstimate.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", qbEstimate.CustSalesTaxCodeRef_FullName)
                            isql = isql & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If

                        If qbEstimate.Other <> "" Then
                            .Parameters.AddWithValue("@Other", qbEstimate.Other)
                            isql = isql & ",Other=@Other"
                        End If

                        ' The fifteen custom fields each get the same non-empty test. If
                        ' CustomField3 held text in the table and now arrives empty, no
                        ' CustomField3 clause is added and the old text remains.
                        If qbEstimate.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", qbEstimate.CustomField1)
                            isql = isql & ",CustomField1=@CustomField1"
                        End If

                        If qbEstimate.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", qbEstimate.CustomField2)
                            isql = isql & ",CustomField2=@CustomField2"
                        End If

                        If qbEstimate.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", qbEstimate.CustomField3)
                            isql = isql & ",CustomField3=@CustomField3"
                        End If

                        If qbEstimate.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", qbEstimate.CustomField4)
                            isql = isql & ",CustomField4=@CustomField4"
                        End If

                        If qbEstimate.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", qbEstimate.CustomField5)
                            isql = isql & ",CustomField5=@CustomField5"
                        End If

                        If qbEstimate.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", qbEstimate.CustomField6)
                            isql = isql & ",CustomField6=@CustomField6"
                        End If

                        If qbEstimate.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", qbEstimate.CustomField7)
                            isql = isql & ",CustomField7=@CustomField7"
                        End If

                        If qbEstimate.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", qbEstimate.CustomField8)
                            isql = isql & ",CustomField8=@CustomField8"
                        End If

                        If qbEstimate.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", qbEstimate.CustomField9)
                            isql = isql & ",CustomField9=@CustomField9"
                        End If

                        If qbEstimate.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", qbEstimate.CustomField10)
                            isql = isql & ",CustomField10=@CustomField10"
                        End If

                        If qbEstimate.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", qbEstimate.CustomField11)
                            isql = isql & ",CustomField11=@CustomField11"
                        End If

                        If qbEstimate.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", qbEstimate.CustomField12)
                            isql = isql & ",CustomField12=@CustomField12"
                        End If

                        If qbEstimate.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", qbEstimate.CustomField13)
                            isql = isql & ",CustomField13=@CustomField13"
                        End If

                        If qbEstimate.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", qbEstimate.CustomField14)
                            isql = isql & ",CustomField14=@CustomField14"
                        End If

                        If qbEstimate.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", qbEstimate.CustomField15)
                            isql = isql & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is set to an empty string on every update, whatever it held. The
                        ' insert path does not name this column.
                        .Parameters.AddWithValue("@LSData", "")
                        isql = isql & ",LSData=@LSData"
                        ' Take the case where TimeCreated is empty and only EditSequence is set.
                        ' The text so far is UPDATE estimate Set
                        ' ,EditSequence=@EditSequence,LSData=@LSData, and the Replace turns it
                        ' into UPDATE estimate Set EditSequence=@EditSequence,LSData=@LSData.
                        ' Because the LSData clause is always present, the SET list is never empty
                        ' even when every field is blank.
                        isql = isql.Replace("UPDATE estimate Set ,", "UPDATE estimate Set ")

                        ' UserData is appended after the Replace. It always follows the LSData
                        ' clause, so it always needs its leading comma. Whether the COUNT ran for
                        ' this estimate does not affect this clause.
                        If qbEstimate.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbEstimate.UserData)
                            isql = isql & ",UserData=@UserData"
                        End If

                        ' The WHERE parameter uses the same Nothing-to-empty substitution as the
                        ' COUNT. When the COUNT ran for this estimate, the update therefore
                        ' targets exactly the rows it counted.
                        .Parameters.AddWithValue("@TxnID", If(qbEstimate.TxnID, ""))
                        isql = isql & " WHERE TxnID=@TxnID"

                        ' The command only borrows oConnSQL, which must already be open. This
                        ' method never opens or closes it.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = isql
                    End With
                    ' Unlike the child passes, no BEGIN TRANSACTION surrounds the parent write;
                    ' the UPDATE runs as a single statement.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Reached only if the UPDATE did not throw. The count also rises when no row
                    ' was actually changed.
                    gRowsUpdated = gRowsUpdated + 1
                Else 'insert
                    iSQLInsert = ""
                    iSQLValue = ""
                    ' The opening parenthesis is part of the fixed prefix. The column list and the
                    ' VALUES clause are attached in one step, after every field has been checked.
                    isql = "INSERT INTO estimate ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' TxnID is the only column added without a leading comma; the comma left
                        ' in front when TxnID is empty is trimmed when the statement is built.
                        If qbEstimate.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", qbEstimate.TxnID)
                            iSQLInsert = iSQLInsert & "TxnID"
                            iSQLValue = iSQLValue & "@TxnID"
                        End If

                        ' The insert path applies the same conversions as the update path, field
                        ' for field. Text accepted by one path is accepted by the other, and a
                        ' value that throws fails the estimate on either path.
                        If qbEstimate.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbEstimate.TimeCreated))
                            iSQLInsert = iSQLInsert & ",TimeCreated"
                            iSQLValue = iSQLValue & ",@TimeCreated"
                        End If

                        If qbEstimate.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbEstimate.TimeModified))
                            iSQLInsert = iSQLInsert & ",TimeModified"
                            iSQLValue = iSQLValue & ",@TimeModified"
                        End If

                        If qbEstimate.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbEstimate.EditSequence)
                            iSQLInsert = iSQLInsert & ",EditSequence"
                            iSQLValue = iSQLValue & ",@EditSequence"
                        End If

                        If qbEstimate.TxnNumber <> "" Then
                            ' Integer.Parse uses the current culture with the integer style, which
                            ' allows surrounding spaces and a leading sign. So ' 42 ' becomes 42
                            ' and -7 becomes -7, while 4.0 and 1,000 both throw.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(qbEstimate.TxnNumber))
                            iSQLInsert = iSQLInsert & ",TxnNumber"
                            iSQLValue = iSQLValue & ",@TxnNumber"
                        End If

                        If qbEstimate.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", qbEstimate.CustomerRef_ListID)
                            iSQLInsert = iSQLInsert & ",CustomerRef_ListID"
                            iSQLValue = iSQLValue & ",@CustomerRef_ListID"
                        End If

                        If qbEstimate.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", qbEstimate.CustomerRef_FullName)
                            iSQLInsert = iSQLInsert & ",CustomerRef_FullName"
                            iSQLValue = iSQLValue & ",@CustomerRef_FullName"
                        End If

                        If qbEstimate.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", qbEstimate.ClassRef_ListID)
                            iSQLInsert = iSQLInsert & ",ClassRef_ListID"
                            iSQLValue = iSQLValue & ",@ClassRef_ListID"
                        End If

                        If qbEstimate.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", qbEstimate.ClassRef_FullName)
                            iSQLInsert = iSQLInsert & ",ClassRef_FullName"
                            iSQLValue = iSQLValue & ",@ClassRef_FullName"
                        End If

                        If qbEstimate.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", qbEstimate.TemplateRef_ListID)
                            iSQLInsert = iSQLInsert & ",TemplateRef_ListID"
                            iSQLValue = iSQLValue & ",@TemplateRef_ListID"
                        End If

                        If qbEstimate.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", qbEstimate.TemplateRef_FullName)
                            iSQLInsert = iSQLInsert & ",TemplateRef_FullName"
                            iSQLValue = iSQLValue & ",@TemplateRef_FullName"
                        End If

                        If qbEstimate.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(qbEstimate.TxnDate))
                            iSQLInsert = iSQLInsert & ",TxnDate"
                            iSQLValue = iSQLValue & ",@TxnDate"
                        End If

                        If qbEstimate.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", qbEstimate.RefNumber)
                            iSQLInsert = iSQLInsert & ",RefNumber"
                            iSQLValue = iSQLValue & ",@RefNumber"
                        End If

                        ' On insert there is no older row to preserve. Leaving out an empty
                        ' address line simply lets that column take whatever the table supplies
                        ' for an omitted column.
                        If qbEstimate.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", qbEstimate.BillAddress_Addr1)
                            iSQLInsert = iSQLInsert & ",BillAddress_Addr1"
                            iSQLValue = iSQLValue & ",@BillAddress_Addr1"
                        End If

                        If qbEstimate.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", qbEstimate.BillAddress_Addr2)
                            iSQLInsert = iSQLInsert & ",BillAddress_Addr2"
                            iSQLValue = iSQLValue & ",@BillAddress_Addr2"
                        End If

                        If qbEstimate.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", qbEstimate.BillAddress_Addr3)
                            iSQLInsert = iSQLInsert & ",BillAddress_Addr3"
                            iSQLValue = iSQLValue & ",@BillAddress_Addr3"
                        End If

                        If qbEstimate.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", qbEstimate.BillAddress_Addr4)
                            iSQLInsert = iSQLInsert & ",BillAddress_Addr4"
                            iSQLValue = iSQLValue & ",@BillAddress_Addr4"
                        End If

                        If qbEstimate.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", qbEstimate.BillAddress_Addr5)
                            iSQLInsert = iSQLInsert & ",BillAddress_Addr5"
                            iSQLValue = iSQLValue & ",@BillAddress_Addr5"
                        End If

                        If qbEstimate.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", qbEstimate.BillAddress_City)
                            iSQLInsert = iSQLInsert & ",BillAddress_City"
                            iSQLValue = iSQLValue & ",@BillAddress_City"
                        End If

                        If qbEstimate.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", qbEstimate.BillAddress_State)
                            iSQLInsert = iSQLInsert & ",BillAddress_State"
                            iSQLValue = iSQLValue & ",@BillAddress_State"
                        End If

                        If qbEstimate.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", qbEstimate.BillAddress_PostalCode)
                            iSQLInsert = iSQLInsert & ",BillAddress_PostalCode"
                            iSQLValue = iSQLValue & ",@BillAddress_PostalCode"
                        End If

                        If qbEstimate.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", qbEstimate.BillAddress_Country)
                            iSQLInsert = iSQLInsert & ",BillAddress_Country"
                            iSQLValue = iSQLValue & ",@BillAddress_Country"
                        End If

                        If qbEstimate.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", qbEstimate.BillAddress_Note)
                            iSQLInsert = iSQLInsert & ",BillAddress_Note"
                            iSQLValue = iSQLValue & ",@BillAddress_Note"
                        End If

                        If qbEstimate.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", qbEstimate.ShipAddress_Addr1)
                            iSQLInsert = iSQLInsert & ",ShipAddress_Addr1"
                            iSQLValue = iSQLValue & ",@ShipAddress_Addr1"
                        End If

                        If qbEstimate.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", qbEstimate.ShipAddress_Addr2)
                            iSQLInsert = iSQLInsert & ",ShipAddress_Addr2"
                            iSQLValue = iSQLValue & ",@ShipAddress_Addr2"
                        End If

                        If qbEstimate.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", qbEstimate.ShipAddress_Addr3)
                            iSQLInsert = iSQLInsert & ",ShipAddress_Addr3"
                            iSQLValue = iSQLValue & ",@ShipAddress_Addr3"
                        End If

                        If qbEstimate.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", qbEstimate.ShipAddress_Addr4)
                            iSQLInsert = iSQLInsert & ",ShipAddress_Addr4"
                            iSQLValue = iSQLValue & ",@ShipAddress_Addr4"
                        End If

                        If qbEstimate.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", qbEstimate.ShipAddress_Addr5)
                            iSQLInsert = iSQLInsert & ",ShipAddress_Addr5"
                            iSQLValue = iSQLValue & ",@ShipAddress_Addr5"
                        End If

                        If qbEstimate.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", qbEstimate.ShipAddress_City)
                            iSQLInsert = iSQLInsert & ",ShipAddress_City"
                            iSQLValue = iSQLValue & ",@ShipAddress_City"
                        End If

                        If qbEstimate.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", qbEstimate.ShipAddress_State)
                            iSQLInsert = iSQLInsert & ",ShipAddress_State"
                            iSQLValue = iSQLValue & ",@ShipAddress_State"
                        End If

                        If qbEstimate.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", qbEstimate.ShipAddress_PostalCode)
                            iSQLInsert = iSQLInsert & ",ShipAddress_PostalCode"
                            iSQLValue = iSQLValue & ",@ShipAddress_PostalCode"
                        End If

                        If qbEstimate.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", qbEstimate.ShipAddress_Country)
                            iSQLInsert = iSQLInsert & ",ShipAddress_Country"
                            iSQLValue = iSQLValue & ",@ShipAddress_Country"
                        End If

                        If qbEstimate.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", qbEstimate.ShipAddress_Note)
                            iSQLInsert = iSQLInsert & ",ShipAddress_Note"
                            iSQLValue = iSQLValue & ",@ShipAddress_Note"
                        End If

                        If qbEstimate.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbEstimate.IsActive))
                            iSQLInsert = iSQLInsert & ",IsActive"
                            iSQLValue = iSQLValue & ",@IsActive"
                        End If

                        If qbEstimate.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", qbEstimate.PONumber)
                            iSQLInsert = iSQLInsert & ",PONumber"
                            iSQLValue = iSQLValue & ",@PONumber"
                        End If

                        If qbEstimate.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", qbEstimate.TermsRef_ListID)
                            iSQLInsert = iSQLInsert & ",TermsRef_ListID"
                            iSQLValue = iSQLValue & ",@TermsRef_ListID"
                        End If

                        If qbEstimate.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", qbEstimate.TermsRef_FullName)
                            iSQLInsert = iSQLInsert & ",TermsRef_FullName"
                            iSQLValue = iSQLValue & ",@TermsRef_FullName"
                        End If

                        If qbEstimate.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(qbEstimate.DueDate))
                            iSQLInsert = iSQLInsert & ",DueDate"
                            iSQLValue = iSQLValue & ",@DueDate"
                        End If

                        If qbEstimate.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", qbEstimate.SalesRepRef_ListID)
                            iSQLInsert = iSQLInsert & ",SalesRepRef_ListID"
                            iSQLValue = iSQLValue & ",@SalesRepRef_ListID"
                        End If

                        If qbEstimate.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", qbEstimate.SalesRepRef_FullName)
                            iSQLInsert = iSQLInsert & ",SalesRepRef_FullName"
                            iSQLValue = iSQLValue & ",@SalesRepRef_FullName"
                        End If

                        If qbEstimate.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", qbEstimate.FOB)
                            iSQLInsert = iSQLInsert & ",FOB"
                            iSQLValue = iSQLValue & ",@FOB"
                        End If

                        ' The money columns use the invariant culture while the date columns use
                        ' the current one. On a machine whose culture writes decimals with a
                        ' comma, 12,5 here is read as 125, not 12.5.
                        If qbEstimate.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(qbEstimate.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            iSQLInsert = iSQLInsert & ",Subtotal"
                            iSQLValue = iSQLValue & ",@Subtotal"
                        End If

                        If qbEstimate.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", qbEstimate.ItemSalesTaxRef_ListID)
                            iSQLInsert = iSQLInsert & ",ItemSalesTaxRef_ListID"
                            iSQLValue = iSQLValue & ",@ItemSalesTaxRef_ListID"
                        End If

                        If qbEstimate.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", qbEstimate.ItemSalesTaxRef_FullName)
                            iSQLInsert = iSQLInsert & ",ItemSalesTaxRef_FullName"
                            iSQLValue = iSQLValue & ",@ItemSalesTaxRef_FullName"
                        End If

                        If qbEstimate.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(qbEstimate.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            iSQLInsert = iSQLInsert & ",SalesTaxPercentage"
                            iSQLValue = iSQLValue & ",@SalesTaxPercentage"
                        End If

                        If qbEstimate.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(qbEstimate.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            iSQLInsert = iSQLInsert & ",SalesTaxTotal"
                            iSQLValue = iSQLValue & ",@SalesTaxTotal"
                        End If

                        If qbEstimate.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(qbEstimate.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            iSQLInsert = iSQLInsert & ",TotalAmount"
                            iSQLValue = iSQLValue & ",@TotalAmount"
                        End If

                        If qbEstimate.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", qbEstimate.CurrencyRef_ListID)
                            iSQLInsert = iSQLInsert & ",CurrencyRef_ListID"
                            iSQLValue = iSQLValue & ",@CurrencyRef_ListID"
                        End If

                        If qbEstimate.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", qbEstimate.CurrencyRef_FullName)
                            iSQLInsert = iSQLInsert & ",CurrencyRef_FullName"
                            iSQLValue = iSQLValue & ",@CurrencyRef_FullName"
                        End If

                        If qbEstimate.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(qbEstimate.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            iSQLInsert = iSQLInsert & ",ExchangeRate"
                            iSQLValue = iSQLValue & ",@ExchangeRate"
                        End If

                        If qbEstimate.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(qbEstimate.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            iSQLInsert = iSQLInsert & ",TotalAmountInHomeCurrency"
                            iSQLValue = iSQLValue & ",@TotalAmountInHomeCurrency"
                        End If

                        If qbEstimate.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", qbEstimate.Memo)
                            iSQLInsert = iSQLInsert & ",Memo"
                            iSQLValue = iSQLValue & ",@Memo"
                        End If

                        If qbEstimate.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", qbEstimate.CustomerMsgRef_ListID)
                            iSQLInsert = iSQLInsert & ",CustomerMsgRef_ListID"
                            iSQLValue = iSQLValue & ",@CustomerMsgRef_ListID"
                        End If

                        If qbEstimate.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", qbEstimate.CustomerMsgRef_FullName)
                            iSQLInsert = iSQLInsert & ",CustomerMsgRef_FullName"
                            iSQLValue = iSQLValue & ",@CustomerMsgRef_FullName"
                        End If

                        If qbEstimate.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(qbEstimate.IsToBeEmailed))
                            iSQLInsert = iSQLInsert & ",IsToBeEmailed"
                            iSQLValue = iSQLValue & ",@IsToBeEmailed"
                        End If

                        If qbEstimate.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(qbEstimate.IsTaxIncluded))
                            iSQLInsert = iSQLInsert & ",IsTaxIncluded"
                            iSQLValue = iSQLValue & ",@IsTaxIncluded"
                        End If

                        If qbEstimate.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", qbEstimate.ExternalGUID)
                            iSQLInsert = iSQLInsert & ",ExternalGUID"
                            iSQLValue = iSQLValue & ",@ExternalGUID"
                        End If

                        If qbEstimate.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", qbEstimate.CustSalesTaxCodeRef_ListID)
                            iSQLInsert = iSQLInsert & ",CustSalesTaxCodeRef_ListID"
                            iSQLValue = iSQLValue & ",@CustSalesTaxCodeRef_ListID"
                        End If

                        If qbEstimate.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", qbEstimate.CustSalesTaxCodeRef_FullName)
                            iSQLInsert = iSQLInsert & ",CustSalesTaxCodeRef_FullName"
                            iSQLValue = iSQLValue & ",@CustSalesTaxCodeRef_FullName"
                        End If

                        ' Other is plain text passed through unchanged.
                        If qbEstimate.Other <> "" Then
                            .Parameters.AddWithValue("@Other", qbEstimate.Other)
                            iSQLInsert = iSQLInsert & ",Other"
                            iSQLValue = iSQLValue & ",@Other"
                        End If

                        If qbEstimate.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", qbEstimate.CustomField1)
                            iSQLInsert = iSQLInsert & ",CustomField1"
                            iSQLValue = iSQLValue & ",@CustomField1"
                        End If

                        If qbEstimate.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", qbEstimate.CustomField2)
                            iSQLInsert = iSQLInsert & ",CustomField2"
                            iSQLValue = iSQLValue & ",@CustomField2"
                        End If

                        If qbEstimate.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", qbEstimate.CustomField3)
                            iSQLInsert = iSQLInsert & ",CustomField3"
                            iSQLValue = iSQLValue & ",@CustomField3"
                        End If

                        If qbEstimate.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", qbEstimate.CustomField4)
                            iSQLInsert = iSQLInsert & ",CustomField4"
                            iSQLValue = iSQLValue & ",@CustomField4"
                        End If

                        If qbEstimate.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", qbEstimate.CustomField5)
                            iSQLInsert = iSQLInsert & ",CustomField5"
                            iSQLValue = iSQLValue & ",@CustomField5"
                        End If

                        If qbEstimate.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", qbEstimate.CustomField6)
                            iSQLInsert = iSQLInsert & ",CustomField6"
                            iSQLValue = iSQLValue & ",@CustomField6"
                        End If

                        If qbEstimate.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", qbEstimate.CustomField7)
                            iSQLInsert = iSQLInsert & ",CustomField7"
                            iSQLValue = iSQLValue & ",@CustomField7"
                        End If

                        If qbEstimate.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", qbEstimate.CustomField8)
                            iSQLInsert = iSQLInsert & ",CustomField8"
                            iSQLValue = iSQLValue & ",@CustomField8"
                        End If

                        If qbEstimate.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", qbEstimate.CustomField9)
                            iSQLInsert = iSQLInsert & ",CustomField9"
                            iSQLValue = iSQLValue & ",@CustomField9"
                        End If

                        If qbEstimate.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", qbEstimate.CustomField10)
                            iSQLInsert = iSQLInsert & ",CustomField10"
                            iSQLValue = iSQLValue & ",@CustomField10"
                        End If

                        If qbEstimate.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", qbEstimate.CustomField11)
                            iSQLInsert = iSQLInsert & ",CustomField11"
                            iSQLValue = iSQLValue & ",@CustomField11"
                        End If

                        If qbEstimate.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", qbEstimate.CustomField12)
                            iSQLInsert = iSQLInsert & ",CustomField12"
                            iSQLValue = iSQLValue & ",@CustomField12"
                        End If

                        If qbEstimate.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", qbEstimate.CustomField13)
                            iSQLInsert = iSQLInsert & ",CustomField13"
                            iSQLValue = iSQLValue & ",@CustomField13"
                        End If

                        If qbEstimate.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", qbEstimate.CustomField14)
                            iSQLInsert = iSQLInsert & ",CustomField14"
                            iSQLValue = iSQLValue & ",@CustomField14"
                        End If

                        If qbEstimate.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", qbEstimate.CustomField15)
                            iSQLInsert = iSQLInsert & ",CustomField15"
                            iSQLValue = iSQLValue & ",@CustomField15"
                        End If

                        ' UserData is written on insert whenever it is non-empty, whether or not
                        ' the COUNT ran for this estimate.
                        If qbEstimate.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbEstimate.UserData)
                            iSQLInsert = iSQLInsert & ",UserData"
                            iSQLValue = iSQLValue & ",@UserData"
                        End If
                        ' Column names and parameter names are appended in step, so both lists
                        ' stay the same length and order. With only TxnID and TimeCreated set,
                        ' this gives INSERT INTO estimate ( TxnID,TimeCreated ) VALUES (
                        ' @TxnID,@TimeCreated ).
                        isql = isql & iSQLInsert.TrimStart(","c) & " ) VALUES ( " & iSQLValue.TrimStart(","c) & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = isql
                    End With

                    ' The insert, like the update, runs on its own without a transaction. A
                    ' rejected row, for example one that breaks a constraint on the table, raises
                    ' an exception that the Catch handles.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Reached only if the INSERT did not throw, so failed estimates are not
                    ' counted as added.
                    gRowsAdded = gRowsAdded + 1
                End If


            Catch ex As Exception
                ' The Catch disposes whichever command commandSQL refers to at that moment. That
                ' is the COUNT command if the COUNT failed, and otherwise the update or insert
                ' command whose build or execution failed. The connection is left open for the
                ' next estimate.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                'update error record
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & qbEstimate.TxnID & ". " & isql & " " & ex.Message, gMyName, False)
                ' A failure affects this estimate only; the loop continues with the next one. If
                ' the COUNT query failed, the logged SQL is empty, because isql is reset for each
                ' estimate.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)

            End Try
        Next

        ' Linked transaction
        If gSupportSubTablesPopulate = True Then
            ' Child rows are written in three passes over the whole list, after every parent has
            ' been upserted: linked transactions, then lines, then groups. The passes run even for
            ' an estimate whose upsert failed above. An estimate with an empty list gets only the
            ' delete, so child rows already stored for it are removed and none are written.
            For Each qbEstimate In _estimateList
                'LinkedTxnRet
                If qbEstimate.linkedTxnList.Count > 0 Then
                    ' Each estimate's linked-transaction rewrite has its own Try. One estimate's
                    ' failure is rolled back and logged while the pass continues with the next
                    ' estimate.
                    Try
                        'for user cancel
                        If gCancel = True Then
                            ' The cancel check comes before this estimate's delete. The estimate
                            ' in hand therefore keeps its stored rows intact, and later estimates
                            ' keep theirs unchanged.
                            RaiseEvent CancelEvent()
                            ' The cancel check sits before BEGIN TRANSACTION, so leaving here
                            ' never abandons an open transaction started by this pass. Earlier
                            ' estimates' transactions were already committed or rolled back.
                            Exit Sub
                        End If
                        ' The delete and the inserts that follow run in one transaction. If an
                        ' insert fails, the Catch skips the rest of this estimate's list and rolls
                        ' back the delete and the rows inserted before the failure, so the stored
                        ' rows for this TxnID stay as they were.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' If this delete throws, isql still holds the last statement built before
                        ' it, possibly for another row or estimate, so the logged SQL is not the
                        ' delete that failed. The rollback in the Catch still undoes the open
                        ' transaction.
                        DeleteChildRecordFromDB("linkedtxnret", qbEstimate.TxnID)

                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' Progress in the child passes restarts for each estimate. An estimate
                        ' with four linked transactions reports 1 of 4 through 4 of 4.
                        Dim iCount As Long = 0
                        ' iTotal is fixed from the list count before any insert, so the reported
                        ' total does not change even if a row fails midway.
                        Dim iTotal As Long = qbEstimate.linkedTxnList.Count

                        ' Rows are inserted in list order, one statement per item.
                        For Each qbLinkedTxn In qbEstimate.linkedTxnList
                            iCount = iCount + 1
                            RaiseEvent RecordEvent(iCount, iTotal)
                            iSQLInsert = ""
                            iSQLValue = ""
                            ' isql is reset for each row, so a failed insert logs that row's own
                            ' statement and not a mix of rows.
                            isql = "INSERT INTO linkedtxnret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' As with the parent insert, only the first column has no leading
                                ' comma, and the comma left in front when TxnID is empty is
                                ' trimmed.
                                If qbLinkedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", qbLinkedTxn.TxnID)
                                    iSQLInsert = iSQLInsert & "TxnID"
                                    iSQLValue = iSQLValue & "@TxnID"
                                End If

                                ' TxnType and RefNumber are stored as text without conversion.
                                If qbLinkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", qbLinkedTxn.TxnType)
                                    iSQLInsert = iSQLInsert & ",TxnType"
                                    iSQLValue = iSQLValue & ",@TxnType"
                                End If

                                ' TxnDate uses the current-culture date parse, the same as the
                                ' parent estimate's dates.
                                If qbLinkedTxn.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(qbLinkedTxn.TxnDate))
                                    iSQLInsert = iSQLInsert & ",TxnDate"
                                    iSQLValue = iSQLValue & ",@TxnDate"
                                End If

                                If qbLinkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", qbLinkedTxn.RefNumber)
                                    iSQLInsert = iSQLInsert & ",RefNumber"
                                    iSQLValue = iSQLValue & ",@RefNumber"
                                End If

                                ' LinkType is passed through as text; no value is checked against
                                ' a fixed set here.
                                If qbLinkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", qbLinkedTxn.LinkType)
                                    iSQLInsert = iSQLInsert & ",LinkType"
                                    iSQLValue = iSQLValue & ",@LinkType"
                                End If

                                ' Amount uses the invariant decimal parse. Text that fails it
                                ' aborts this estimate's linked rows and triggers the rollback.
                                If qbLinkedTxn.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(qbLinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                    iSQLInsert = iSQLInsert & ",Amount"
                                    iSQLValue = iSQLValue & ",@Amount"
                                End If

                                ' PARENT_IDKEY is taken from the child item as is. This method
                                ' neither sets it nor compares it with qbEstimate.TxnID, which is
                                ' the key the delete above uses.
                                If qbLinkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", qbLinkedTxn.PARENT_IDKEY)
                                    iSQLInsert = iSQLInsert & ",PARENT_IDKEY"
                                    iSQLValue = iSQLValue & ",@PARENT_IDKEY"
                                End If

                                ' -1 marks a missing sequence number, so the column is left out.
                                ' The number is sent as text, and the server converts it to the
                                ' column's type.
                                If qbLinkedTxn.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", qbLinkedTxn.SeqNum.ToString)
                                    iSQLInsert = iSQLInsert & ",SeqNum"
                                    iSQLValue = iSQLValue & ",@SeqNum"
                                End If

                                ' Suppose TxnID is empty and only TxnType and Amount are set.
                                ' iSQLInsert is then ,TxnType,Amount and iSQLValue is
                                ' ,@TxnType,@Amount. TrimStart removes the leading comma from
                                ' each, giving INSERT INTO linkedtxnret ( TxnType,Amount ) VALUES
                                ' ( @TxnType,@Amount ). If no field at all is set, both lists are
                                ' empty, the server rejects the statement, and this estimate is
                                ' rolled back.
                                isql = isql & iSQLInsert.TrimStart(","c) & " ) VALUES ( " & iSQLValue.TrimStart(","c) & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = isql
                            End With

                            ' Each insert runs inside the transaction begun above. Other sessions
                            ' reading at the default isolation level do not see these rows until
                            ' the commit.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        ' The commit is reached only when the delete and every insert for this
                        ' estimate succeeded. Because of the Count > 0 test, an empty list never
                        ' opens a transaction at all.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' After the rollback, the next estimate starts a fresh BEGIN TRANSACTION,
                        ' so the failed estimate's transaction does not carry into the next one.
                        RollbackSQLServerTxn()
                        'update error record
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & qbEstimate.TxnID & ". " & isql & " " & ex.Message, gMyName, False)
                        ' The logged SQL is the insert that failed. The delete and the rows
                        ' inserted before it for this estimate were rolled back above.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' This delete runs outside the Try, with no transaction and no cancel check.
                    ' If it throws, the exception leaves SQLServerPopulate entirely, and the
                    ' remaining estimates and the line and group passes are not processed.
                    DeleteChildRecordFromDB("linkedtxnret", qbEstimate.TxnID)
                End If

            Next
            ' EstimateLineRet
            For Each qbEstimate In _estimateList
                ' This pass must run before the group pass. It clears estimatelineret for the
                ' TxnID, and the group pass later adds grouped lines to that same table without
                ' clearing it. In the reverse order, the delete here would remove the grouped
                ' lines just written.
                If qbEstimate.estimateLineRetList.Count > 0 Then
                    ' Same structure as the linked pass: one Try per estimate, with the cancel
                    ' check placed before the transaction opens.
                    Try
                        'for user cancel
                        If gCancel = True Then
                            ' As in the linked pass, cancelling here leaves this estimate's stored
                            ' lines and all later ones untouched. The group pass does not run.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' The transaction opens only after the cancel check and the Count test.
                        ' Every BEGIN is therefore paired with either the COMMIT at the end of
                        ' this Try or the rollback in its Catch, within the same iteration.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        DeleteChildRecordFromDB("estimatelineret", qbEstimate.TxnID)

                        RaiseEvent StatusEvent("Sending to database: EstimateLineRet")
                        Dim iCount As Long = 0
                        ' Unlike the group pass, this total counts only the standalone lines, so
                        ' progress ends at n of n, with n equal to the list count.
                        Dim iTotal As Long = qbEstimate.estimateLineRetList.Count

                        For Each qbEstimateLineRet In qbEstimate.estimateLineRetList
                            iCount = iCount + 1
                            RaiseEvent RecordEvent(iCount, iTotal)
                            iSQLInsert = ""
                            iSQLValue = ""
                            isql = "INSERT INTO estimatelineret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' TxnLineID is the only column without a leading comma; the comma
                                ' left in front when it is empty is trimmed.
                                If qbEstimateLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", qbEstimateLineRet.TxnLineID)
                                    iSQLInsert = iSQLInsert & "TxnLineID"
                                    iSQLValue = iSQLValue & "@TxnLineID"
                                End If

                                ' ItemRef_ListID and ItemRef_FullName are written independently,
                                ' each only when non-empty. Because the line row is always new, an
                                ' empty one just leaves that column out of the insert.
                                If qbEstimateLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", qbEstimateLineRet.ItemRef_ListID)
                                    iSQLInsert = iSQLInsert & ",ItemRef_ListID"
                                    iSQLValue = iSQLValue & ",@ItemRef_ListID"
                                End If

                                If qbEstimateLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", qbEstimateLineRet.ItemRef_FullName)
                                    iSQLInsert = iSQLInsert & ",ItemRef_FullName"
                                    iSQLValue = iSQLValue & ",@ItemRef_FullName"
                                End If

                                If qbEstimateLineRet.Desc <> "" Then
                                    ' The parameter name does not have to match the column.
                                    ' @FooDesc is tied to [Desc] only because both are appended in
                                    ' the same step, so they sit at the same position in the
                                    ' column and value lists.
                                    .Parameters.AddWithValue("@FooDesc", qbEstimateLineRet.Desc)
                                    ' Desc is a reserved word in T-SQL, so the column name must
                                    ' stay bracketed.
                                    iSQLInsert = iSQLInsert & ",[Desc]"
                                    iSQLValue = iSQLValue & ",@FooDesc"
                                End If

                                ' Quantity uses the invariant decimal parse, so 2.5 is two and a
                                ' half on every machine, and 1,000 reads as one thousand.
                                If qbEstimateLineRet.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(qbEstimateLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    iSQLInsert = iSQLInsert & ",Quantity"
                                    iSQLValue = iSQLValue & ",@Quantity"
                                End If

                                ' UnitOfMeasure and the OverrideUOMSetRef pair below are text
                                ' columns copied as given.
                                If qbEstimateLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", qbEstimateLineRet.UnitOfMeasure)
                                    iSQLInsert = iSQLInsert & ",UnitOfMeasure"
                                    iSQLValue = iSQLValue & ",@UnitOfMeasure"
                                End If

                                If qbEstimateLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", qbEstimateLineRet.OverrideUOMSetRef_ListID)
                                    iSQLInsert = iSQLInsert & ",OverrideUOMSetRef_ListID"
                                    iSQLValue = iSQLValue & ",@OverrideUOMSetRef_ListID"
                                End If

                                If qbEstimateLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", qbEstimateLineRet.OverrideUOMSetRef_FullName)
                                    iSQLInsert = iSQLInsert & ",OverrideUOMSetRef_FullName"
                                    iSQLValue = iSQLValue & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Rate and RatePercent are tested separately, so a line carrying
                                ' both writes both columns; nothing here chooses between them.
                                If qbEstimateLineRet.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(qbEstimateLineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                    iSQLInsert = iSQLInsert & ",Rate"
                                    iSQLValue = iSQLValue & ",@Rate"
                                End If
                                If qbEstimateLineRet.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(qbEstimateLineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    iSQLInsert = iSQLInsert & ",RatePercent"
                                    iSQLValue = iSQLValue & ",@RatePercent"
                                End If

                                ' The line's ClassRef is its own value and is not filled in from
                                ' the estimate's ClassRef when empty.
                                If qbEstimateLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", qbEstimateLineRet.ClassRef_ListID)
                                    iSQLInsert = iSQLInsert & ",ClassRef_ListID"
                                    iSQLValue = iSQLValue & ",@ClassRef_ListID"
                                End If

                                If qbEstimateLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", qbEstimateLineRet.ClassRef_FullName)
                                    iSQLInsert = iSQLInsert & ",ClassRef_FullName"
                                    iSQLValue = iSQLValue & ",@ClassRef_FullName"
                                End If

                                ' Amount and TaxAmount are parsed independently of Quantity and
                                ' Rate; nothing here recomputes Amount from them.
                                If qbEstimateLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(qbEstimateLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    iSQLInsert = iSQLInsert & ",Amount"
                                    iSQLValue = iSQLValue & ",@Amount"
                                End If

                                If qbEstimateLineRet.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(qbEstimateLineRet.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                    iSQLInsert = iSQLInsert & ",TaxAmount"
                                    iSQLValue = iSQLValue & ",@TaxAmount"
                                End If

                                If qbEstimateLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", qbEstimateLineRet.InvSiteRef_ListID)
                                    iSQLInsert = iSQLInsert & ",InvSiteRef_ListID"
                                    iSQLValue = iSQLValue & ",@InvSiteRef_ListID"
                                End If

                                If qbEstimateLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", qbEstimateLineRet.InvSiteRef_FullName)
                                    iSQLInsert = iSQLInsert & ",InvSiteRef_FullName"
                                    iSQLValue = iSQLValue & ",@InvSiteRef_FullName"
                                End If

                                ' The InvSiteRef and InvSiteLocRef pairs are each written only
                                ' when non-empty, independently of each other, so a location can
                                ' be stored without its site and the reverse.
                                If qbEstimateLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", qbEstimateLineRet.InvSiteLocRef_ListID)
                                    iSQLInsert = iSQLInsert & ",InvSiteLocRef_ListID"
                                    iSQLValue = iSQLValue & ",@InvSiteLocRef_ListID"
                                End If

                                If qbEstimateLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", qbEstimateLineRet.InvSiteLocRef_FullName)
                                    iSQLInsert = iSQLInsert & ",InvSiteLocRef_FullName"
                                    iSQLValue = iSQLValue & ",@InvSiteLocRef_FullName"
                                End If

                                ' The line's sales tax code pair is copied as given; it is not
                                ' checked against the estimate's CustSalesTaxCodeRef.
                                If qbEstimateLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", qbEstimateLineRet.SalesTaxCodeRef_ListID)
                                    iSQLInsert = iSQLInsert & ",SalesTaxCodeRef_ListID"
                                    iSQLValue = iSQLValue & ",@SalesTaxCodeRef_ListID"
                                End If

                                If qbEstimateLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", qbEstimateLineRet.SalesTaxCodeRef_FullName)
                                    iSQLInsert = iSQLInsert & ",SalesTaxCodeRef_FullName"
                                    iSQLValue = iSQLValue & ",@SalesTaxCodeRef_FullName"
                                End If

                                ' MarkupRate and MarkupRatePercent follow the same rule as Rate
                                ' and RatePercent: each is written when its own text is non-empty.
                                If qbEstimateLineRet.MarkupRate <> "" Then
                                    .Parameters.AddWithValue("@MarkupRate", Convert.ToDecimal(qbEstimateLineRet.MarkupRate, Globalization.CultureInfo.InvariantCulture))
                                    iSQLInsert = iSQLInsert & ",MarkupRate"
                                    iSQLValue = iSQLValue & ",@MarkupRate"
                                End If
                                If qbEstimateLineRet.MarkupRatePercent <> "" Then
                                    .Parameters.AddWithValue("@MarkupRatePercent", Convert.ToDecimal(qbEstimateLineRet.MarkupRatePercent, Globalization.CultureInfo.InvariantCulture))
                                    iSQLInsert = iSQLInsert & ",MarkupRatePercent"
                                    iSQLValue = iSQLValue & ",@MarkupRatePercent"
                                End If

                                ' Other1 and Other2 are plain text columns passed through
                                ' unchanged.
                                If qbEstimateLineRet.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", qbEstimateLineRet.Other1)
                                    iSQLInsert = iSQLInsert & ",Other1"
                                    iSQLValue = iSQLValue & ",@Other1"
                                End If

                                If qbEstimateLineRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", qbEstimateLineRet.Other2)
                                    iSQLInsert = iSQLInsert & ",Other2"
                                    iSQLValue = iSQLValue & ",@Other2"
                                End If

                                ' These custom fields belong to the line object and are separate
                                ' from the estimate's CustomField values. The parameter names
                                ' repeat those of the parent insert without conflict, because
                                ' every row uses a fresh command.
                                If qbEstimateLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", qbEstimateLineRet.CustomField1)
                                    iSQLInsert = iSQLInsert & ",CustomField1"
                                    iSQLValue = iSQLValue & ",@CustomField1"
                                End If

                                If qbEstimateLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", qbEstimateLineRet.CustomField2)
                                    iSQLInsert = iSQLInsert & ",CustomField2"
                                    iSQLValue = iSQLValue & ",@CustomField2"
                                End If

                                If qbEstimateLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", qbEstimateLineRet.CustomField3)
                                    iSQLInsert = iSQLInsert & ",CustomField3"
                                    iSQLValue = iSQLValue & ",@CustomField3"
                                End If

                                If qbEstimateLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", qbEstimateLineRet.CustomField4)
                                    iSQLInsert = iSQLInsert & ",CustomField4"
                                    iSQLValue = iSQLValue & ",@CustomField4"
                                End If

                                If qbEstimateLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", qbEstimateLineRet.CustomField5)
                                    iSQLInsert = iSQLInsert & ",CustomField5"
                                    iSQLValue = iSQLValue & ",@CustomField5"
                                End If

                                If qbEstimateLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", qbEstimateLineRet.CustomField6)
                                    iSQLInsert = iSQLInsert & ",CustomField6"
                                    iSQLValue = iSQLValue & ",@CustomField6"
                                End If

                                If qbEstimateLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", qbEstimateLineRet.CustomField7)
                                    iSQLInsert = iSQLInsert & ",CustomField7"
                                    iSQLValue = iSQLValue & ",@CustomField7"
                                End If

                                If qbEstimateLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", qbEstimateLineRet.CustomField8)
                                    iSQLInsert = iSQLInsert & ",CustomField8"
                                    iSQLValue = iSQLValue & ",@CustomField8"
                                End If

                                If qbEstimateLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", qbEstimateLineRet.CustomField9)
                                    iSQLInsert = iSQLInsert & ",CustomField9"
                                    iSQLValue = iSQLValue & ",@CustomField9"
                                End If

                                If qbEstimateLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", qbEstimateLineRet.CustomField10)
                                    iSQLInsert = iSQLInsert & ",CustomField10"
                                    iSQLValue = iSQLValue & ",@CustomField10"
                                End If

                                If qbEstimateLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", qbEstimateLineRet.CustomField11)
                                    iSQLInsert = iSQLInsert & ",CustomField11"
                                    iSQLValue = iSQLValue & ",@CustomField11"
                                End If

                                If qbEstimateLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", qbEstimateLineRet.CustomField12)
                                    iSQLInsert = iSQLInsert & ",CustomField12"
                                    iSQLValue = iSQLValue & ",@CustomField12"
                                End If

                                If qbEstimateLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", qbEstimateLineRet.CustomField13)
                                    iSQLInsert = iSQLInsert & ",CustomField13"
                                    iSQLValue = iSQLValue & ",@CustomField13"
                                End If

                                If qbEstimateLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", qbEstimateLineRet.CustomField14)
                                    iSQLInsert = iSQLInsert & ",CustomField14"
                                    iSQLValue = iSQLValue & ",@CustomField14"
                                End If

                                If qbEstimateLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", qbEstimateLineRet.CustomField15)
                                    iSQLInsert = iSQLInsert & ",CustomField15"
                                    iSQLValue = iSQLValue & ",@CustomField15"
                                End If

                                ' As in the linked pass, the line's PARENT_IDKEY is copied from
                                ' the line object, while the delete above is keyed on
                                ' qbEstimate.TxnID.
                                If qbEstimateLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", qbEstimateLineRet.PARENT_IDKEY)
                                    iSQLInsert = iSQLInsert & ",PARENT_IDKEY"
                                    iSQLValue = iSQLValue & ",@PARENT_IDKEY"
                                End If

                                ' A standalone line writes this column only when the line object
                                ' carries a value. Grouped lines, written to the same table in the
                                ' group pass, go through the identical test.
                                If qbEstimateLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", qbEstimateLineRet.GroupPARENT_IDKEY)
                                    iSQLInsert = iSQLInsert & ",GroupPARENT_IDKEY"
                                    iSQLValue = iSQLValue & ",@GroupPARENT_IDKEY"
                                End If

                                ' SeqNum uses the same -1 marker as the linked pass.
                                If qbEstimateLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", qbEstimateLineRet.SeqNum.ToString)
                                    iSQLInsert = iSQLInsert & ",SeqNum"
                                    iSQLValue = iSQLValue & ",@SeqNum"
                                End If

                                ' The statement is assembled as in the other inserts, with
                                ' TxnLineID as the only column that can start the list without a
                                ' comma.
                                isql = isql & iSQLInsert.TrimStart(","c) & " ) VALUES ( " & iSQLValue.TrimStart(","c) & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = isql
                            End With

                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        ' The commit makes this estimate's new lines permanent before the group
                        ' pass starts, so a later failure in the group pass cannot undo them.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        RollbackSQLServerTxn()
                        'update error record
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & qbEstimate.TxnID & ". " & isql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' As in the linked pass, this delete is outside the Try, and an exception here
                    ' ends the method before the group pass. It also clears estimatelineret for an
                    ' estimate whose lines all sit inside groups, before the group pass writes
                    ' them.
                    DeleteChildRecordFromDB("estimatelineret", qbEstimate.TxnID)
                End If

            Next
            ' EstimateLineGroupRet
            For Each qbEstimate In _estimateList
                ' Runs last among the child passes. It writes group rows and the lines inside each
                ' group, relying on estimatelineret having been cleared by the line pass or below.
                If qbEstimate.estimateLineGroupRetList.Count > 0 Then
                    Try
                        'for user cancel
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' A cancel here leaves the earlier passes' work in place. Estimates
                            ' not yet reached keep their old estimatelinegroupret rows, while the
                            ' line pass has already rewritten their estimatelineret rows.
                            Exit Sub
                        End If

                        ' Clears estimatelinegroupret for this TxnID. Lines inside the groups go
                        ' to estimatelineret, which the line pass has already cleared.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        DeleteChildRecordFromDB("estimatelinegroupret", qbEstimate.TxnID)
                        RaiseEvent StatusEvent("Sending to database: EstimateLineGroupRet")
                        Dim iCount As Long = 0
                        Dim iTotal As Long = qbEstimate.estimateLineGroupRetList.Count
                        For Each qbEstimateLineGroupRet In qbEstimate.estimateLineGroupRetList
                            ' Take two groups holding three lines and one line. iTotal starts at 2
                            ' and becomes 2 + 3 + 1 = 6. Progress then runs 1 for the first group,
                            ' 2 to 4 for its lines, 5 for the second group and 6 for its line.
                            iTotal = iTotal + qbEstimateLineGroupRet.estimateLineRetList.Count
                        Next

                        ' Groups are handled in list order, and each is followed at once by its
                        ' own lines before the next group starts.
                        For Each qbEstimateLineGroupRet In qbEstimate.estimateLineGroupRetList
                            iCount = iCount + 1
                            ' iCount advances for each group and for each line inside a group,
                            ' and iTotal counts both.
                            RaiseEvent RecordEvent(iCount, iTotal)
                            iSQLInsert = ""
                            iSQLValue = ""
                            isql = "INSERT INTO estimatelinegroupret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' Same rule as for lines: a non-empty TxnLineID is needed for the
                                ' column and value lists to start correctly.
                                If qbEstimateLineGroupRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", qbEstimateLineGroupRet.TxnLineID)
                                    iSQLInsert = iSQLInsert & "TxnLineID"
                                    iSQLValue = iSQLValue & "@TxnLineID"
                                End If

                                ' ItemGroupRef_ListID and ItemGroupRef_FullName identify the group
                                ' item and are written independently, like every other reference
                                ' pair.
                                If qbEstimateLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", qbEstimateLineGroupRet.ItemGroupRef_ListID)
                                    iSQLInsert = iSQLInsert & ",ItemGroupRef_ListID"
                                    iSQLValue = iSQLValue & ",@ItemGroupRef_ListID"
                                End If

                                If qbEstimateLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", qbEstimateLineGroupRet.ItemGroupRef_FullName)
                                    iSQLInsert = iSQLInsert & ",ItemGroupRef_FullName"
                                    iSQLValue = iSQLValue & ",@ItemGroupRef_FullName"
                                End If

                                ' The group description uses the same @FooDesc and bracketed
                                ' [Desc] pairing as the line insert.
                                If qbEstimateLineGroupRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", qbEstimateLineGroupRet.Desc)
                                    iSQLInsert = iSQLInsert & ",[Desc]"
                                    iSQLValue = iSQLValue & ",@FooDesc"
                                End If

                                ' The group's Quantity uses the invariant decimal parse, like the
                                ' line's.
                                If qbEstimateLineGroupRet.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(qbEstimateLineGroupRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    iSQLInsert = iSQLInsert & ",Quantity"
                                    iSQLValue = iSQLValue & ",@Quantity"
                                End If

                                If qbEstimateLineGroupRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", qbEstimateLineGroupRet.UnitOfMeasure)
                                    iSQLInsert = iSQLInsert & ",UnitOfMeasure"
                                    iSQLValue = iSQLValue & ",@UnitOfMeasure"
                                End If

                                If qbEstimateLineGroupRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", qbEstimateLineGroupRet.OverrideUOMSetRef_ListID)
                                    iSQLInsert = iSQLInsert & ",OverrideUOMSetRef_ListID"
                                    iSQLValue = iSQLValue & ",@OverrideUOMSetRef_ListID"
                                End If

                                If qbEstimateLineGroupRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", qbEstimateLineGroupRet.OverrideUOMSetRef_FullName)
                                    iSQLInsert = iSQLInsert & ",OverrideUOMSetRef_FullName"
                                    iSQLValue = iSQLValue & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' IsPrintItemsInGroup goes through Convert.ToBoolean, so only true
                                ' or false text is accepted. Anything else rolls back the whole
                                ' group pass for this estimate.
                                If qbEstimateLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(qbEstimateLineGroupRet.IsPrintItemsInGroup))
                                    iSQLInsert = iSQLInsert & ",IsPrintItemsInGroup"
                                    iSQLValue = iSQLValue & ",@IsPrintItemsInGroup"
                                End If

                                ' The group's TotalAmount is stored as sent; it is not summed from
                                ' the member lines inserted below.
                                If qbEstimateLineGroupRet.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(qbEstimateLineGroupRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    iSQLInsert = iSQLInsert & ",TotalAmount"
                                    iSQLValue = iSQLValue & ",@TotalAmount"
                                End If

                                ' Group custom fields get the same non-empty test as the parent
                                ' and line custom fields.
                                If qbEstimateLineGroupRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", qbEstimateLineGroupRet.CustomField1)
                                    iSQLInsert = iSQLInsert & ",CustomField1"
                                    iSQLValue = iSQLValue & ",@CustomField1"
                                End If

                                If qbEstimateLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", qbEstimateLineGroupRet.CustomField2)
                                    iSQLInsert = iSQLInsert & ",CustomField2"
                                    iSQLValue = iSQLValue & ",@CustomField2"
                                End If

                                If qbEstimateLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", qbEstimateLineGroupRet.CustomField3)
                                    iSQLInsert = iSQLInsert & ",CustomField3"
                                    iSQLValue = iSQLValue & ",@CustomField3"
                                End If

                                If qbEstimateLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", qbEstimateLineGroupRet.CustomField4)
                                    iSQLInsert = iSQLInsert & ",CustomField4"
                                    iSQLValue = iSQLValue & ",@CustomField4"
                                End If

                                If qbEstimateLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", qbEstimateLineGroupRet.CustomField5)
                                    iSQLInsert = iSQLInsert & ",CustomField5"
                                    iSQLValue = iSQLValue & ",@CustomField5"
                                End If

                                If qbEstimateLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", qbEstimateLineGroupRet.CustomField6)
                                    iSQLInsert = iSQLInsert & ",CustomField6"
                                    iSQLValue = iSQLValue & ",@CustomField6"
                                End If

                                If qbEstimateLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", qbEstimateLineGroupRet.CustomField7)
                                    iSQLInsert = iSQLInsert & ",CustomField7"
                                    iSQLValue = iSQLValue & ",@CustomField7"
                                End If

                                If qbEstimateLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", qbEstimateLineGroupRet.CustomField8)
                                    iSQLInsert = iSQLInsert & ",CustomField8"
                                    iSQLValue = iSQLValue & ",@CustomField8"
                                End If

                                If qbEstimateLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", qbEstimateLineGroupRet.CustomField9)
                                    iSQLInsert = iSQLInsert & ",CustomField9"
                                    iSQLValue = iSQLValue & ",@CustomField9"
                                End If

                                If qbEstimateLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", qbEstimateLineGroupRet.CustomField10)
                                    iSQLInsert = iSQLInsert & ",CustomField10"
                                    iSQLValue = iSQLValue & ",@CustomField10"
                                End If

                                If qbEstimateLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", qbEstimateLineGroupRet.CustomField11)
                                    iSQLInsert = iSQLInsert & ",CustomField11"
                                    iSQLValue = iSQLValue & ",@CustomField11"
                                End If

                                If qbEstimateLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", qbEstimateLineGroupRet.CustomField12)
                                    iSQLInsert = iSQLInsert & ",CustomField12"
                                    iSQLValue = iSQLValue & ",@CustomField12"
                                End If

                                If qbEstimateLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", qbEstimateLineGroupRet.CustomField13)
                                    iSQLInsert = iSQLInsert & ",CustomField13"
                                    iSQLValue = iSQLValue & ",@CustomField13"
                                End If

                                If qbEstimateLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", qbEstimateLineGroupRet.CustomField14)
                                    iSQLInsert = iSQLInsert & ",CustomField14"
                                    iSQLValue = iSQLValue & ",@CustomField14"
                                End If

                                If qbEstimateLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", qbEstimateLineGroupRet.CustomField15)
                                    iSQLInsert = iSQLInsert & ",CustomField15"
                                    iSQLValue = iSQLValue & ",@CustomField15"
                                End If

                                ' PARENT_IDKEY and GroupPARENT_IDKEY are copied from the group
                                ' object as they are; this method does not assign them.
                                If qbEstimateLineGroupRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", qbEstimateLineGroupRet.PARENT_IDKEY)
                                    iSQLInsert = iSQLInsert & ",PARENT_IDKEY"
                                    iSQLValue = iSQLValue & ",@PARENT_IDKEY"
                                End If

                                If qbEstimateLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", qbEstimateLineGroupRet.GroupPARENT_IDKEY)
                                    iSQLInsert = iSQLInsert & ",GroupPARENT_IDKEY"
                                    iSQLValue = iSQLValue & ",@GroupPARENT_IDKEY"
                                End If

                                ' SeqNum uses the -1 marker here as well. The group and its member
                                ' lines each carry their own value, copied as given.
                                If qbEstimateLineGroupRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", qbEstimateLineGroupRet.SeqNum.ToString)
                                    iSQLInsert = iSQLInsert & ",SeqNum"
                                    iSQLValue = iSQLValue & ",@SeqNum"
                                End If

                                isql = isql & iSQLInsert.TrimStart(","c) & " ) VALUES ( " & iSQLValue.TrimStart(","c) & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = isql
                            End With

                            ' The group row is stored before its member lines. A failure on any
                            ' member line ends this estimate's pass, so later groups and their
                            ' lines are not written.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                            '
                            ' insert into the same linetable for lines belong to group
                            ' the GroupParentIDKey is set when processing the estimatelinegroupret
                            '
                            For Each qbEstimateLineRet In qbEstimateLineGroupRet.estimateLineRetList

                                ' iCount is shared with the group loop, which is what lets a
                                ' single counter reach iTotal.
                                iCount = iCount + 1
                                RaiseEvent RecordEvent(iCount, iTotal)
                                iSQLInsert = ""
                                iSQLValue = ""
                                ' Same column mapping as the standalone-line insert above. A
                                ' change to one of the two blocks must be made to the other as
                                ' well.
                                isql = "INSERT INTO estimatelineret ( "
                                commandSQL = New SqlClient.SqlCommand
                                With commandSQL
                                    .Parameters.Clear()
                                    ' The line's GroupPARENT_IDKEY comes from the line object
                                    ' itself. The insert below copies it when non-empty and does
                                    ' not derive it from the group written above.
                                    If qbEstimateLineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", qbEstimateLineRet.TxnLineID)
                                        iSQLInsert = iSQLInsert & "TxnLineID"
                                        iSQLValue = iSQLValue & "@TxnLineID"
                                    End If

                                    If qbEstimateLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", qbEstimateLineRet.ItemRef_ListID)
                                        iSQLInsert = iSQLInsert & ",ItemRef_ListID"
                                        iSQLValue = iSQLValue & ",@ItemRef_ListID"
                                    End If

                                    If qbEstimateLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", qbEstimateLineRet.ItemRef_FullName)
                                        iSQLInsert = iSQLInsert & ",ItemRef_FullName"
                                        iSQLValue = iSQLValue & ",@ItemRef_FullName"
                                    End If

                                    ' The grouped line reuses the @FooDesc name from the group row
                                    ' without a clash, because each statement has its own command
                                    ' and parameter collection.
                                    If qbEstimateLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", qbEstimateLineRet.Desc)
                                        iSQLInsert = iSQLInsert & ",[Desc]"
                                        iSQLValue = iSQLValue & ",@FooDesc"
                                    End If

                                    If qbEstimateLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(qbEstimateLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        iSQLInsert = iSQLInsert & ",Quantity"
                                        iSQLValue = iSQLValue & ",@Quantity"
                                    End If

                                    If qbEstimateLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", qbEstimateLineRet.UnitOfMeasure)
                                        iSQLInsert = iSQLInsert & ",UnitOfMeasure"
                                        iSQLValue = iSQLValue & ",@UnitOfMeasure"
                                    End If

                                    If qbEstimateLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", qbEstimateLineRet.OverrideUOMSetRef_ListID)
                                        iSQLInsert = iSQLInsert & ",OverrideUOMSetRef_ListID"
                                        iSQLValue = iSQLValue & ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If qbEstimateLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", qbEstimateLineRet.OverrideUOMSetRef_FullName)
                                        iSQLInsert = iSQLInsert & ",OverrideUOMSetRef_FullName"
                                        iSQLValue = iSQLValue & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If qbEstimateLineRet.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(qbEstimateLineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                        iSQLInsert = iSQLInsert & ",Rate"
                                        iSQLValue = iSQLValue & ",@Rate"
                                    End If
                                    If qbEstimateLineRet.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(qbEstimateLineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                        iSQLInsert = iSQLInsert & ",RatePercent"
                                        iSQLValue = iSQLValue & ",@RatePercent"
                                    End If

                                    If qbEstimateLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", qbEstimateLineRet.ClassRef_ListID)
                                        iSQLInsert = iSQLInsert & ",ClassRef_ListID"
                                        iSQLValue = iSQLValue & ",@ClassRef_ListID"
                                    End If

                                    If qbEstimateLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", qbEstimateLineRet.ClassRef_FullName)
                                        iSQLInsert = iSQLInsert & ",ClassRef_FullName"
                                        iSQLValue = iSQLValue & ",@ClassRef_FullName"
                                    End If

                                    If qbEstimateLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(qbEstimateLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        iSQLInsert = iSQLInsert & ",Amount"
                                        iSQLValue = iSQLValue & ",@Amount"
                                    End If

                                    If qbEstimateLineRet.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(qbEstimateLineRet.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                        iSQLInsert = iSQLInsert & ",TaxAmount"
                                        iSQLValue = iSQLValue & ",@TaxAmount"
                                    End If

                                    If qbEstimateLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", qbEstimateLineRet.InvSiteRef_ListID)
                                        iSQLInsert = iSQLInsert & ",InvSiteRef_ListID"
                                        iSQLValue = iSQLValue & ",@InvSiteRef_ListID"
                                    End If

                                    If qbEstimateLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", qbEstimateLineRet.InvSiteRef_FullName)
                                        iSQLInsert = iSQLInsert & ",InvSiteRef_FullName"
                                        iSQLValue = iSQLValue & ",@InvSiteRef_FullName"
                                    End If

                                    If qbEstimateLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", qbEstimateLineRet.InvSiteLocRef_ListID)
                                        iSQLInsert = iSQLInsert & ",InvSiteLocRef_ListID"
                                        iSQLValue = iSQLValue & ",@InvSiteLocRef_ListID"
                                    End If

                                    If qbEstimateLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", qbEstimateLineRet.InvSiteLocRef_FullName)
                                        iSQLInsert = iSQLInsert & ",InvSiteLocRef_FullName"
                                        iSQLValue = iSQLValue & ",@InvSiteLocRef_FullName"
                                    End If

                                    If qbEstimateLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", qbEstimateLineRet.SalesTaxCodeRef_ListID)
                                        iSQLInsert = iSQLInsert & ",SalesTaxCodeRef_ListID"
                                        iSQLValue = iSQLValue & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If qbEstimateLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", qbEstimateLineRet.SalesTaxCodeRef_FullName)
                                        iSQLInsert = iSQLInsert & ",SalesTaxCodeRef_FullName"
                                        iSQLValue = iSQLValue & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If qbEstimateLineRet.MarkupRate <> "" Then
                                        .Parameters.AddWithValue("@MarkupRate", Convert.ToDecimal(qbEstimateLineRet.MarkupRate, Globalization.CultureInfo.InvariantCulture))
                                        iSQLInsert = iSQLInsert & ",MarkupRate"
                                        iSQLValue = iSQLValue & ",@MarkupRate"
                                    End If
                                    If qbEstimateLineRet.MarkupRatePercent <> "" Then
                                        .Parameters.AddWithValue("@MarkupRatePercent", Convert.ToDecimal(qbEstimateLineRet.MarkupRatePercent, Globalization.CultureInfo.InvariantCulture))
                                        iSQLInsert = iSQLInsert & ",MarkupRatePercent"
                                        iSQLValue = iSQLValue & ",@MarkupRatePercent"
                                    End If

                                    If qbEstimateLineRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", qbEstimateLineRet.Other1)
                                        iSQLInsert = iSQLInsert & ",Other1"
                                        iSQLValue = iSQLValue & ",@Other1"
                                    End If

                                    If qbEstimateLineRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", qbEstimateLineRet.Other2)
                                        iSQLInsert = iSQLInsert & ",Other2"
                                        iSQLValue = iSQLValue & ",@Other2"
                                    End If

                                    If qbEstimateLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", qbEstimateLineRet.CustomField1)
                                        iSQLInsert = iSQLInsert & ",CustomField1"
                                        iSQLValue = iSQLValue & ",@CustomField1"
                                    End If

                                    If qbEstimateLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", qbEstimateLineRet.CustomField2)
                                        iSQLInsert = iSQLInsert & ",CustomField2"
                                        iSQLValue = iSQLValue & ",@CustomField2"
                                    End If

                                    If qbEstimateLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", qbEstimateLineRet.CustomField3)
                                        iSQLInsert = iSQLInsert & ",CustomField3"
                                        iSQLValue = iSQLValue & ",@CustomField3"
                                    End If

                                    If qbEstimateLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", qbEstimateLineRet.CustomField4)
                                        iSQLInsert = iSQLInsert & ",CustomField4"
                                        iSQLValue = iSQLValue & ",@CustomField4"
                                    End If

                                    If qbEstimateLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", qbEstimateLineRet.CustomField5)
                                        iSQLInsert = iSQLInsert & ",CustomField5"
                                        iSQLValue = iSQLValue & ",@CustomField5"
                                    End If

                                    If qbEstimateLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", qbEstimateLineRet.CustomField6)
                                        iSQLInsert = iSQLInsert & ",CustomField6"
                                        iSQLValue = iSQLValue & ",@CustomField6"
                                    End If

                                    If qbEstimateLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", qbEstimateLineRet.CustomField7)
                                        iSQLInsert = iSQLInsert & ",CustomField7"
                                        iSQLValue = iSQLValue & ",@CustomField7"
                                    End If

                                    If qbEstimateLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", qbEstimateLineRet.CustomField8)
                                        iSQLInsert = iSQLInsert & ",CustomField8"
                                        iSQLValue = iSQLValue & ",@CustomField8"
                                    End If

                                    If qbEstimateLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", qbEstimateLineRet.CustomField9)
                                        iSQLInsert = iSQLInsert & ",CustomField9"
                                        iSQLValue = iSQLValue & ",@CustomField9"
                                    End If

                                    If qbEstimateLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", qbEstimateLineRet.CustomField10)
                                        iSQLInsert = iSQLInsert & ",CustomField10"
                                        iSQLValue = iSQLValue & ",@CustomField10"
                                    End If

                                    If qbEstimateLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", qbEstimateLineRet.CustomField11)
                                        iSQLInsert = iSQLInsert & ",CustomField11"
                                        iSQLValue = iSQLValue & ",@CustomField11"
                                    End If

                                    If qbEstimateLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", qbEstimateLineRet.CustomField12)
                                        iSQLInsert = iSQLInsert & ",CustomField12"
                                        iSQLValue = iSQLValue & ",@CustomField12"
                                    End If

                                    If qbEstimateLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", qbEstimateLineRet.CustomField13)
                                        iSQLInsert = iSQLInsert & ",CustomField13"
                                        iSQLValue = iSQLValue & ",@CustomField13"
                                    End If

                                    If qbEstimateLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", qbEstimateLineRet.CustomField14)
                                        iSQLInsert = iSQLInsert & ",CustomField14"
                                        iSQLValue = iSQLValue & ",@CustomField14"
                                    End If

                                    If qbEstimateLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", qbEstimateLineRet.CustomField15)
                                        iSQLInsert = iSQLInsert & ",CustomField15"
                                        iSQLValue = iSQLValue & ",@CustomField15"
                                    End If

                                    If qbEstimateLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", qbEstimateLineRet.PARENT_IDKEY)
                                        iSQLInsert = iSQLInsert & ",PARENT_IDKEY"
                                        iSQLValue = iSQLValue & ",@PARENT_IDKEY"
                                    End If

                                    If qbEstimateLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", qbEstimateLineRet.GroupPARENT_IDKEY)
                                        iSQLInsert = iSQLInsert & ",GroupPARENT_IDKEY"
                                        iSQLValue = iSQLValue & ",@GroupPARENT_IDKEY"
                                    End If

                                    If qbEstimateLineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", qbEstimateLineRet.SeqNum.ToString)
                                        iSQLInsert = iSQLInsert & ",SeqNum"
                                        iSQLValue = iSQLValue & ",@SeqNum"
                                    End If

                                    ' The grouped line's INSERT is assembled exactly like a
                                    ' standalone line's; only the list it comes from differs.
                                    isql = isql & iSQLInsert.TrimStart(","c) & " ) VALUES ( " & iSQLValue.TrimStart(","c) & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = isql
                                End With

                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()
                            Next
                        Next
                        ' The commit covers the delete of the old groups, every new group, and
                        ' every member line of this estimate.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The rollback restores this estimate's previous estimatelinegroupret rows
                        ' and removes any member lines already inserted. After a failure the
                        ' estimate therefore keeps its old groups, plus only the standalone lines
                        ' written by the line pass.
                        RollbackSQLServerTxn()
                        'update error record
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & qbEstimate.TxnID & ". " & isql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' Without groups, only this delete runs. Any grouped lines the estimate had in
                    ' estimatelineret were cleared in the line pass, so no rows of either kind
                    ' remain for it.
                    DeleteChildRecordFromDB("estimatelinegroupret", qbEstimate.TxnID)
                End If

            Next
        End If

    End Sub


End Class
