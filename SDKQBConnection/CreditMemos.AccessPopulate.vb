Imports System.Data.OleDb
Imports System.Globalization

Partial Public Class CreditMemos


#Region "Access"

    ''' <summary>
    ''' Writes every memo in _creditMemoList to the creditmemo table. A memo whose TxnID already has
    ''' a row is updated, and any other memo is inserted. When gSupportSubTablesPopulate is True,
    ''' three more passes over the whole list write linked transactions, line items and line groups,
    ''' in that order. Every statement is parameterised and names only the fields whose text is
    ''' non-empty. Each memo, and each memo within each child pass, has its own Try, so a failure is
    ''' logged and the loop goes on to the next memo. Cancellation ends the method at the next check
    ''' and leaves everything already written in place, because nothing here undoes earlier
    ''' statements.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _creditMemoList As List(Of CreditMemo))

        ' Declared as Object because ExecuteScalar returns Object, and the "> 0" test below
        ' compares it late-bound. It starts at 0, so if the existence query never runs in this
        ' call, every memo takes the insert branch.
        Dim loopCount As Object = 0

        ' SQLString holds only the existence query. SQLInsert holds whichever UPDATE or INSERT is
        ' being built, and every Catch in this method logs it, so the log shows the statement in
        ' progress at the moment of failure.
        Dim SQLString As String = ""
        ' SQLInsert is local, so each call starts with it empty. Every statement in all four
        ' passes overwrites it. Apart from becoming CommandText, only the Catch blocks read it, so
        ' a Catch sees whatever fragment had been built when the exception was thrown.
        Dim SQLInsert As String = ""
        ' firstpart and secondpart are shared by the parent insert and all child inserts, so they
        ' must be reset before each statement is built.
        Dim firstpart As String = ""
        ' Placeholders bind by position, so the Nth column in firstpart, the Nth placeholder in
        ' secondpart and the Nth entry in Parameters must be appended in one step. The placeholder
        ' names themselves never need to match anything.
        Dim secondpart As String = ""

        ' Each memo has its own Try. A parse failure or a database error for one memo is logged,
        ' and the loop continues with the next memo. Nothing written for earlier memos is
        ' affected.
        For Each creditMemoItem As CreditMemo In _creditMemoList
            ' This Try wraps the cancellation check as well as the write, and it has no Finally.
            ' An Exit Sub inside it therefore leaves the method at once, and nothing more runs for
            ' this memo.
            Try

                ' Cancellation is polled once per memo, before any work on that memo. Exit Sub
                ' leaves the rest of the list unwritten and also skips all three child-table
                ' passes, even for memos whose parent rows were already written.
                If gCancel Then
                    ' Subscribers receive CancelEvent before the method returns, and this call
                    ' raises no further StatusEvent or RecordEvent after it.
                    RaiseEvent CancelEvent()
                    ' Exit Sub is used rather than Exit For, so cancelling during the parent pass
                    ' never falls through to the child passes below. This method does not reset
                    ' gCancel, so it is still True when control returns to the caller.
                    Exit Sub
                End If

                ' Incremented before the write is attempted, so gRecordSent also counts memos that
                ' later fail. gRowsUpdated and gRowsAdded are incremented only after a statement
                ' returns without an exception. The pair gRecordSent and gtotalRecord drives the
                ' RecordEvent progress shown during the parent pass.
                gRecordSent += 1
                ' Cleared at the start of each memo, so a failure in the existence query logs an
                ' empty statement rather than the previous memo's SQL.
                SQLInsert = ""
                ' The same status text is raised once for every memo. During the parent pass a
                ' handler therefore receives one identical message per memo, not a single message
                ' for the whole list.
                RaiseEvent StatusEvent("Sending to database: CreditMemo")
                ' This method does not reset gRecordSent, so the reported position continues from
                ' the value it held on entry. Example: entering with gRecordSent at 0 and
                ' gtotalRecord at 50, the third memo raises RecordEvent(3, 50). Entering with
                ' gRecordSent at 10, the same memo raises RecordEvent(13, 50).
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup runs only when gSupportUserDataField is True, gAppendData
                ' is an empty string or RefreshFromQB is writing.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' COUNT(*) always returns exactly one value, so ExecuteScalar returns the
                    ' number of rows holding this TxnID. Any count above zero sends the memo to
                    ' the UPDATE branch, and zero sends it to INSERT.
                    SQLString = "SELECT COUNT(*) FROM creditmemo WHERE " & _
                              "TxnID = @TxnID"
                    ' None of the three values tested above is assigned anywhere in this method,
                    ' and VB's Or evaluates all three operands before deciding. The lookup command
                    ' receives its text and connection through the constructor, unlike the write
                    ' commands below, which set them after their parameters.
                    commandAccess = New OleDbCommand(SQLString, oConnAccess)
                    ' The only parameter, so it binds to the only placeholder. A fresh command is
                    ' built for the lookup so no parameters from an earlier statement are carried
                    ' into it.
                    commandAccess.Parameters.AddWithValue("@TxnID", creditMemoItem.TxnID)
                    ' The new count overwrites the previous memo's value, so loopCount carries
                    ' over between memos only when this lookup is skipped. Example: a TxnID stored
                    ' once gives 1 and the memo is updated. A TxnID stored in two rows gives 2,
                    ' the memo is still updated, and the UPDATE's WHERE clause then changes both
                    ' rows.
                    loopCount = commandAccess.ExecuteScalar()
                    ' The lookup command is disposed as soon as the count is read. If
                    ' ExecuteScalar throws, this line is skipped and the Catch disposes the lookup
                    ' command instead, because commandAccess still refers to it at that point.
                    commandAccess.Dispose()
                End If

                'First test to see if the record already exists.
                If loopCount > 0 Then
                    ' This prefix must match, character for character including the trailing
                    ' space, the string searched for by the Replace after the LSData clause. If
                    ' one is changed and the other is not, a memo with no TimeCreated keeps a
                    ' comma straight after Set.
                    SQLInsert = "UPDATE creditmemo Set "

                    ' A new command for every statement, so the @TxnID parameter left on the
                    ' existence-query command never joins this parameter list.
                    commandAccess = New OleDbCommand
                    ' With evaluates commandAccess once, so every member access inside the block
                    ' goes to this new command. commandAccess is declared outside this method and
                    ' is reassigned for each later statement.
                    With commandAccess
                        ' A newly created command already has an empty Parameters collection, so
                        ' this call removes nothing. The positional count starts at zero either
                        ' way.
                        .Parameters.Clear()

                        ' A field with empty text is left out of the SET list entirely, so an
                        ' empty value from the source never clears a value already stored in the
                        ' row. In VB, a String that is Nothing compares equal to "", so unset
                        ' fields are skipped the same way as empty ones.
                        If creditMemoItem.TimeCreated <> "" Then
                            ' OleDbCommand with CommandType.Text ignores parameter names and binds
                            ' values by their position in the Parameters collection. Each block
                            ' therefore adds its parameter and its SET clause in the same step, so
                            ' the Nth parameter always fills the Nth placeholder. Moving a clause
                            ' without moving its AddWithValue, or the reverse, puts values into
                            ' the wrong columns without raising any error. Convert.ToDateTime
                            ' reads the text with the invariant culture and throws FormatException
                            ' on text it cannot parse. That exception goes to the Catch below, so
                            ' the whole UPDATE for this memo is skipped and its stored row stays
                            ' as it was.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(creditMemoItem.TimeCreated, CultureInfo.InvariantCulture))
                            ' This is the only SET clause written without a leading comma, and
                            ' every clause after it starts with ",". Example: a memo with only
                            ' TimeCreated, RefNumber and TxnID filled gives "UPDATE creditmemo Set
                            ' TimeCreated=@TimeCreated,RefNumber=@RefNumber,LSData=@LSData WHERE
                            ' TxnID=@TxnID". That statement has four parameters, added in that
                            ' same order.
                            SQLInsert &= "TimeCreated=@TimeCreated"
                        End If

                        ' TimeModified goes through the same invariant-culture parse as
                        ' TimeCreated, which reads slash dates month first. Day-first text with a
                        ' day of 12 or less is read with day and month swapped. Day-first text
                        ' with a day above 12 cannot be read month first and throws
                        ' FormatException.
                        If creditMemoItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(creditMemoItem.TimeModified, CultureInfo.InvariantCulture))
                            SQLInsert &= ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is passed as the raw text and never parsed, so any leading
                        ' zeros or non-digit characters are stored exactly as received.
                        If creditMemoItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", creditMemoItem.EditSequence)
                            SQLInsert &= ",EditSequence=@EditSequence"
                        End If

                        If creditMemoItem.TxnNumber <> "" Then
                            ' Int32.Parse accepts only whole numbers within Int32 range. "12.0"
                            ' throws FormatException, and a value above 2147483647 throws
                            ' OverflowException. Either exception skips this memo's write.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(creditMemoItem.TxnNumber))
                            SQLInsert &= ",TxnNumber=@TxnNumber"
                        End If

                        ' Each ListID and FullName pair is checked separately. On update, a memo
                        ' with a CustomerRef_ListID but an empty CustomerRef_FullName sets only
                        ' the ListID column, and the previously stored FullName stays in place.
                        If creditMemoItem.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", creditMemoItem.CustomerRef_ListID)
                            SQLInsert &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If

                        If creditMemoItem.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", creditMemoItem.CustomerRef_FullName)
                            SQLInsert &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If

                        ' The class reference follows the same rule as the customer reference.
                        ' Either half of the pair can be written on its own, and an empty half
                        ' never clears the stored value.
                        If creditMemoItem.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", creditMemoItem.ClassRef_ListID)
                            SQLInsert &= ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If creditMemoItem.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", creditMemoItem.ClassRef_FullName)
                            SQLInsert &= ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        ' Both halves of the receivables account reference are passed as text. No
                        ' lookup or check against another table happens here, so the row receives
                        ' whatever identifiers the memo carries.
                        If creditMemoItem.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", creditMemoItem.ARAccountRef_ListID)
                            SQLInsert &= ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        End If

                        If creditMemoItem.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", creditMemoItem.ARAccountRef_FullName)
                            SQLInsert &= ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        End If

                        ' Template reference fields are plain text. Their place between the
                        ' account and date clauses matters only in that each clause is added
                        ' together with its parameter.
                        If creditMemoItem.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", creditMemoItem.TemplateRef_ListID)
                            SQLInsert &= ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If

                        If creditMemoItem.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", creditMemoItem.TemplateRef_FullName)
                            SQLInsert &= ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If

                        ' TxnDate is converted before its clause is appended. If the text does not
                        ' parse, SQLInsert still ends at the last clause added before it, and the
                        ' Catch logs that partial SET list. Text carrying a UTC offset is
                        ' converted by DateTime parsing to the local time of the machine running
                        ' this code.
                        If creditMemoItem.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(creditMemoItem.TxnDate, CultureInfo.InvariantCulture))
                            SQLInsert &= ",TxnDate=@TxnDate"
                        End If

                        ' RefNumber is kept as text, so a value such as 00123 keeps its leading
                        ' zeros and is never treated as a number by this code.
                        If creditMemoItem.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", creditMemoItem.RefNumber)
                            SQLInsert &= ",RefNumber=@RefNumber"
                        End If

                        ' The ten bill-address fields are independent optional clauses. On update,
                        ' an address line that is blank in the source keeps its old stored text,
                        ' because a blank field is skipped rather than written as an empty string.
                        If creditMemoItem.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", creditMemoItem.BillAddress_Addr1)
                            SQLInsert &= ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If

                        If creditMemoItem.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", creditMemoItem.BillAddress_Addr2)
                            SQLInsert &= ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If

                        If creditMemoItem.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", creditMemoItem.BillAddress_Addr3)
                            SQLInsert &= ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If

                        If creditMemoItem.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", creditMemoItem.BillAddress_Addr4)
                            SQLInsert &= ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If

                        If creditMemoItem.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", creditMemoItem.BillAddress_Addr5)
                            SQLInsert &= ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If

                        ' City, state, postal code and country are text like the address lines.
                        ' The postal code in particular is never parsed, so formats with letters,
                        ' spaces or leading zeros are stored as given.
                        If creditMemoItem.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", creditMemoItem.BillAddress_City)
                            SQLInsert &= ",BillAddress_City=@BillAddress_City"
                        End If

                        If creditMemoItem.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", creditMemoItem.BillAddress_State)
                            SQLInsert &= ",BillAddress_State=@BillAddress_State"
                        End If

                        If creditMemoItem.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", creditMemoItem.BillAddress_PostalCode)
                            SQLInsert &= ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If

                        If creditMemoItem.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", creditMemoItem.BillAddress_Country)
                            SQLInsert &= ",BillAddress_Country=@BillAddress_Country"
                        End If

                        ' The bill-address note closes the bill block. The ship-address block that
                        ' follows repeats the same ten fields under the same skip-when-empty rule.
                        If creditMemoItem.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", creditMemoItem.BillAddress_Note)
                            SQLInsert &= ",BillAddress_Note=@BillAddress_Note"
                        End If

                        ' Ship-address fields follow the same rule as the bill-address fields. On
                        ' update, a memo can therefore change its stored ship city while the
                        ' stored ship street lines stay as they were.
                        If creditMemoItem.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", creditMemoItem.ShipAddress_Addr1)
                            SQLInsert &= ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If

                        If creditMemoItem.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", creditMemoItem.ShipAddress_Addr2)
                            SQLInsert &= ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If

                        If creditMemoItem.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", creditMemoItem.ShipAddress_Addr3)
                            SQLInsert &= ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If

                        If creditMemoItem.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", creditMemoItem.ShipAddress_Addr4)
                            SQLInsert &= ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If

                        If creditMemoItem.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", creditMemoItem.ShipAddress_Addr5)
                            SQLInsert &= ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If

                        If creditMemoItem.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", creditMemoItem.ShipAddress_City)
                            SQLInsert &= ",ShipAddress_City=@ShipAddress_City"
                        End If

                        If creditMemoItem.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", creditMemoItem.ShipAddress_State)
                            SQLInsert &= ",ShipAddress_State=@ShipAddress_State"
                        End If

                        If creditMemoItem.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", creditMemoItem.ShipAddress_PostalCode)
                            SQLInsert &= ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If

                        If creditMemoItem.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", creditMemoItem.ShipAddress_Country)
                            SQLInsert &= ",ShipAddress_Country=@ShipAddress_Country"
                        End If

                        If creditMemoItem.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", creditMemoItem.ShipAddress_Note)
                            SQLInsert &= ",ShipAddress_Note=@ShipAddress_Note"
                        End If

                        If creditMemoItem.IsPending <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False",
                            ' ignoring case and surrounding whitespace. Text such as "1", "0" or
                            ' "Y" throws FormatException, and the memo is skipped.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(creditMemoItem.IsPending))
                            SQLInsert &= ",IsPending=@IsPending"
                        End If

                        ' PONumber is passed through without trimming, so leading or trailing
                        ' spaces in the source become part of the stored value.
                        If creditMemoItem.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", creditMemoItem.PONumber)
                            SQLInsert &= ",PONumber=@PONumber"
                        End If

                        ' Terms references are text pairs like the other references. Only whether
                        ' they are non-empty, not their content, decides whether a clause is
                        ' written.
                        If creditMemoItem.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", creditMemoItem.TermsRef_ListID)
                            SQLInsert &= ",TermsRef_ListID=@TermsRef_ListID"
                        End If

                        If creditMemoItem.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", creditMemoItem.TermsRef_FullName)
                            SQLInsert &= ",TermsRef_FullName=@TermsRef_FullName"
                        End If

                        ' DueDate uses the same conversion as TxnDate. Time-only text such as
                        ' 10:30 parses to that time on the current date, because DateTime parsing
                        ' fills a missing date from today.
                        If creditMemoItem.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(creditMemoItem.DueDate, CultureInfo.InvariantCulture))
                            SQLInsert &= ",DueDate=@DueDate"
                        End If

                        ' Sales representative references are optional text pairs. A memo without
                        ' them produces no SalesRepRef clauses, so on update the stored values are
                        ' left untouched.
                        If creditMemoItem.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", creditMemoItem.SalesRepRef_ListID)
                            SQLInsert &= ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If

                        If creditMemoItem.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", creditMemoItem.SalesRepRef_FullName)
                            SQLInsert &= ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If

                        ' FOB is free text and is stored exactly as received.
                        If creditMemoItem.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", creditMemoItem.FOB)
                            SQLInsert &= ",FOB=@FOB"
                        End If

                        ' ShipDate follows the same parse and failure rule as the other dates. A
                        ' FormatException here abandons this memo's whole UPDATE, including the
                        ' clauses appended before it.
                        If creditMemoItem.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(creditMemoItem.ShipDate, CultureInfo.InvariantCulture))
                            SQLInsert &= ",ShipDate=@ShipDate"
                        End If

                        If creditMemoItem.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", creditMemoItem.ShipMethodRef_ListID)
                            SQLInsert &= ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If

                        If creditMemoItem.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", creditMemoItem.ShipMethodRef_FullName)
                            SQLInsert &= ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If

                        If creditMemoItem.Subtotal <> "" Then
                            ' Convert.ToDecimal reads the text with the invariant culture, so the
                            ' point is the decimal separator whatever the regional settings.
                            ' Decimal keeps the exact digits given: "19.99" is stored as
                            ' 19.99, with no binary rounding.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(creditMemoItem.Subtotal, CultureInfo.InvariantCulture))
                            SQLInsert &= ",Subtotal=@Subtotal"
                        End If

                        ' The sales-tax item reference is written independently of
                        ' SalesTaxPercentage and SalesTaxTotal, and no check here ties the three
                        ' together.
                        If creditMemoItem.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", creditMemoItem.ItemSalesTaxRef_ListID)
                            SQLInsert &= ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If

                        If creditMemoItem.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", creditMemoItem.ItemSalesTaxRef_FullName)
                            SQLInsert &= ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If

                        If creditMemoItem.SalesTaxPercentage <> "" Then
                            ' The percentage is stored as the number in the text with no scaling.
                            ' "7.5" is stored as 7.5, not 0.075.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(creditMemoItem.SalesTaxPercentage, CultureInfo.InvariantCulture))
                            SQLInsert &= ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        ' Convert.ToDecimal with a format provider accepts thousands separators, a
                        ' sign and a decimal point, but not exponents or currency symbols.
                        ' Example: 1,234.50 becomes 1234.50, while 1.5E3 or $5.00 throws
                        ' FormatException and the memo is skipped.
                        If creditMemoItem.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(creditMemoItem.SalesTaxTotal, CultureInfo.InvariantCulture))
                            SQLInsert &= ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        ' A sign may lead or trail the number. Example: -25.00 and 25.00- both
                        ' become -25.00, so negative totals from the source are stored as negative
                        ' decimals.
                        If creditMemoItem.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(creditMemoItem.TotalAmount, CultureInfo.InvariantCulture))
                            SQLInsert &= ",TotalAmount=@TotalAmount"
                        End If

                        ' CreditRemaining is parsed on its own and never compared with
                        ' TotalAmount, so whatever values the source supplies are stored as they
                        ' are.
                        If creditMemoItem.CreditRemaining <> "" Then
                            .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(creditMemoItem.CreditRemaining, CultureInfo.InvariantCulture))
                            SQLInsert &= ",CreditRemaining=@CreditRemaining"
                        End If

                        ' The currency reference halves are text. They are written whether or not
                        ' ExchangeRate is present, and ExchangeRate is written whether or not they
                        ' are.
                        If creditMemoItem.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", creditMemoItem.CurrencyRef_ListID)
                            SQLInsert &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If creditMemoItem.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", creditMemoItem.CurrencyRef_FullName)
                            SQLInsert &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        ' Decimal holds up to 28 significant digits, so a rate such as 1.2345678
                        ' reaches the provider unrounded. The column's own type decides how many
                        ' of those digits are kept.
                        If creditMemoItem.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(creditMemoItem.ExchangeRate, CultureInfo.InvariantCulture))
                            SQLInsert &= ",ExchangeRate=@ExchangeRate"
                        End If

                        ' The home-currency amount is parsed like the other amounts and is not
                        ' recomputed here from CreditRemaining and ExchangeRate.
                        If creditMemoItem.CreditRemainingInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(creditMemoItem.CreditRemainingInHomeCurrency, CultureInfo.InvariantCulture))
                            SQLInsert &= ",CreditRemainingInHomeCurrency=@CreditRemainingInHomeCurrency"
                        End If

                        If creditMemoItem.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", creditMemoItem.Memo)
                            ' Memo is a reserved word in Access SQL, so the column is bracketed.
                            ' Without the brackets the statement fails to parse. The parameter's
                            ' name does not need to match the column, because only its position
                            ' matters for binding.
                            SQLInsert &= ",[Memo]=@FooMemo"
                        End If

                        ' The customer message reference halves are written independently, like
                        ' the other reference pairs.
                        If creditMemoItem.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", creditMemoItem.CustomerMsgRef_ListID)
                            SQLInsert &= ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If

                        If creditMemoItem.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", creditMemoItem.CustomerMsgRef_FullName)
                            SQLInsert &= ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If

                        ' The flag is added as a Boolean value, so AddWithValue gives the
                        ' parameter a Boolean type. A memo whose IsToBePrinted text is neither
                        ' True nor False skips its whole UPDATE, not only this column.
                        If creditMemoItem.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(creditMemoItem.IsToBePrinted))
                            SQLInsert &= ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If creditMemoItem.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(creditMemoItem.IsToBeEmailed))
                            SQLInsert &= ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        ' IsTaxIncluded follows the IsPending rule. The parameter is a Boolean
                        ' whatever the letter case of the source text.
                        If creditMemoItem.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(creditMemoItem.IsTaxIncluded))
                            SQLInsert &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        If creditMemoItem.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", creditMemoItem.CustSalesTaxCodeRef_ListID)
                            SQLInsert &= ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If

                        If creditMemoItem.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", creditMemoItem.CustSalesTaxCodeRef_FullName)
                            SQLInsert &= ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If

                        ' Other is free text and, like every optional column, is written only when
                        ' non-empty.
                        If creditMemoItem.Other <> "" Then
                            .Parameters.AddWithValue("@Other", creditMemoItem.Other)
                            SQLInsert &= ",Other=@Other"
                        End If

                        ' ExternalGUID is not parsed as a Guid, so braces, hyphens and letter case
                        ' are stored exactly as received.
                        If creditMemoItem.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", creditMemoItem.ExternalGUID)
                            SQLInsert &= ",ExternalGUID=@ExternalGUID"
                        End If

                        ' The fifteen custom fields are written in numeric order. A new SET field
                        ' added anywhere above the LSData block keeps its parameter ahead of
                        ' @TxnID, which positional binding requires.
                        If creditMemoItem.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", creditMemoItem.CustomField1)
                            SQLInsert &= ",CustomField1=@CustomField1"
                        End If

                        If creditMemoItem.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", creditMemoItem.CustomField2)
                            SQLInsert &= ",CustomField2=@CustomField2"
                        End If

                        If creditMemoItem.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", creditMemoItem.CustomField3)
                            SQLInsert &= ",CustomField3=@CustomField3"
                        End If

                        If creditMemoItem.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", creditMemoItem.CustomField4)
                            SQLInsert &= ",CustomField4=@CustomField4"
                        End If

                        If creditMemoItem.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", creditMemoItem.CustomField5)
                            SQLInsert &= ",CustomField5=@CustomField5"
                        End If

                        If creditMemoItem.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", creditMemoItem.CustomField6)
                            SQLInsert &= ",CustomField6=@CustomField6"
                        End If

                        If creditMemoItem.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", creditMemoItem.CustomField7)
                            SQLInsert &= ",CustomField7=@CustomField7"
                        End If

                        If creditMemoItem.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", creditMemoItem.CustomField8)
                            SQLInsert &= ",CustomField8=@CustomField8"
                        End If

                        If creditMemoItem.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", creditMemoItem.CustomField9)
                            SQLInsert &= ",CustomField9=@CustomField9"
                        End If

                        If creditMemoItem.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", creditMemoItem.CustomField10)
                            SQLInsert &= ",CustomField10=@CustomField10"
                        End If

                        If creditMemoItem.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", creditMemoItem.CustomField11)
                            SQLInsert &= ",CustomField11=@CustomField11"
                        End If

                        If creditMemoItem.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", creditMemoItem.CustomField12)
                            SQLInsert &= ",CustomField12=@CustomField12"
                        End If

                        If creditMemoItem.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", creditMemoItem.CustomField13)
                            SQLInsert &= ",CustomField13=@CustomField13"
                        End If

                        If creditMemoItem.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", creditMemoItem.CustomField14)
                            SQLInsert &= ",CustomField14=@CustomField14"
                        End If

                        If creditMemoItem.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", creditMemoItem.CustomField15)
                            SQLInsert &= ",CustomField15=@CustomField15"
                        End If

                        ' LSData is written on every update and always as an empty string, outside
                        ' any field check. It is the one clause that does not depend on the source
                        ' memo. The insert branch never names this column, so a newly inserted row
                        ' gets whatever default the table defines for it.
                        .Parameters.AddWithValue("@LSData", "")
                        ' The placeholder and its parameter are added together. LSData is
                        ' therefore always the last SET parameter, followed only by the optional
                        ' UserData and the key.
                        SQLInsert &= ",LSData=@LSData"
                        ' The Replace matters only when TimeCreated was empty, because the first
                        ' clause then begins with a comma. Example: with TimeCreated empty and
                        ' RefNumber filled, Set ,RefNumber=@RefNumber,LSData=@LSData becomes Set
                        ' RefNumber=@RefNumber,LSData=@LSData. Values never appear in the SQL
                        ' text, only placeholders do, so this prefix can occur only at the start.
                        SQLInsert = SQLInsert.Replace("UPDATE creditmemo Set ,", "UPDATE creditmemo Set ")

                        ' UserData comes after LSData, so when it is present its parameter binds
                        ' directly after @LSData.
                        If creditMemoItem.UserData <> "" Then
                            ' UserData is checked after the Replace, which changes nothing for it
                            ' because the Replace touches only the prefix. Its clause is the only
                            ' optional one that comes after LSData.
                            .Parameters.AddWithValue("@UserData", creditMemoItem.UserData)
                            SQLInsert &= ",UserData=@UserData"
                        End If

                        ' The WHERE clause and @TxnID are appended after every SET clause. This
                        ' keeps @TxnID as both the last parameter and the last placeholder, which
                        ' positional binding requires. Adding a new SET field after this block
                        ' would put its parameter after @TxnID and swap the two values.
                        .Parameters.AddWithValue("@TxnID", If(creditMemoItem.TxnID, ""))
                        ' The WHERE clause matches on TxnID alone, so every row holding this TxnID
                        ' receives the same SET values. TxnID itself is never in the SET list, so
                        ' an update cannot change it.
                        SQLInsert &= " WHERE TxnID=@TxnID"


                        ' Setting the connection, command type and text after the parameters does
                        ' not affect binding. Only the order of the Parameters collection does.
                        .Connection = oConnAccess
                        ' CommandType.Text is also the default for a new command. Here it is set
                        ' explicitly alongside the text.
                        .CommandType = CommandType.Text
                        ' CommandText is assigned last, after every SET clause, the Replace and
                        ' the WHERE clause are in place. The executed text is therefore exactly
                        ' what SQLInsert holds now, which is also what the Catch would log.
                        .CommandText = SQLInsert

                    End With
                    ' The returned row count is not inspected. gRowsUpdated is incremented for any
                    ' UPDATE that completes without an exception, including one that matched no
                    ' row.
                    commandAccess.ExecuteNonQuery()
                    ' The command is disposed after a successful execute. If ExecuteNonQuery
                    ' throws, this line is skipped and the Catch disposes the command instead.
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else

                    ' Reset for each memo, so column and placeholder lists from the previous
                    ' insert are not carried into this one.
                    firstpart = ""
                    secondpart = ""

                    ' The column list and the VALUES list are closed and joined only after every
                    ' field has been checked.
                    SQLInsert = "INSERT INTO creditmemo ( "
                    ' This is a separate command from the lookup command, so the INSERT's
                    ' parameters start from an empty collection.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        ' As in the update branch, Clear runs on a fresh command and has nothing
                        ' to remove.
                        .Parameters.Clear()

                        ' TxnID is the only column added here without a leading comma, and every
                        ' later column and placeholder starts with ",". firstpart collects column
                        ' names and secondpart collects the matching placeholders, and both grow
                        ' in the same step as the parameter, so all three stay aligned. Example: a
                        ' memo with only TxnID, RefNumber and TotalAmount filled gives "INSERT
                        ' INTO creditmemo ( TxnID,RefNumber,TotalAmount ) VALUES (
                        ' @TxnID,@RefNumber,@TotalAmount )" with three parameters in that order.
                        If creditMemoItem.TxnID <> "" Then
                            ' The UPDATE passes If(TxnID, "") as its key. The INSERT instead
                            ' leaves TxnID out of the column list when it is Nothing or empty, and
                            ' the column then takes its table default.
                            .Parameters.AddWithValue("@TxnID", creditMemoItem.TxnID)
                            firstpart &= "TxnID"
                            secondpart &= "@TxnID"
                        End If

                        ' From here on every column and placeholder starts with a comma. If TxnID
                        ' was empty, both lists therefore begin with a comma, which the TrimStart
                        ' calls before the VALUES join remove.
                        If creditMemoItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(creditMemoItem.TimeCreated, CultureInfo.InvariantCulture))
                            firstpart &= ",TimeCreated"
                            secondpart &= ",@TimeCreated"
                        End If

                        If creditMemoItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(creditMemoItem.TimeModified, CultureInfo.InvariantCulture))
                            firstpart &= ",TimeModified"
                            secondpart &= ",@TimeModified"
                        End If

                        If creditMemoItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", creditMemoItem.EditSequence)
                            firstpart &= ",EditSequence"
                            secondpart &= ",@EditSequence"
                        End If

                        ' Int32.Parse uses the current culture's number format, while the decimal
                        ' and date conversions name the invariant culture. Surrounding whitespace
                        ' and a leading sign are accepted: " 42 " gives 42 and -5 gives -5. Text
                        ' such as 1,000 throws, because thousands separators are not allowed.
                        If creditMemoItem.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(creditMemoItem.TxnNumber))
                            firstpart &= ",TxnNumber"
                            secondpart &= ",@TxnNumber"
                        End If

                        If creditMemoItem.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", creditMemoItem.CustomerRef_ListID)
                            firstpart &= ",CustomerRef_ListID"
                            secondpart &= ",@CustomerRef_ListID"
                        End If

                        If creditMemoItem.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", creditMemoItem.CustomerRef_FullName)
                            firstpart &= ",CustomerRef_FullName"
                            secondpart &= ",@CustomerRef_FullName"
                        End If

                        If creditMemoItem.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", creditMemoItem.ClassRef_ListID)
                            firstpart &= ",ClassRef_ListID"
                            secondpart &= ",@ClassRef_ListID"
                        End If

                        If creditMemoItem.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", creditMemoItem.ClassRef_FullName)
                            firstpart &= ",ClassRef_FullName"
                            secondpart &= ",@ClassRef_FullName"
                        End If

                        If creditMemoItem.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", creditMemoItem.ARAccountRef_ListID)
                            firstpart &= ",ARAccountRef_ListID"
                            secondpart &= ",@ARAccountRef_ListID"
                        End If

                        If creditMemoItem.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", creditMemoItem.ARAccountRef_FullName)
                            firstpart &= ",ARAccountRef_FullName"
                            secondpart &= ",@ARAccountRef_FullName"
                        End If

                        If creditMemoItem.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", creditMemoItem.TemplateRef_ListID)
                            firstpart &= ",TemplateRef_ListID"
                            secondpart &= ",@TemplateRef_ListID"
                        End If

                        If creditMemoItem.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", creditMemoItem.TemplateRef_FullName)
                            firstpart &= ",TemplateRef_FullName"
                            secondpart &= ",@TemplateRef_FullName"
                        End If

                        ' The insert parses TxnDate exactly as the update does, so the same text
                        ' succeeds or fails in both branches.
                        If creditMemoItem.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(creditMemoItem.TxnDate, CultureInfo.InvariantCulture))
                            firstpart &= ",TxnDate"
                            secondpart &= ",@TxnDate"
                        End If

                        ' RefNumber, like the other text columns, reaches the INSERT unchanged.
                        If creditMemoItem.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", creditMemoItem.RefNumber)
                            firstpart &= ",RefNumber"
                            secondpart &= ",@RefNumber"
                        End If

                        ' On insert, a blank address line is absent from the column list, so the
                        ' new row holds the column's default for it rather than an empty string.
                        If creditMemoItem.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", creditMemoItem.BillAddress_Addr1)
                            firstpart &= ",BillAddress_Addr1"
                            secondpart &= ",@BillAddress_Addr1"
                        End If

                        If creditMemoItem.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", creditMemoItem.BillAddress_Addr2)
                            firstpart &= ",BillAddress_Addr2"
                            secondpart &= ",@BillAddress_Addr2"
                        End If

                        If creditMemoItem.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", creditMemoItem.BillAddress_Addr3)
                            firstpart &= ",BillAddress_Addr3"
                            secondpart &= ",@BillAddress_Addr3"
                        End If

                        If creditMemoItem.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", creditMemoItem.BillAddress_Addr4)
                            firstpart &= ",BillAddress_Addr4"
                            secondpart &= ",@BillAddress_Addr4"
                        End If

                        If creditMemoItem.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", creditMemoItem.BillAddress_Addr5)
                            firstpart &= ",BillAddress_Addr5"
                            secondpart &= ",@BillAddress_Addr5"
                        End If

                        If creditMemoItem.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", creditMemoItem.BillAddress_City)
                            firstpart &= ",BillAddress_City"
                            secondpart &= ",@BillAddress_City"
                        End If

                        If creditMemoItem.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", creditMemoItem.BillAddress_State)
                            firstpart &= ",BillAddress_State"
                            secondpart &= ",@BillAddress_State"
                        End If

                        If creditMemoItem.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", creditMemoItem.BillAddress_PostalCode)
                            firstpart &= ",BillAddress_PostalCode"
                            secondpart &= ",@BillAddress_PostalCode"
                        End If

                        If creditMemoItem.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", creditMemoItem.BillAddress_Country)
                            firstpart &= ",BillAddress_Country"
                            secondpart &= ",@BillAddress_Country"
                        End If

                        If creditMemoItem.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", creditMemoItem.BillAddress_Note)
                            firstpart &= ",BillAddress_Note"
                            secondpart &= ",@BillAddress_Note"
                        End If

                        If creditMemoItem.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", creditMemoItem.ShipAddress_Addr1)
                            firstpart &= ",ShipAddress_Addr1"
                            secondpart &= ",@ShipAddress_Addr1"
                        End If

                        If creditMemoItem.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", creditMemoItem.ShipAddress_Addr2)
                            firstpart &= ",ShipAddress_Addr2"
                            secondpart &= ",@ShipAddress_Addr2"
                        End If

                        If creditMemoItem.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", creditMemoItem.ShipAddress_Addr3)
                            firstpart &= ",ShipAddress_Addr3"
                            secondpart &= ",@ShipAddress_Addr3"
                        End If

                        If creditMemoItem.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", creditMemoItem.ShipAddress_Addr4)
                            firstpart &= ",ShipAddress_Addr4"
                            secondpart &= ",@ShipAddress_Addr4"
                        End If

                        If creditMemoItem.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", creditMemoItem.ShipAddress_Addr5)
                            firstpart &= ",ShipAddress_Addr5"
                            secondpart &= ",@ShipAddress_Addr5"
                        End If

                        If creditMemoItem.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", creditMemoItem.ShipAddress_City)
                            firstpart &= ",ShipAddress_City"
                            secondpart &= ",@ShipAddress_City"
                        End If

                        If creditMemoItem.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", creditMemoItem.ShipAddress_State)
                            firstpart &= ",ShipAddress_State"
                            secondpart &= ",@ShipAddress_State"
                        End If

                        If creditMemoItem.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", creditMemoItem.ShipAddress_PostalCode)
                            firstpart &= ",ShipAddress_PostalCode"
                            secondpart &= ",@ShipAddress_PostalCode"
                        End If

                        If creditMemoItem.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", creditMemoItem.ShipAddress_Country)
                            firstpart &= ",ShipAddress_Country"
                            secondpart &= ",@ShipAddress_Country"
                        End If

                        If creditMemoItem.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", creditMemoItem.ShipAddress_Note)
                            firstpart &= ",ShipAddress_Note"
                            secondpart &= ",@ShipAddress_Note"
                        End If

                        ' IsPending is converted as in the update branch. A FormatException here
                        ' stops this memo before the INSERT is executed, so no row is added and
                        ' gRowsAdded is not incremented.
                        If creditMemoItem.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(creditMemoItem.IsPending))
                            firstpart &= ",IsPending"
                            secondpart &= ",@IsPending"
                        End If

                        If creditMemoItem.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", creditMemoItem.PONumber)
                            firstpart &= ",PONumber"
                            secondpart &= ",@PONumber"
                        End If

                        If creditMemoItem.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", creditMemoItem.TermsRef_ListID)
                            firstpart &= ",TermsRef_ListID"
                            secondpart &= ",@TermsRef_ListID"
                        End If

                        If creditMemoItem.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", creditMemoItem.TermsRef_FullName)
                            firstpart &= ",TermsRef_FullName"
                            secondpart &= ",@TermsRef_FullName"
                        End If

                        If creditMemoItem.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(creditMemoItem.DueDate, CultureInfo.InvariantCulture))
                            firstpart &= ",DueDate"
                            secondpart &= ",@DueDate"
                        End If

                        If creditMemoItem.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", creditMemoItem.SalesRepRef_ListID)
                            firstpart &= ",SalesRepRef_ListID"
                            secondpart &= ",@SalesRepRef_ListID"
                        End If

                        If creditMemoItem.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", creditMemoItem.SalesRepRef_FullName)
                            firstpart &= ",SalesRepRef_FullName"
                            secondpart &= ",@SalesRepRef_FullName"
                        End If

                        If creditMemoItem.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", creditMemoItem.FOB)
                            firstpart &= ",FOB"
                            secondpart &= ",@FOB"
                        End If

                        If creditMemoItem.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(creditMemoItem.ShipDate, CultureInfo.InvariantCulture))
                            firstpart &= ",ShipDate"
                            secondpart &= ",@ShipDate"
                        End If

                        If creditMemoItem.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", creditMemoItem.ShipMethodRef_ListID)
                            firstpart &= ",ShipMethodRef_ListID"
                            secondpart &= ",@ShipMethodRef_ListID"
                        End If

                        If creditMemoItem.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", creditMemoItem.ShipMethodRef_FullName)
                            firstpart &= ",ShipMethodRef_FullName"
                            secondpart &= ",@ShipMethodRef_FullName"
                        End If

                        ' Subtotal uses the same invariant-culture decimal conversion as the
                        ' update branch: thousands separators are accepted and exponents are
                        ' rejected.
                        If creditMemoItem.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(creditMemoItem.Subtotal, CultureInfo.InvariantCulture))
                            firstpart &= ",Subtotal"
                            secondpart &= ",@Subtotal"
                        End If

                        If creditMemoItem.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", creditMemoItem.ItemSalesTaxRef_ListID)
                            firstpart &= ",ItemSalesTaxRef_ListID"
                            secondpart &= ",@ItemSalesTaxRef_ListID"
                        End If

                        If creditMemoItem.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", creditMemoItem.ItemSalesTaxRef_FullName)
                            firstpart &= ",ItemSalesTaxRef_FullName"
                            secondpart &= ",@ItemSalesTaxRef_FullName"
                        End If

                        If creditMemoItem.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(creditMemoItem.SalesTaxPercentage, CultureInfo.InvariantCulture))
                            firstpart &= ",SalesTaxPercentage"
                            secondpart &= ",@SalesTaxPercentage"
                        End If

                        If creditMemoItem.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(creditMemoItem.SalesTaxTotal, CultureInfo.InvariantCulture))
                            firstpart &= ",SalesTaxTotal"
                            secondpart &= ",@SalesTaxTotal"
                        End If

                        If creditMemoItem.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(creditMemoItem.TotalAmount, CultureInfo.InvariantCulture))
                            firstpart &= ",TotalAmount"
                            secondpart &= ",@TotalAmount"
                        End If

                        If creditMemoItem.CreditRemaining <> "" Then
                            .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(creditMemoItem.CreditRemaining, CultureInfo.InvariantCulture))
                            firstpart &= ",CreditRemaining"
                            secondpart &= ",@CreditRemaining"
                        End If

                        If creditMemoItem.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", creditMemoItem.CurrencyRef_ListID)
                            firstpart &= ",CurrencyRef_ListID"
                            secondpart &= ",@CurrencyRef_ListID"
                        End If

                        If creditMemoItem.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", creditMemoItem.CurrencyRef_FullName)
                            firstpart &= ",CurrencyRef_FullName"
                            secondpart &= ",@CurrencyRef_FullName"
                        End If

                        If creditMemoItem.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(creditMemoItem.ExchangeRate, CultureInfo.InvariantCulture))
                            firstpart &= ",ExchangeRate"
                            secondpart &= ",@ExchangeRate"
                        End If

                        If creditMemoItem.CreditRemainingInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(creditMemoItem.CreditRemainingInHomeCurrency, CultureInfo.InvariantCulture))
                            firstpart &= ",CreditRemainingInHomeCurrency"
                            secondpart &= ",@CreditRemainingInHomeCurrency"
                        End If

                        ' The insert brackets the Memo column name in the column list for the same
                        ' reason as the update's SET clause. The placeholder stays unbracketed.
                        If creditMemoItem.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", creditMemoItem.Memo)
                            firstpart &= ",[Memo]"
                            secondpart &= ",@FooMemo"
                        End If

                        If creditMemoItem.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", creditMemoItem.CustomerMsgRef_ListID)
                            firstpart &= ",CustomerMsgRef_ListID"
                            secondpart &= ",@CustomerMsgRef_ListID"
                        End If

                        If creditMemoItem.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", creditMemoItem.CustomerMsgRef_FullName)
                            firstpart &= ",CustomerMsgRef_FullName"
                            secondpart &= ",@CustomerMsgRef_FullName"
                        End If

                        If creditMemoItem.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(creditMemoItem.IsToBePrinted))
                            firstpart &= ",IsToBePrinted"
                            secondpart &= ",@IsToBePrinted"
                        End If

                        If creditMemoItem.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(creditMemoItem.IsToBeEmailed))
                            firstpart &= ",IsToBeEmailed"
                            secondpart &= ",@IsToBeEmailed"
                        End If

                        If creditMemoItem.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(creditMemoItem.IsTaxIncluded))
                            firstpart &= ",IsTaxIncluded"
                            secondpart &= ",@IsTaxIncluded"
                        End If

                        If creditMemoItem.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", creditMemoItem.CustSalesTaxCodeRef_ListID)
                            firstpart &= ",CustSalesTaxCodeRef_ListID"
                            secondpart &= ",@CustSalesTaxCodeRef_ListID"
                        End If

                        If creditMemoItem.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", creditMemoItem.CustSalesTaxCodeRef_FullName)
                            firstpart &= ",CustSalesTaxCodeRef_FullName"
                            secondpart &= ",@CustSalesTaxCodeRef_FullName"
                        End If

                        If creditMemoItem.Other <> "" Then
                            .Parameters.AddWithValue("@Other", creditMemoItem.Other)
                            firstpart &= ",Other"
                            secondpart &= ",@Other"
                        End If

                        If creditMemoItem.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", creditMemoItem.ExternalGUID)
                            firstpart &= ",ExternalGUID"
                            secondpart &= ",@ExternalGUID"
                        End If

                        ' On insert, the custom fields need only keep each column, placeholder and
                        ' parameter in step. Unlike the update, the insert has no key that must
                        ' stay last.
                        If creditMemoItem.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", creditMemoItem.CustomField1)
                            firstpart &= ",CustomField1"
                            secondpart &= ",@CustomField1"
                        End If

                        If creditMemoItem.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", creditMemoItem.CustomField2)
                            firstpart &= ",CustomField2"
                            secondpart &= ",@CustomField2"
                        End If

                        If creditMemoItem.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", creditMemoItem.CustomField3)
                            firstpart &= ",CustomField3"
                            secondpart &= ",@CustomField3"
                        End If

                        If creditMemoItem.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", creditMemoItem.CustomField4)
                            firstpart &= ",CustomField4"
                            secondpart &= ",@CustomField4"
                        End If

                        If creditMemoItem.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", creditMemoItem.CustomField5)
                            firstpart &= ",CustomField5"
                            secondpart &= ",@CustomField5"
                        End If

                        If creditMemoItem.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", creditMemoItem.CustomField6)
                            firstpart &= ",CustomField6"
                            secondpart &= ",@CustomField6"
                        End If

                        If creditMemoItem.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", creditMemoItem.CustomField7)
                            firstpart &= ",CustomField7"
                            secondpart &= ",@CustomField7"
                        End If

                        If creditMemoItem.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", creditMemoItem.CustomField8)
                            firstpart &= ",CustomField8"
                            secondpart &= ",@CustomField8"
                        End If

                        If creditMemoItem.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", creditMemoItem.CustomField9)
                            firstpart &= ",CustomField9"
                            secondpart &= ",@CustomField9"
                        End If

                        If creditMemoItem.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", creditMemoItem.CustomField10)
                            firstpart &= ",CustomField10"
                            secondpart &= ",@CustomField10"
                        End If

                        If creditMemoItem.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", creditMemoItem.CustomField11)
                            firstpart &= ",CustomField11"
                            secondpart &= ",@CustomField11"
                        End If

                        If creditMemoItem.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", creditMemoItem.CustomField12)
                            firstpart &= ",CustomField12"
                            secondpart &= ",@CustomField12"
                        End If

                        If creditMemoItem.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", creditMemoItem.CustomField13)
                            firstpart &= ",CustomField13"
                            secondpart &= ",@CustomField13"
                        End If

                        If creditMemoItem.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", creditMemoItem.CustomField14)
                            firstpart &= ",CustomField14"
                            secondpart &= ",@CustomField14"
                        End If

                        If creditMemoItem.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", creditMemoItem.CustomField15)
                            firstpart &= ",CustomField15"
                            secondpart &= ",@CustomField15"
                        End If

                        ' UserData is the insert's last column. The insert has no LSData column,
                        ' so apart from TxnID the insert and update column sets differ by that one
                        ' column.
                        If creditMemoItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", creditMemoItem.UserData)
                            firstpart &= ",UserData"
                            secondpart &= ",@UserData"
                        End If

                        ' Parentheses and the VALUES keyword are added around the two lists here.
                        ' The lists hold only the columns whose text was non-empty, so any column
                        ' not named takes its table default.
                        SQLInsert &= firstpart.TrimStart(","c) & " ) VALUES ( " & secondpart.TrimStart(","c) & " )"
                        ' TrimStart removes only leading commas. When every field is empty, both
                        ' lists stay empty and the command text becomes INSERT INTO creditmemo (
                        ' ) VALUES (  ), which is not a valid INSERT. The execute below then
                        ' throws, and the Catch logs that text.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' The text assigned here is also what the Catch logs if the execute
                        ' throws.
                        .CommandText = SQLInsert

                    End With
                    ' When the lookup did not run, a memo whose TxnID already has a row still
                    ' reaches this INSERT. Whether a second row is accepted depends on the table's
                    ' indexes, and a rejection arrives as an exception handled by the Catch.
                    commandAccess.ExecuteNonQuery()
                    ' The command is disposed after a successful execute. gRowsAdded is
                    ' incremented on the next line only after both calls return.
                    commandAccess.Dispose()
                    ' Reached only after ExecuteNonQuery returns, so gRowsAdded counts only
                    ' inserts that completed.
                    gRowsAdded += 1
                End If


            Catch ex As Exception
                ' The Nothing test covers the case where no command has been assigned yet.
                ' Otherwise whichever command commandAccess last referred to is disposed, and that
                ' may be one already disposed after an earlier successful statement.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The logged SQL contains parameter placeholders, not values, so the TxnID in the
                ' message is what identifies the record. After logging, the loop moves on to the
                ' next memo.
                glog.LogEntry(gError, "Error Populating Access db. " & "TxnID:" & creditMemoItem.TxnID & ". " & SQLInsert & " " & ex.Message, gMyName, False)
                ' The same exception message is also passed to NewError under TableNameQB, in
                ' addition to the log entry.
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)

            End Try


        Next

        ' Child tables are written only when gSupportSubTablesPopulate is True. The Then branch is
        ' empty, so otherwise nothing runs after the parent pass.
        If gSupportSubTablesPopulate = False Then

        Else

            ''Populate linkedTxn table
            For Each creditMemoItem As CreditMemo In _creditMemoList
                ' A memo with no linked transactions skips this whole block, including the
                ' cancellation check, and gets only the DeleteChildRecordFromDB call in the Else
                ' below.
                If creditMemoItem.linkedTxnList.Count > 0 Then
                    ' Each memo's linked-transaction writes have their own Try, so one memo's
                    ' failure in this pass does not stop the linked rows of later memos.
                    Try

                        ' In the child passes, cancellation is checked once per memo that has
                        ' child rows, not once per child row.
                        If gCancel Then
                            ' This raises the same CancelEvent as the parent pass. After it,
                            ' neither the line pass nor the group pass runs.
                            RaiseEvent CancelEvent()
                            ' Rows already written for earlier memos in this pass, and all parent
                            ' rows, remain in place.
                            Exit Sub
                        End If
                        ' Called once per memo, keyed by the memo's TxnID, and before any
                        ' linkedtxnret row for this memo is inserted.
                        DeleteChildRecordFromDB("linkedtxnret", creditMemoItem.TxnID)
                        ' Raised once per memo that has linked transactions. Memos without any
                        ' raise no status text in this pass.
                        RaiseEvent StatusEvent("Sending to database: " & "LinkedTxn")
                        ' ctr and ctrTotal restart for each memo. During child passes, RecordEvent
                        ' reports progress within a single memo's children, not across the whole
                        ' list as in the parent pass.
                        Dim ctr As Long = 0
                        ' ctrTotal is read from the list's Count before the loop. It matches the
                        ' number of RecordEvent calls this memo produces unless an insert fails
                        ' part-way.
                        Dim ctrTotal As Long = creditMemoItem.linkedTxnList.Count
                        For Each linkedTxnItem In creditMemoItem.linkedTxnList
                            ctr += 1
                            ' Example: a memo with three linked transactions raises RecordEvent(1,
                            ' 3), RecordEvent(2, 3) and RecordEvent(3, 3), each before its INSERT
                            ' runs. A row whose INSERT then fails has therefore already been
                            ' counted.
                            RaiseEvent RecordEvent(ctr, ctrTotal)
                            ' firstpart and secondpart still hold the previous row's lists, or
                            ' those from the parent pass, so they are cleared for every linked
                            ' transaction.
                            firstpart = ""
                            secondpart = ""
                            ' Inserts only; the child passes contain no update path.
                            SQLInsert = "INSERT INTO linkedtxnret ( "
                            ' One command per linked transaction. Each is created, executed and
                            ' disposed before the next row starts.
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' This TxnID belongs to the linked transaction, not to the memo.
                                ' It is the first column and has no leading comma, following the
                                ' same positional rule as the parent insert.
                                If linkedTxnItem.TxnID <> "" Then
                                    ' A linked transaction without a TxnID leaves that column out.
                                    ' TrimStart then removes the leading comma of the next column
                                    ' that is present.
                                    .Parameters.AddWithValue("@TxnID", linkedTxnItem.TxnID)
                                    firstpart &= "TxnID"
                                    secondpart &= "@TxnID"
                                End If

                                ' TxnType and LinkType are stored as text, and this code does not
                                ' restrict them to any set of values.
                                If linkedTxnItem.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", linkedTxnItem.TxnType)
                                    firstpart &= ",TxnType"
                                    secondpart &= ",@TxnType"
                                End If

                                If linkedTxnItem.TxnDate <> "" Then
                                    ' The same invariant-culture date parsing applies here. A
                                    ' failure stops the rest of this memo's linked rows.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linkedTxnItem.TxnDate, CultureInfo.InvariantCulture))
                                    firstpart &= ",TxnDate"
                                    secondpart &= ",@TxnDate"
                                End If

                                If linkedTxnItem.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", linkedTxnItem.RefNumber)
                                    firstpart &= ",RefNumber"
                                    secondpart &= ",@RefNumber"
                                End If

                                If linkedTxnItem.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", linkedTxnItem.LinkType)
                                    firstpart &= ",LinkType"
                                    secondpart &= ",@LinkType"
                                End If

                                ' Amount uses the invariant-culture decimal conversion. A signed,
                                ' thousands-separated amount such as -1,000.00 becomes -1000.00.
                                If linkedTxnItem.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linkedTxnItem.Amount, CultureInfo.InvariantCulture))
                                    firstpart &= ",Amount"
                                    secondpart &= ",@Amount"
                                End If

                                ' PARENT_IDKEY is written exactly as the child item holds it.
                                ' Nothing here fills it from the memo's TxnID.
                                If linkedTxnItem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", linkedTxnItem.PARENT_IDKEY)
                                    firstpart &= ",PARENT_IDKEY"
                                    secondpart &= ",@PARENT_IDKEY"
                                End If

                                ' CStr allows the emptiness test to apply to SeqNum. Int32.Parse
                                ' then requires SeqNum's text to be a whole number within Int32
                                ' range: "3" parses to 3, and "3.0" throws.
                                If CStr(linkedTxnItem.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(linkedTxnItem.SeqNum))
                                    firstpart &= ",SeqNum"
                                    secondpart &= ",@SeqNum"
                                End If

                                ' This is the same join as the parent insert. A linked transaction
                                ' with every field empty gives empty lists, so its INSERT throws
                                ' and this memo's remaining linked transactions are skipped.
                                SQLInsert &= firstpart.TrimStart(","c) & " ) VALUES ( " & secondpart.TrimStart(","c) & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLInsert

                            End With
                            ' One INSERT per child row, each on its own command.
                            commandAccess.ExecuteNonQuery()
                            ' The command is disposed after each successful insert, and the next
                            ' iteration replaces commandAccess with a new command.
                            commandAccess.Dispose()

                        Next
                    Catch ex As Exception
                        ' After a failure, commandAccess holds the failing row's command. If the
                        ' exception was thrown before a new command was assigned, it holds an
                        ' earlier one, which is disposed here.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' A failure stops only the remaining linked rows of this memo. Rows
                        ' already inserted for this memo stay, and the loop continues with the
                        ' next memo.
                        glog.LogEntry(gError, "Error Populating Access db. " & "TxnID:" & creditMemoItem.TxnID & ". " & SQLInsert & " " & ex.Message, gMyName, False)
                        ' Errors are recorded under TableNameQB, the same name the parent pass
                        ' uses, so errors from this child table and from the parent table arrive
                        ' under one name.
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)

                    End Try
                Else
                    ' This call sits outside the Try. An exception from it is not caught here: it
                    ' ends AccessPopulate and skips everything after it.
                    DeleteChildRecordFromDB("linkedtxnret", creditMemoItem.TxnID)
                End If
            Next
            '' End Populate LinkedTxn table


            ''Populate CreditMemoLineRet Table
            For Each creditMemoItem As CreditMemo In _creditMemoList
                ' A memo with no top-level lines skips this block and gets only the
                ' DeleteChildRecordFromDB call in the Else below.
                If creditMemoItem.creditMemoLineRetList.Count > 0 Then
                    ' A separate Try per memo, as in the linked-transaction pass. This pass starts
                    ' only after the linked-transaction pass has gone through every memo.
                    Try
                        ' Cancelling here stops both this pass and the group pass.
                        ' Linked-transaction rows written in the previous pass remain.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Keyed by the memo's TxnID, and called once before this memo's lines are
                        ' inserted.
                        DeleteChildRecordFromDB("creditmemolineret", creditMemoItem.TxnID)
                        ' Raised once per memo that has top-level lines.
                        RaiseEvent StatusEvent("Sending to database: " & "CreditMemoLineRet")
                        Dim ctr As Long = 0
                        ' ctrTotal counts top-level lines only. Lines inside groups are written in
                        ' the group pass and are not included.
                        Dim ctrTotal As Long = creditMemoItem.creditMemoLineRetList.Count
                        For Each creditMemoLineRetItem In creditMemoItem.creditMemoLineRetList
                            ctr += 1
                            ' Example: a memo with two top-level lines raises RecordEvent(1, 2)
                            ' and RecordEvent(2, 2), and ctr restarts at 1 for the next memo.
                            RaiseEvent RecordEvent(ctr, ctrTotal)
                            ' Both lists are cleared for each line, so no column from the previous
                            ' line's INSERT is carried over.
                            firstpart = ""
                            secondpart = ""
                            SQLInsert = "INSERT INTO creditmemolineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID is the first column and has no leading comma. Every
                                ' later column and placeholder starts with ",".
                                If creditMemoLineRetItem.TxnLineID <> "" Then
                                    ' TxnLineID is written as the line holds it, and nothing here
                                    ' checks it for duplicates.
                                    .Parameters.AddWithValue("@TxnLineID", creditMemoLineRetItem.TxnLineID)
                                    firstpart &= "TxnLineID"
                                    secondpart &= "@TxnLineID"
                                End If

                                ' The item reference halves are optional text, each written only
                                ' when non-empty.
                                If creditMemoLineRetItem.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", creditMemoLineRetItem.ItemRef_ListID)
                                    firstpart &= ",ItemRef_ListID"
                                    secondpart &= ",@ItemRef_ListID"
                                End If

                                If creditMemoLineRetItem.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", creditMemoLineRetItem.ItemRef_FullName)
                                    firstpart &= ",ItemRef_FullName"
                                    secondpart &= ",@ItemRef_FullName"
                                End If

                                ' DESC is an SQL keyword, so the column is bracketed. Without the
                                ' brackets the INSERT fails to parse.
                                If creditMemoLineRetItem.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", creditMemoLineRetItem.Desc)
                                    firstpart &= ",[Desc]"
                                    secondpart &= ",@FooDesc"
                                End If

                                If creditMemoLineRetItem.Quantity <> "" Then
                                    ' Quantity is parsed as Decimal, so fractional quantities such
                                    ' as "2.5" are kept exactly.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(creditMemoLineRetItem.Quantity, CultureInfo.InvariantCulture))
                                    firstpart &= ",Quantity"
                                    secondpart &= ",@Quantity"
                                End If

                                ' UnitOfMeasure and the override set reference are text and are
                                ' not checked against each other.
                                If creditMemoLineRetItem.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", creditMemoLineRetItem.UnitOfMeasure)
                                    firstpart &= ",UnitOfMeasure"
                                    secondpart &= ",@UnitOfMeasure"
                                End If

                                If creditMemoLineRetItem.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", creditMemoLineRetItem.OverrideUOMSetRef_ListID)
                                    firstpart &= ",OverrideUOMSetRef_ListID"
                                    secondpart &= ",@OverrideUOMSetRef_ListID"
                                End If

                                If creditMemoLineRetItem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", creditMemoLineRetItem.OverrideUOMSetRef_FullName)
                                    firstpart &= ",OverrideUOMSetRef_FullName"
                                    secondpart &= ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Rate is added as a Decimal, so a rate such as 0.3333333 is
                                ' passed with all its digits. The column's type decides what is
                                ' kept.
                                If creditMemoLineRetItem.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(creditMemoLineRetItem.Rate, CultureInfo.InvariantCulture))
                                    firstpart &= ",Rate"
                                    secondpart &= ",@Rate"
                                End If

                                If creditMemoLineRetItem.RatePercent <> "" Then
                                    ' RatePercent is stored as given with no scaling. "10" is
                                    ' stored as 10.
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(creditMemoLineRetItem.RatePercent, CultureInfo.InvariantCulture))
                                    firstpart &= ",RatePercent"
                                    secondpart &= ",@RatePercent"
                                End If

                                If creditMemoLineRetItem.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", creditMemoLineRetItem.ClassRef_ListID)
                                    firstpart &= ",ClassRef_ListID"
                                    secondpart &= ",@ClassRef_ListID"
                                End If

                                If creditMemoLineRetItem.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", creditMemoLineRetItem.ClassRef_FullName)
                                    firstpart &= ",ClassRef_FullName"
                                    secondpart &= ",@ClassRef_FullName"
                                End If

                                ' Amount is taken from the source and not recomputed here from
                                ' Quantity and Rate. Each value is stored as given.
                                If creditMemoLineRetItem.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(creditMemoLineRetItem.Amount, CultureInfo.InvariantCulture))
                                    firstpart &= ",Amount"
                                    secondpart &= ",@Amount"
                                End If

                                ' TaxAmount uses the same decimal conversion and is likewise
                                ' stored without any check against Amount.
                                If creditMemoLineRetItem.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(creditMemoLineRetItem.TaxAmount, CultureInfo.InvariantCulture))
                                    firstpart &= ",TaxAmount"
                                    secondpart &= ",@TaxAmount"
                                End If

                                ' Inventory site and site location references are written
                                ' independently, so a line may carry a site without a location or
                                ' the reverse.
                                If creditMemoLineRetItem.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", creditMemoLineRetItem.InvSiteRef_ListID)
                                    firstpart &= ",InvSiteRef_ListID"
                                    secondpart &= ",@InvSiteRef_ListID"
                                End If

                                If creditMemoLineRetItem.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", creditMemoLineRetItem.InvSiteRef_FullName)
                                    firstpart &= ",InvSiteRef_FullName"
                                    secondpart &= ",@InvSiteRef_FullName"
                                End If

                                If creditMemoLineRetItem.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", creditMemoLineRetItem.InvSiteLocRef_ListID)
                                    firstpart &= ",InvSiteLocRef_ListID"
                                    secondpart &= ",@InvSiteLocRef_ListID"
                                End If

                                If creditMemoLineRetItem.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", creditMemoLineRetItem.InvSiteLocRef_FullName)
                                    firstpart &= ",InvSiteLocRef_FullName"
                                    secondpart &= ",@InvSiteLocRef_FullName"
                                End If

                                ' Serial and lot numbers are text and keep any leading zeros.
                                If creditMemoLineRetItem.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", creditMemoLineRetItem.SerialNumber)
                                    firstpart &= ",SerialNumber"
                                    secondpart &= ",@SerialNumber"
                                End If

                                If creditMemoLineRetItem.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", creditMemoLineRetItem.LotNumber)
                                    firstpart &= ",LotNumber"
                                    secondpart &= ",@LotNumber"
                                End If

                                ' ServiceDate uses the invariant-culture date conversion. An
                                ' unparsable value ends this memo's line pass here, before this
                                ' line's INSERT runs.
                                If creditMemoLineRetItem.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(creditMemoLineRetItem.ServiceDate, CultureInfo.InvariantCulture))
                                    firstpart &= ",ServiceDate"
                                    secondpart &= ",@ServiceDate"
                                End If

                                If creditMemoLineRetItem.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", creditMemoLineRetItem.SalesTaxCodeRef_ListID)
                                    firstpart &= ",SalesTaxCodeRef_ListID"
                                    secondpart &= ",@SalesTaxCodeRef_ListID"
                                End If

                                If creditMemoLineRetItem.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", creditMemoLineRetItem.SalesTaxCodeRef_FullName)
                                    firstpart &= ",SalesTaxCodeRef_FullName"
                                    secondpart &= ",@SalesTaxCodeRef_FullName"
                                End If

                                ' IsTaxable accepts only True or False, in any letter case. A line
                                ' with other text throws, so neither it nor the memo's later lines
                                ' are inserted.
                                If creditMemoLineRetItem.IsTaxable <> "" Then
                                    .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(creditMemoLineRetItem.IsTaxable))
                                    firstpart &= ",IsTaxable"
                                    secondpart &= ",@IsTaxable"
                                End If

                                ' Other1 and Other2 are free text, written only when non-empty.
                                If creditMemoLineRetItem.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", creditMemoLineRetItem.Other1)
                                    firstpart &= ",Other1"
                                    secondpart &= ",@Other1"
                                End If

                                If creditMemoLineRetItem.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", creditMemoLineRetItem.Other2)
                                    firstpart &= ",Other2"
                                    secondpart &= ",@Other2"
                                End If

                                ' The card fields are passed as the text the line item holds,
                                ' without trimming or reformatting.
                                If creditMemoLineRetItem.CCTII_CreditCardNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardNumber", creditMemoLineRetItem.CCTII_CreditCardNumber)
                                    firstpart &= ",CCTII_CreditCardNumber"
                                    secondpart &= ",@CCTII_CreditCardNumber"
                                End If

                                If creditMemoLineRetItem.CCTII_ExpirationMonth <> "" Then
                                    ' Expiration month and year are parsed as integers. "07"
                                    ' becomes 7, so any leading zero is not kept in the stored
                                    ' value.
                                    .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(creditMemoLineRetItem.CCTII_ExpirationMonth))
                                    firstpart &= ",CCTII_ExpirationMonth"
                                    secondpart &= ",@CCTII_ExpirationMonth"
                                End If

                                ' The year is parsed as a whole number with no century adjustment.
                                ' A four-digit year keeps four digits, and a two-digit year such
                                ' as 25 is stored as 25.
                                If creditMemoLineRetItem.CCTII_ExpirationYear <> "" Then
                                    .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(creditMemoLineRetItem.CCTII_ExpirationYear))
                                    firstpart &= ",CCTII_ExpirationYear"
                                    secondpart &= ",@CCTII_ExpirationYear"
                                End If

                                ' Name, address and postal code on the card are text and are
                                ' stored as received.
                                If creditMemoLineRetItem.CCTII_NameOnCard <> "" Then
                                    .Parameters.AddWithValue("@CCTII_NameOnCard", creditMemoLineRetItem.CCTII_NameOnCard)
                                    firstpart &= ",CCTII_NameOnCard"
                                    secondpart &= ",@CCTII_NameOnCard"
                                End If

                                If creditMemoLineRetItem.CCTII_CreditCardAddress <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardAddress", creditMemoLineRetItem.CCTII_CreditCardAddress)
                                    firstpart &= ",CCTII_CreditCardAddress"
                                    secondpart &= ",@CCTII_CreditCardAddress"
                                End If

                                If creditMemoLineRetItem.CCTII_CreditCardPostalCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", creditMemoLineRetItem.CCTII_CreditCardPostalCode)
                                    firstpart &= ",CCTII_CreditCardPostalCode"
                                    secondpart &= ",@CCTII_CreditCardPostalCode"
                                End If

                                If creditMemoLineRetItem.CCTII_CommercialCardCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CommercialCardCode", creditMemoLineRetItem.CCTII_CommercialCardCode)
                                    firstpart &= ",CCTII_CommercialCardCode"
                                    secondpart &= ",@CCTII_CommercialCardCode"
                                End If

                                ' Transaction mode and transaction type are stored as text, with
                                ' no restriction on their values here.
                                If creditMemoLineRetItem.CCTII_TransactionMode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_TransactionMode", creditMemoLineRetItem.CCTII_TransactionMode)
                                    firstpart &= ",CCTII_TransactionMode"
                                    secondpart &= ",@CCTII_TransactionMode"
                                End If

                                If creditMemoLineRetItem.CCTII_CreditCardTxnType <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardTxnType", creditMemoLineRetItem.CCTII_CreditCardTxnType)
                                    firstpart &= ",CCTII_CreditCardTxnType"
                                    secondpart &= ",@CCTII_CreditCardTxnType"
                                End If

                                If creditMemoLineRetItem.CCTRI_ResultCode <> "" Then
                                    ' The result code is parsed as Int32. Non-numeric text throws
                                    ' FormatException and ends this memo's line pass.
                                    .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(creditMemoLineRetItem.CCTRI_ResultCode))
                                    firstpart &= ",CCTRI_ResultCode"
                                    secondpart &= ",@CCTRI_ResultCode"
                                End If

                                ' The result message is free text.
                                If creditMemoLineRetItem.CCTRI_ResultMessage <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultMessage", creditMemoLineRetItem.CCTRI_ResultMessage)
                                    firstpart &= ",CCTRI_ResultMessage"
                                    secondpart &= ",@CCTRI_ResultMessage"
                                End If

                                If creditMemoLineRetItem.CCTRI_CreditCardTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CreditCardTransID", creditMemoLineRetItem.CCTRI_CreditCardTransID)
                                    firstpart &= ",CCTRI_CreditCardTransID"
                                    secondpart &= ",@CCTRI_CreditCardTransID"
                                End If

                                If creditMemoLineRetItem.CCTRI_MerchantAccountNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", creditMemoLineRetItem.CCTRI_MerchantAccountNumber)
                                    firstpart &= ",CCTRI_MerchantAccountNumber"
                                    secondpart &= ",@CCTRI_MerchantAccountNumber"
                                End If

                                If creditMemoLineRetItem.CCTRI_AuthorizationCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AuthorizationCode", creditMemoLineRetItem.CCTRI_AuthorizationCode)
                                    firstpart &= ",CCTRI_AuthorizationCode"
                                    secondpart &= ",@CCTRI_AuthorizationCode"
                                End If

                                If creditMemoLineRetItem.CCTRI_AVSStreet <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSStreet", creditMemoLineRetItem.CCTRI_AVSStreet)
                                    firstpart &= ",CCTRI_AVSStreet"
                                    secondpart &= ",@CCTRI_AVSStreet"
                                End If

                                If creditMemoLineRetItem.CCTRI_AVSZip <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSZip", creditMemoLineRetItem.CCTRI_AVSZip)
                                    firstpart &= ",CCTRI_AVSZip"
                                    secondpart &= ",@CCTRI_AVSZip"
                                End If

                                If creditMemoLineRetItem.CCTRI_CardSecurityCodeMatch <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", creditMemoLineRetItem.CCTRI_CardSecurityCodeMatch)
                                    firstpart &= ",CCTRI_CardSecurityCodeMatch"
                                    secondpart &= ",@CCTRI_CardSecurityCodeMatch"
                                End If

                                If creditMemoLineRetItem.CCTRI_ReconBatchID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ReconBatchID", creditMemoLineRetItem.CCTRI_ReconBatchID)
                                    firstpart &= ",CCTRI_ReconBatchID"
                                    secondpart &= ",@CCTRI_ReconBatchID"
                                End If

                                ' The payment grouping code is parsed as Int32, like the result
                                ' code. Text with a decimal point or a thousands separator throws.
                                If creditMemoLineRetItem.CCTRI_PaymentGroupingCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(creditMemoLineRetItem.CCTRI_PaymentGroupingCode))
                                    firstpart &= ",CCTRI_PaymentGroupingCode"
                                    secondpart &= ",@CCTRI_PaymentGroupingCode"
                                End If

                                ' Payment status is stored as text, and this code does not check
                                ' it against any list of values.
                                If creditMemoLineRetItem.CCTRI_PaymentStatus <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentStatus", creditMemoLineRetItem.CCTRI_PaymentStatus)
                                    firstpart &= ",CCTRI_PaymentStatus"
                                    secondpart &= ",@CCTRI_PaymentStatus"
                                End If

                                If creditMemoLineRetItem.CCTRI_TxnAuthorizationTime <> "" Then
                                    ' The authorization time goes through the same
                                    ' invariant-culture Convert.ToDateTime as the other dates.
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(creditMemoLineRetItem.CCTRI_TxnAuthorizationTime, CultureInfo.InvariantCulture))
                                    firstpart &= ",CCTRI_TxnAuthorizationTime"
                                    secondpart &= ",@CCTRI_TxnAuthorizationTime"
                                End If

                                If creditMemoLineRetItem.CCTRI_TxnAuthorizationStamp <> "" Then
                                    ' The authorization stamp is parsed as Int32. A value above
                                    ' 2147483647 throws OverflowException and ends this memo's
                                    ' line pass.
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(creditMemoLineRetItem.CCTRI_TxnAuthorizationStamp))
                                    firstpart &= ",CCTRI_TxnAuthorizationStamp"
                                    secondpart &= ",@CCTRI_TxnAuthorizationStamp"
                                End If

                                ' The client transaction ID is stored as text.
                                If creditMemoLineRetItem.CCTRI_ClientTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ClientTransID", creditMemoLineRetItem.CCTRI_ClientTransID)
                                    firstpart &= ",CCTRI_ClientTransID"
                                    secondpart &= ",@CCTRI_ClientTransID"
                                End If

                                ' The line's fifteen custom fields follow the memo's pattern.
                                ' Adding or removing one means changing both this insert and the
                                ' matching insert for lines inside groups further down.
                                If creditMemoLineRetItem.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", creditMemoLineRetItem.CustomField1)
                                    firstpart &= ",CustomField1"
                                    secondpart &= ",@CustomField1"
                                End If

                                If creditMemoLineRetItem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", creditMemoLineRetItem.CustomField2)
                                    firstpart &= ",CustomField2"
                                    secondpart &= ",@CustomField2"
                                End If

                                If creditMemoLineRetItem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", creditMemoLineRetItem.CustomField3)
                                    firstpart &= ",CustomField3"
                                    secondpart &= ",@CustomField3"
                                End If

                                If creditMemoLineRetItem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", creditMemoLineRetItem.CustomField4)
                                    firstpart &= ",CustomField4"
                                    secondpart &= ",@CustomField4"
                                End If

                                If creditMemoLineRetItem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", creditMemoLineRetItem.CustomField5)
                                    firstpart &= ",CustomField5"
                                    secondpart &= ",@CustomField5"
                                End If

                                If creditMemoLineRetItem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", creditMemoLineRetItem.CustomField6)
                                    firstpart &= ",CustomField6"
                                    secondpart &= ",@CustomField6"
                                End If

                                If creditMemoLineRetItem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", creditMemoLineRetItem.CustomField7)
                                    firstpart &= ",CustomField7"
                                    secondpart &= ",@CustomField7"
                                End If

                                If creditMemoLineRetItem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", creditMemoLineRetItem.CustomField8)
                                    firstpart &= ",CustomField8"
                                    secondpart &= ",@CustomField8"
                                End If

                                If creditMemoLineRetItem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", creditMemoLineRetItem.CustomField9)
                                    firstpart &= ",CustomField9"
                                    secondpart &= ",@CustomField9"
                                End If

                                If creditMemoLineRetItem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", creditMemoLineRetItem.CustomField10)
                                    firstpart &= ",CustomField10"
                                    secondpart &= ",@CustomField10"
                                End If

                                If creditMemoLineRetItem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", creditMemoLineRetItem.CustomField11)
                                    firstpart &= ",CustomField11"
                                    secondpart &= ",@CustomField11"
                                End If

                                If creditMemoLineRetItem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", creditMemoLineRetItem.CustomField12)
                                    firstpart &= ",CustomField12"
                                    secondpart &= ",@CustomField12"
                                End If

                                If creditMemoLineRetItem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", creditMemoLineRetItem.CustomField13)
                                    firstpart &= ",CustomField13"
                                    secondpart &= ",@CustomField13"
                                End If

                                If creditMemoLineRetItem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", creditMemoLineRetItem.CustomField14)
                                    firstpart &= ",CustomField14"
                                    secondpart &= ",@CustomField14"
                                End If

                                If creditMemoLineRetItem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", creditMemoLineRetItem.CustomField15)
                                    firstpart &= ",CustomField15"
                                    secondpart &= ",@CustomField15"
                                End If

                                ' The top-level line's PARENT_IDKEY is written as the item holds
                                ' it. This pass does not fill it from the memo's TxnID.
                                If creditMemoLineRetItem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", creditMemoLineRetItem.PARENT_IDKEY)
                                    firstpart &= ",PARENT_IDKEY"
                                    secondpart &= ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is written as the item holds it. For top-level
                                ' lines it is normally empty, and then the column is left out of
                                ' the INSERT.
                                If creditMemoLineRetItem.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", creditMemoLineRetItem.GroupPARENT_IDKEY)
                                    firstpart &= ",GroupPARENT_IDKEY"
                                    secondpart &= ",@GroupPARENT_IDKEY"
                                End If

                                ' The same SeqNum rule as for linked transactions.
                                If CStr(creditMemoLineRetItem.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(creditMemoLineRetItem.SeqNum))
                                    firstpart &= ",SeqNum"
                                    secondpart &= ",@SeqNum"
                                End If

                                ' This is the same join as the other inserts. TrimStart removes
                                ' the leading comma left when TxnLineID is empty, and a line with
                                ' no non-empty field gives empty lists and an INSERT that throws.
                                SQLInsert &= firstpart.TrimStart(","c) & " ) VALUES ( " & secondpart.TrimStart(","c) & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLInsert

                            End With
                            ' Lines are inserted in list order, one statement each, so a failure
                            ' leaves this memo's earlier lines in the table.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Next
                    Catch ex As Exception
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' A failure stops the rest of this memo's lines. Lines already inserted
                        ' for this memo stay, and the next memo continues.
                        glog.LogEntry(gError, "Error Populating Access db. " & "TxnID:" & creditMemoItem.TxnID & ". " & SQLInsert & " " & ex.Message, gMyName, False)
                        ' Errors are recorded under TableNameQB as in the other passes. The logged
                        ' SQLInsert text is what shows which table was being written.
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)

                    End Try
                Else
                    ' This call is outside the Try, like the Else branch of the linked-transaction
                    ' pass. An exception from it ends AccessPopulate, and the group pass does not
                    ' run.
                    DeleteChildRecordFromDB("creditmemolineret", creditMemoItem.TxnID)
                End If
            Next

            ''Populate CreditMemoLineGroupRet Table
            For Each creditMemoItem As CreditMemo In _creditMemoList
                ' This pass runs after every memo's top-level lines have been written, so group
                ' rows and their lines come last.
                If creditMemoItem.creditMemoLineGroupRetList.Count > 0 Then
                    ' One Try covers the memo's groups and the lines inside them. A failure in any
                    ' of these ends the rest of this memo's group work.
                    Try
                        ' gCancel is checked once per memo that has groups. Inside a memo, neither
                        ' the group loop nor the nested line loop checks it.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Keyed by the memo's TxnID, and called once per memo that has groups,
                        ' before any group row is written.
                        DeleteChildRecordFromDB("creditmemolinegroupret", creditMemoItem.TxnID)

                        ' Raised once per memo that has groups.
                        RaiseEvent StatusEvent("Sending to database: " & "CreditMemoLineGroupRet")
                        Dim ctr As Long = 0
                        ' ctrTotal counts groups only. Lines inside each group are not part of the
                        ' progress numbers.
                        Dim ctrTotal As Long = creditMemoItem.creditMemoLineGroupRetList.Count
                        For Each CreditMemoLineGroupItem In creditMemoItem.creditMemoLineGroupRetList
                            ctr += 1
                            ' Example: a memo with two groups of three lines each raises
                            ' RecordEvent(1, 2) and RecordEvent(2, 2). Its six line inserts report
                            ' nothing.
                            RaiseEvent RecordEvent(ctr, ctrTotal)
                            ' Both lists are cleared for each group before its INSERT is built.
                            firstpart = ""
                            secondpart = ""
                            SQLInsert = "INSERT INTO creditmemolinegroupret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' The group's TxnLineID is the first column and has no leading
                                ' comma. It is also the key passed to DeleteChildRecordFromDB for
                                ' this group's lines further down.
                                If CreditMemoLineGroupItem.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", CreditMemoLineGroupItem.TxnLineID)
                                    firstpart &= "TxnLineID"
                                    secondpart &= "@TxnLineID"
                                End If

                                ' The item group reference halves are optional text pairs.
                                If CreditMemoLineGroupItem.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", CreditMemoLineGroupItem.ItemGroupRef_ListID)
                                    firstpart &= ",ItemGroupRef_ListID"
                                    secondpart &= ",@ItemGroupRef_ListID"
                                End If

                                If CreditMemoLineGroupItem.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", CreditMemoLineGroupItem.ItemGroupRef_FullName)
                                    firstpart &= ",ItemGroupRef_FullName"
                                    secondpart &= ",@ItemGroupRef_FullName"
                                End If

                                If CreditMemoLineGroupItem.Desc <> "" Then
                                    ' The same bracketing as the line table, because DESC is an
                                    ' SQL keyword.
                                    .Parameters.AddWithValue("@FooDesc", CreditMemoLineGroupItem.Desc)
                                    firstpart &= ",[Desc]"
                                    secondpart &= ",@FooDesc"
                                End If

                                ' The group quantity is a Decimal, like the line quantity, so 2.5
                                ' is kept exactly.
                                If CreditMemoLineGroupItem.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(CreditMemoLineGroupItem.Quantity, CultureInfo.InvariantCulture))
                                    firstpart &= ",Quantity"
                                    secondpart &= ",@Quantity"
                                End If

                                If CreditMemoLineGroupItem.IsPrintItemsInGroup <> "" Then
                                    ' Convert.ToBoolean accepts only "True" or "False" in any
                                    ' case. Other text throws and stops this memo's group pass.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(CreditMemoLineGroupItem.IsPrintItemsInGroup))
                                    firstpart &= ",IsPrintItemsInGroup"
                                    secondpart &= ",@IsPrintItemsInGroup"
                                End If

                                ' The group's TotalAmount is taken from the source, not summed
                                ' here from its lines.
                                If CreditMemoLineGroupItem.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(CreditMemoLineGroupItem.TotalAmount, CultureInfo.InvariantCulture))
                                    firstpart &= ",TotalAmount"
                                    secondpart &= ",@TotalAmount"
                                End If

                                ' The group ServiceDate uses the same invariant-culture conversion
                                ' as the line dates. A failure here skips this group, its lines
                                ' and the memo's remaining groups.
                                If CreditMemoLineGroupItem.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(CreditMemoLineGroupItem.ServiceDate, CultureInfo.InvariantCulture))
                                    firstpart &= ",ServiceDate"
                                    secondpart &= ",@ServiceDate"
                                End If

                                If CreditMemoLineGroupItem.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", CreditMemoLineGroupItem.OverrideUOMSetRef_ListID)
                                    firstpart &= ",OverrideUOMSetRef_ListID"
                                    secondpart &= ",@OverrideUOMSetRef_ListID"
                                End If

                                If CreditMemoLineGroupItem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", CreditMemoLineGroupItem.OverrideUOMSetRef_FullName)
                                    firstpart &= ",OverrideUOMSetRef_FullName"
                                    secondpart &= ",@OverrideUOMSetRef_FullName"
                                End If

                                If CreditMemoLineGroupItem.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", CreditMemoLineGroupItem.UnitOfMeasure)
                                    firstpart &= ",UnitOfMeasure"
                                    secondpart &= ",@UnitOfMeasure"
                                End If

                                ' The group's custom fields follow the same pattern as the memo's
                                ' and the lines' custom fields.
                                If CreditMemoLineGroupItem.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", CreditMemoLineGroupItem.CustomField1)
                                    firstpart &= ",CustomField1"
                                    secondpart &= ",@CustomField1"
                                End If

                                If CreditMemoLineGroupItem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", CreditMemoLineGroupItem.CustomField2)
                                    firstpart &= ",CustomField2"
                                    secondpart &= ",@CustomField2"
                                End If

                                If CreditMemoLineGroupItem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", CreditMemoLineGroupItem.CustomField3)
                                    firstpart &= ",CustomField3"
                                    secondpart &= ",@CustomField3"
                                End If

                                If CreditMemoLineGroupItem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", CreditMemoLineGroupItem.CustomField4)
                                    firstpart &= ",CustomField4"
                                    secondpart &= ",@CustomField4"
                                End If

                                If CreditMemoLineGroupItem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", CreditMemoLineGroupItem.CustomField5)
                                    firstpart &= ",CustomField5"
                                    secondpart &= ",@CustomField5"
                                End If

                                If CreditMemoLineGroupItem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", CreditMemoLineGroupItem.CustomField6)
                                    firstpart &= ",CustomField6"
                                    secondpart &= ",@CustomField6"
                                End If

                                If CreditMemoLineGroupItem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", CreditMemoLineGroupItem.CustomField7)
                                    firstpart &= ",CustomField7"
                                    secondpart &= ",@CustomField7"
                                End If

                                If CreditMemoLineGroupItem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", CreditMemoLineGroupItem.CustomField8)
                                    firstpart &= ",CustomField8"
                                    secondpart &= ",@CustomField8"
                                End If

                                If CreditMemoLineGroupItem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", CreditMemoLineGroupItem.CustomField9)
                                    firstpart &= ",CustomField9"
                                    secondpart &= ",@CustomField9"
                                End If

                                If CreditMemoLineGroupItem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", CreditMemoLineGroupItem.CustomField10)
                                    firstpart &= ",CustomField10"
                                    secondpart &= ",@CustomField10"
                                End If

                                If CreditMemoLineGroupItem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", CreditMemoLineGroupItem.CustomField11)
                                    firstpart &= ",CustomField11"
                                    secondpart &= ",@CustomField11"
                                End If

                                If CreditMemoLineGroupItem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", CreditMemoLineGroupItem.CustomField12)
                                    firstpart &= ",CustomField12"
                                    secondpart &= ",@CustomField12"
                                End If

                                If CreditMemoLineGroupItem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", CreditMemoLineGroupItem.CustomField13)
                                    firstpart &= ",CustomField13"
                                    secondpart &= ",@CustomField13"
                                End If

                                If CreditMemoLineGroupItem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", CreditMemoLineGroupItem.CustomField14)
                                    firstpart &= ",CustomField14"
                                    secondpart &= ",@CustomField14"
                                End If

                                If CreditMemoLineGroupItem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", CreditMemoLineGroupItem.CustomField15)
                                    firstpart &= ",CustomField15"
                                    secondpart &= ",@CustomField15"
                                End If

                                ' The group's PARENT_IDKEY is written as the group item holds it.
                                If CreditMemoLineGroupItem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", CreditMemoLineGroupItem.PARENT_IDKEY)
                                    firstpart &= ",PARENT_IDKEY"
                                    secondpart &= ",@PARENT_IDKEY"
                                End If

                                ' The group row's own GroupPARENT_IDKEY is written only when the
                                ' source sets it.
                                If CreditMemoLineGroupItem.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", CreditMemoLineGroupItem.GroupPARENT_IDKEY)
                                    firstpart &= ",GroupPARENT_IDKEY"
                                    secondpart &= ",@GroupPARENT_IDKEY"
                                End If

                                ' The same SeqNum rule applies as in the other child inserts.
                                If CStr(CreditMemoLineGroupItem.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(CreditMemoLineGroupItem.SeqNum))
                                    firstpart &= ",SeqNum"
                                    secondpart &= ",@SeqNum"
                                End If

                                ' A group with every field empty gives empty column lists. Its
                                ' INSERT then throws, and none of this memo's remaining groups or
                                ' lines are written.
                                SQLInsert &= firstpart.TrimStart(","c) & " ) VALUES ( " & secondpart.TrimStart(","c) & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLInsert

                            End With
                            ' The group row is written before its lines. A failure here skips this
                            ' group's lines and the remaining groups of this memo.
                            commandAccess.ExecuteNonQuery()
                            ' The group command is disposed before the group's lines are
                            ' processed. The nested loop then reassigns commandAccess for each
                            ' line.
                            commandAccess.Dispose()

                            ' Keyed by the group's TxnLineID, not the memo's TxnID. It runs once
                            ' per group, even when the group has no lines.
                            DeleteChildRecordFromDB("creditmemolineret", CreditMemoLineGroupItem.TxnLineID)

                            ' Lines inside a group are written to creditmemolineret, the same
                            ' table as top-level lines. This loop has no RecordEvent and no
                            ' cancellation check, so progress reporting counts groups only, and a
                            ' cancel takes effect only at the next memo.
                            For Each creditMemoLineRetItem In CreditMemoLineGroupItem.creditMemoLineRetList
                                ' The group's own lists are already joined into its INSERT by this
                                ' point, so they are cleared for each grouped line.
                                firstpart = ""
                                secondpart = ""
                                ' This uses the same column set and the same order as the
                                ' top-level line insert above. Changing one without the other
                                ' makes the two kinds of line rows differ.
                                SQLInsert = "INSERT INTO creditmemolineret ( "
                                ' A new command is created for each grouped line, as for top-level
                                ' lines.
                                commandAccess = New OleDbCommand
                                With commandAccess
                                    .Parameters.Clear()

                                    ' TxnLineID is the first column and has no leading comma,
                                    ' following the same positional rule.
                                    If creditMemoLineRetItem.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", creditMemoLineRetItem.TxnLineID)
                                        firstpart &= "TxnLineID"
                                        secondpart &= "@TxnLineID"
                                    End If

                                    If creditMemoLineRetItem.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", creditMemoLineRetItem.ItemRef_ListID)
                                        firstpart &= ",ItemRef_ListID"
                                        secondpart &= ",@ItemRef_ListID"
                                    End If

                                    If creditMemoLineRetItem.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", creditMemoLineRetItem.ItemRef_FullName)
                                        firstpart &= ",ItemRef_FullName"
                                        secondpart &= ",@ItemRef_FullName"
                                    End If

                                    If creditMemoLineRetItem.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", creditMemoLineRetItem.Desc)
                                        firstpart &= ",[Desc]"
                                        secondpart &= ",@FooDesc"
                                    End If

                                    ' Quantity uses the same invariant-culture decimal conversion
                                    ' as the top-level line insert.
                                    If creditMemoLineRetItem.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(creditMemoLineRetItem.Quantity, CultureInfo.InvariantCulture))
                                        firstpart &= ",Quantity"
                                        secondpart &= ",@Quantity"
                                    End If

                                    If creditMemoLineRetItem.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", creditMemoLineRetItem.UnitOfMeasure)
                                        firstpart &= ",UnitOfMeasure"
                                        secondpart &= ",@UnitOfMeasure"
                                    End If

                                    If creditMemoLineRetItem.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", creditMemoLineRetItem.OverrideUOMSetRef_ListID)
                                        firstpart &= ",OverrideUOMSetRef_ListID"
                                        secondpart &= ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If creditMemoLineRetItem.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", creditMemoLineRetItem.OverrideUOMSetRef_FullName)
                                        firstpart &= ",OverrideUOMSetRef_FullName"
                                        secondpart &= ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If creditMemoLineRetItem.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(creditMemoLineRetItem.Rate, CultureInfo.InvariantCulture))
                                        firstpart &= ",Rate"
                                        secondpart &= ",@Rate"
                                    End If

                                    ' RatePercent is stored without scaling, as in the top-level
                                    ' line insert.
                                    If creditMemoLineRetItem.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(creditMemoLineRetItem.RatePercent, CultureInfo.InvariantCulture))
                                        firstpart &= ",RatePercent"
                                        secondpart &= ",@RatePercent"
                                    End If

                                    If creditMemoLineRetItem.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", creditMemoLineRetItem.ClassRef_ListID)
                                        firstpart &= ",ClassRef_ListID"
                                        secondpart &= ",@ClassRef_ListID"
                                    End If

                                    If creditMemoLineRetItem.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", creditMemoLineRetItem.ClassRef_FullName)
                                        firstpart &= ",ClassRef_FullName"
                                        secondpart &= ",@ClassRef_FullName"
                                    End If

                                    ' This is the grouped line's own amount. The group row's
                                    ' TotalAmount was written separately and is not checked
                                    ' against it.
                                    If creditMemoLineRetItem.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(creditMemoLineRetItem.Amount, CultureInfo.InvariantCulture))
                                        firstpart &= ",Amount"
                                        secondpart &= ",@Amount"
                                    End If

                                    If creditMemoLineRetItem.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(creditMemoLineRetItem.TaxAmount, CultureInfo.InvariantCulture))
                                        firstpart &= ",TaxAmount"
                                        secondpart &= ",@TaxAmount"
                                    End If

                                    If creditMemoLineRetItem.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", creditMemoLineRetItem.InvSiteRef_ListID)
                                        firstpart &= ",InvSiteRef_ListID"
                                        secondpart &= ",@InvSiteRef_ListID"
                                    End If

                                    If creditMemoLineRetItem.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", creditMemoLineRetItem.InvSiteRef_FullName)
                                        firstpart &= ",InvSiteRef_FullName"
                                        secondpart &= ",@InvSiteRef_FullName"
                                    End If

                                    If creditMemoLineRetItem.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", creditMemoLineRetItem.InvSiteLocRef_ListID)
                                        firstpart &= ",InvSiteLocRef_ListID"
                                        secondpart &= ",@InvSiteLocRef_ListID"
                                    End If

                                    If creditMemoLineRetItem.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", creditMemoLineRetItem.InvSiteLocRef_FullName)
                                        firstpart &= ",InvSiteLocRef_FullName"
                                        secondpart &= ",@InvSiteLocRef_FullName"
                                    End If

                                    If creditMemoLineRetItem.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", creditMemoLineRetItem.SerialNumber)
                                        firstpart &= ",SerialNumber"
                                        secondpart &= ",@SerialNumber"
                                    End If

                                    If creditMemoLineRetItem.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", creditMemoLineRetItem.LotNumber)
                                        firstpart &= ",LotNumber"
                                        secondpart &= ",@LotNumber"
                                    End If

                                    If creditMemoLineRetItem.ServiceDate <> "" Then
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(creditMemoLineRetItem.ServiceDate, CultureInfo.InvariantCulture))
                                        firstpart &= ",ServiceDate"
                                        secondpart &= ",@ServiceDate"
                                    End If

                                    If creditMemoLineRetItem.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", creditMemoLineRetItem.SalesTaxCodeRef_ListID)
                                        firstpart &= ",SalesTaxCodeRef_ListID"
                                        secondpart &= ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If creditMemoLineRetItem.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", creditMemoLineRetItem.SalesTaxCodeRef_FullName)
                                        firstpart &= ",SalesTaxCodeRef_FullName"
                                        secondpart &= ",@SalesTaxCodeRef_FullName"
                                    End If

                                    ' IsTaxable text other than True or False throws here. That
                                    ' ends this group's lines and the memo's remaining groups,
                                    ' while the group row itself stays inserted.
                                    If creditMemoLineRetItem.IsTaxable <> "" Then
                                        .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(creditMemoLineRetItem.IsTaxable))
                                        firstpart &= ",IsTaxable"
                                        secondpart &= ",@IsTaxable"
                                    End If

                                    If creditMemoLineRetItem.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", creditMemoLineRetItem.Other1)
                                        firstpart &= ",Other1"
                                        secondpart &= ",@Other1"
                                    End If

                                    If creditMemoLineRetItem.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", creditMemoLineRetItem.Other2)
                                        firstpart &= ",Other2"
                                        secondpart &= ",@Other2"
                                    End If

                                    If creditMemoLineRetItem.CCTII_CreditCardNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardNumber", creditMemoLineRetItem.CCTII_CreditCardNumber)
                                        firstpart &= ",CCTII_CreditCardNumber"
                                        secondpart &= ",@CCTII_CreditCardNumber"
                                    End If

                                    ' The month is parsed by Int32.Parse as for top-level lines,
                                    ' so 07 is stored as 7.
                                    If creditMemoLineRetItem.CCTII_ExpirationMonth <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(creditMemoLineRetItem.CCTII_ExpirationMonth))
                                        firstpart &= ",CCTII_ExpirationMonth"
                                        secondpart &= ",@CCTII_ExpirationMonth"
                                    End If

                                    If creditMemoLineRetItem.CCTII_ExpirationYear <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(creditMemoLineRetItem.CCTII_ExpirationYear))
                                        firstpart &= ",CCTII_ExpirationYear"
                                        secondpart &= ",@CCTII_ExpirationYear"
                                    End If

                                    If creditMemoLineRetItem.CCTII_NameOnCard <> "" Then
                                        .Parameters.AddWithValue("@CCTII_NameOnCard", creditMemoLineRetItem.CCTII_NameOnCard)
                                        firstpart &= ",CCTII_NameOnCard"
                                        secondpart &= ",@CCTII_NameOnCard"
                                    End If

                                    If creditMemoLineRetItem.CCTII_CreditCardAddress <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardAddress", creditMemoLineRetItem.CCTII_CreditCardAddress)
                                        firstpart &= ",CCTII_CreditCardAddress"
                                        secondpart &= ",@CCTII_CreditCardAddress"
                                    End If

                                    If creditMemoLineRetItem.CCTII_CreditCardPostalCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", creditMemoLineRetItem.CCTII_CreditCardPostalCode)
                                        firstpart &= ",CCTII_CreditCardPostalCode"
                                        secondpart &= ",@CCTII_CreditCardPostalCode"
                                    End If

                                    If creditMemoLineRetItem.CCTII_CommercialCardCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CommercialCardCode", creditMemoLineRetItem.CCTII_CommercialCardCode)
                                        firstpart &= ",CCTII_CommercialCardCode"
                                        secondpart &= ",@CCTII_CommercialCardCode"
                                    End If

                                    If creditMemoLineRetItem.CCTII_TransactionMode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_TransactionMode", creditMemoLineRetItem.CCTII_TransactionMode)
                                        firstpart &= ",CCTII_TransactionMode"
                                        secondpart &= ",@CCTII_TransactionMode"
                                    End If

                                    If creditMemoLineRetItem.CCTII_CreditCardTxnType <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardTxnType", creditMemoLineRetItem.CCTII_CreditCardTxnType)
                                        firstpart &= ",CCTII_CreditCardTxnType"
                                        secondpart &= ",@CCTII_CreditCardTxnType"
                                    End If

                                    ' The result code is parsed as Int32. Non-numeric text throws
                                    ' FormatException and ends the memo's group work.
                                    If creditMemoLineRetItem.CCTRI_ResultCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(creditMemoLineRetItem.CCTRI_ResultCode))
                                        firstpart &= ",CCTRI_ResultCode"
                                        secondpart &= ",@CCTRI_ResultCode"
                                    End If

                                    If creditMemoLineRetItem.CCTRI_ResultMessage <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultMessage", creditMemoLineRetItem.CCTRI_ResultMessage)
                                        firstpart &= ",CCTRI_ResultMessage"
                                        secondpart &= ",@CCTRI_ResultMessage"
                                    End If

                                    If creditMemoLineRetItem.CCTRI_CreditCardTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CreditCardTransID", creditMemoLineRetItem.CCTRI_CreditCardTransID)
                                        firstpart &= ",CCTRI_CreditCardTransID"
                                        secondpart &= ",@CCTRI_CreditCardTransID"
                                    End If

                                    If creditMemoLineRetItem.CCTRI_MerchantAccountNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", creditMemoLineRetItem.CCTRI_MerchantAccountNumber)
                                        firstpart &= ",CCTRI_MerchantAccountNumber"
                                        secondpart &= ",@CCTRI_MerchantAccountNumber"
                                    End If

                                    If creditMemoLineRetItem.CCTRI_AuthorizationCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AuthorizationCode", creditMemoLineRetItem.CCTRI_AuthorizationCode)
                                        firstpart &= ",CCTRI_AuthorizationCode"
                                        secondpart &= ",@CCTRI_AuthorizationCode"
                                    End If

                                    If creditMemoLineRetItem.CCTRI_AVSStreet <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSStreet", creditMemoLineRetItem.CCTRI_AVSStreet)
                                        firstpart &= ",CCTRI_AVSStreet"
                                        secondpart &= ",@CCTRI_AVSStreet"
                                    End If

                                    If creditMemoLineRetItem.CCTRI_AVSZip <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSZip", creditMemoLineRetItem.CCTRI_AVSZip)
                                        firstpart &= ",CCTRI_AVSZip"
                                        secondpart &= ",@CCTRI_AVSZip"
                                    End If

                                    If creditMemoLineRetItem.CCTRI_CardSecurityCodeMatch <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", creditMemoLineRetItem.CCTRI_CardSecurityCodeMatch)
                                        firstpart &= ",CCTRI_CardSecurityCodeMatch"
                                        secondpart &= ",@CCTRI_CardSecurityCodeMatch"
                                    End If

                                    If creditMemoLineRetItem.CCTRI_ReconBatchID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ReconBatchID", creditMemoLineRetItem.CCTRI_ReconBatchID)
                                        firstpart &= ",CCTRI_ReconBatchID"
                                        secondpart &= ",@CCTRI_ReconBatchID"
                                    End If

                                    If creditMemoLineRetItem.CCTRI_PaymentGroupingCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(creditMemoLineRetItem.CCTRI_PaymentGroupingCode))
                                        firstpart &= ",CCTRI_PaymentGroupingCode"
                                        secondpart &= ",@CCTRI_PaymentGroupingCode"
                                    End If

                                    If creditMemoLineRetItem.CCTRI_PaymentStatus <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentStatus", creditMemoLineRetItem.CCTRI_PaymentStatus)
                                        firstpart &= ",CCTRI_PaymentStatus"
                                        secondpart &= ",@CCTRI_PaymentStatus"
                                    End If

                                    ' Authorization time uses the invariant-culture date
                                    ' conversion, as elsewhere.
                                    If creditMemoLineRetItem.CCTRI_TxnAuthorizationTime <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(creditMemoLineRetItem.CCTRI_TxnAuthorizationTime, CultureInfo.InvariantCulture))
                                        firstpart &= ",CCTRI_TxnAuthorizationTime"
                                        secondpart &= ",@CCTRI_TxnAuthorizationTime"
                                    End If

                                    ' A stamp above 2147483647 throws OverflowException here, and
                                    ' the rest of this memo's groups are skipped.
                                    If creditMemoLineRetItem.CCTRI_TxnAuthorizationStamp <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(creditMemoLineRetItem.CCTRI_TxnAuthorizationStamp))
                                        firstpart &= ",CCTRI_TxnAuthorizationStamp"
                                        secondpart &= ",@CCTRI_TxnAuthorizationStamp"
                                    End If

                                    If creditMemoLineRetItem.CCTRI_ClientTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ClientTransID", creditMemoLineRetItem.CCTRI_ClientTransID)
                                        firstpart &= ",CCTRI_ClientTransID"
                                        secondpart &= ",@CCTRI_ClientTransID"
                                    End If

                                    If creditMemoLineRetItem.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", creditMemoLineRetItem.CustomField1)
                                        firstpart &= ",CustomField1"
                                        secondpart &= ",@CustomField1"
                                    End If

                                    If creditMemoLineRetItem.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", creditMemoLineRetItem.CustomField2)
                                        firstpart &= ",CustomField2"
                                        secondpart &= ",@CustomField2"
                                    End If

                                    If creditMemoLineRetItem.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", creditMemoLineRetItem.CustomField3)
                                        firstpart &= ",CustomField3"
                                        secondpart &= ",@CustomField3"
                                    End If

                                    If creditMemoLineRetItem.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", creditMemoLineRetItem.CustomField4)
                                        firstpart &= ",CustomField4"
                                        secondpart &= ",@CustomField4"
                                    End If

                                    If creditMemoLineRetItem.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", creditMemoLineRetItem.CustomField5)
                                        firstpart &= ",CustomField5"
                                        secondpart &= ",@CustomField5"
                                    End If

                                    If creditMemoLineRetItem.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", creditMemoLineRetItem.CustomField6)
                                        firstpart &= ",CustomField6"
                                        secondpart &= ",@CustomField6"
                                    End If

                                    If creditMemoLineRetItem.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", creditMemoLineRetItem.CustomField7)
                                        firstpart &= ",CustomField7"
                                        secondpart &= ",@CustomField7"
                                    End If

                                    If creditMemoLineRetItem.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", creditMemoLineRetItem.CustomField8)
                                        firstpart &= ",CustomField8"
                                        secondpart &= ",@CustomField8"
                                    End If

                                    If creditMemoLineRetItem.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", creditMemoLineRetItem.CustomField9)
                                        firstpart &= ",CustomField9"
                                        secondpart &= ",@CustomField9"
                                    End If

                                    If creditMemoLineRetItem.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", creditMemoLineRetItem.CustomField10)
                                        firstpart &= ",CustomField10"
                                        secondpart &= ",@CustomField10"
                                    End If

                                    If creditMemoLineRetItem.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", creditMemoLineRetItem.CustomField11)
                                        firstpart &= ",CustomField11"
                                        secondpart &= ",@CustomField11"
                                    End If

                                    If creditMemoLineRetItem.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", creditMemoLineRetItem.CustomField12)
                                        firstpart &= ",CustomField12"
                                        secondpart &= ",@CustomField12"
                                    End If

                                    If creditMemoLineRetItem.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", creditMemoLineRetItem.CustomField13)
                                        firstpart &= ",CustomField13"
                                        secondpart &= ",@CustomField13"
                                    End If

                                    If creditMemoLineRetItem.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", creditMemoLineRetItem.CustomField14)
                                        firstpart &= ",CustomField14"
                                        secondpart &= ",@CustomField14"
                                    End If

                                    If creditMemoLineRetItem.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", creditMemoLineRetItem.CustomField15)
                                        firstpart &= ",CustomField15"
                                        secondpart &= ",@CustomField15"
                                    End If

                                    ' A grouped line's PARENT_IDKEY is written as the line holds
                                    ' it.
                                    If creditMemoLineRetItem.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", creditMemoLineRetItem.PARENT_IDKEY)
                                        firstpart &= ",PARENT_IDKEY"
                                        secondpart &= ",@PARENT_IDKEY"
                                    End If

                                    ' For lines inside a group, GroupPARENT_IDKEY is written as
                                    ' the line holds it. Nothing here copies the group's TxnLineID
                                    ' into it.
                                    If creditMemoLineRetItem.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", creditMemoLineRetItem.GroupPARENT_IDKEY)
                                        firstpart &= ",GroupPARENT_IDKEY"
                                        secondpart &= ",@GroupPARENT_IDKEY"
                                    End If

                                    If CStr(creditMemoLineRetItem.SeqNum) <> "" Then
                                        .Parameters.AddWithValue("@SeqNum", Int32.Parse(creditMemoLineRetItem.SeqNum))
                                        firstpart &= ",SeqNum"
                                        secondpart &= ",@SeqNum"
                                    End If

                                    ' Lists are joined the same way as every other insert. Only
                                    ' non-empty columns are named.
                                    SQLInsert &= firstpart.TrimStart(","c) & " ) VALUES ( " & secondpart.TrimStart(","c) & " )"
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = SQLInsert

                                End With
                                ' Each grouped line is inserted as soon as it is built, so lines
                                ' before a failing one remain in the table.
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()

                            Next

                        Next
                    Catch ex As Exception
                        ' The same disposal rule applies as in the other Catch blocks.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' A failure anywhere in a group or in its lines stops the rest of this
                        ' memo's groups. Groups and lines already inserted stay, and the next memo
                        ' continues.
                        glog.LogEntry(gError, "Error Populating Access db. " & "TxnID:" & creditMemoItem.TxnID & ". " & SQLInsert & " " & ex.Message, gMyName, False)
                        ' Errors are recorded under TableNameQB, as in every other pass.
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)

                    End Try
                Else
                    ' Only the group table is named in this call. It is outside the Try, so an
                    ' exception here ends AccessPopulate.
                    DeleteChildRecordFromDB("creditmemolinegroupret", creditMemoItem.TxnID)
                End If
            Next
            ''End CreditMemoLineGroupRet

        End If

    End Sub

#End Region

End Class
