Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Enumerations
Imports SDKDatabase.clsDatabase
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Bills

    ''' <summary>
    ''' Writes each bill in _billList to the Oracle bill table. A bill is updated when a row with
    ''' its TxnID is found and inserted otherwise. When child tables are enabled, its linked
    ''' transactions, expense lines, item lines and item groups are then cleared and inserted again.
    ''' Failures are caught per bill and per child row, logged, recorded with NewError, and the loop
    ''' goes on. An empty list writes nothing. Setting gCancel stops the run at the next check.
    ''' </summary>
    Private Sub OraclePopulate(_billList As List(Of Bill))
        ' sql holds only the COUNT query. Its text is the same for every bill, and the bill's
        ' TxnID reaches the database as a bound parameter, never spliced into the text.
        Dim sql As String = ""
        ' updateSQL is reassigned at the start of every statement: the UPDATE, the bill INSERT and
        ' each child INSERT. At any moment it holds the text of the statement most recently begun,
        ' whether or not that statement was finished or run.
        Dim updateSQL As String = ""
        ' insertFieldsSQL and insertValuesSQL grow in step. Each non-empty field appends its
        ' column name to the first, its placeholder to the second and one parameter to the
        ' command, so the three stay in the same order.
        Dim insertFieldsSQL As String = ""
        Dim insertValuesSQL As String = ""
        ' Declared as Object because ExecuteScalar returns Object. It lives outside the loop, so
        ' its value carries over from one bill to the next whenever the count query below is
        ' skipped.
        Dim recordCount As Object = 0

        ' Each bill has its own Try for the bill row, so a bill that fails does not stop the bills
        ' after it.
        For Each bl As Bill In _billList
            ' The progress events, the counter and the cancel check sit inside this Try as well.
            ' An exception thrown by a StatusEvent or RecordEvent handler is therefore logged as a
            ' failure of this bill and does not end the run.
            Try
                ' Raised for every bill before the cancel check, so a listener sees this status
                ' even for the bill at which the run stops.
                RaiseEvent StatusEvent("Sending to database: Bill")

                ' Incremented before the cancel check and before the write, so it counts bills
                ' attempted, including ones that then fail. Example: if gRecordSent was 4 and
                ' gtotalRecord is 10, RecordEvent reports 5 of 10 for this bill.
                gRecordSent += 1
                ' RecordEvent passes the running count together with gtotalRecord. This method
                ' reads gtotalRecord but never changes it.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Checked before any write for this bill. Exit Sub leaves this bill and all later
                ' bills unsent. Bills handled earlier stay as written, and nothing here undoes
                ' them. gRecordSent has already counted this bill, so the last progress reported
                ' is one ahead of what was actually written.
                If gCancel Then
                    ' CancelEvent is raised once, right before leaving. No further StatusEvent or
                    ' RecordEvent follows it from this method.
                    RaiseEvent CancelEvent()

                    ' Exit Sub here also skips this bill's child tables, so nothing at all is
                    ' written for the bill at which the run stops.
                    Exit Sub
                End If

                '>> Create a record try
                If (gSupportUserDataField = True) Or (gAppendData = "") Or mRefreshing Then
                    ' The lookup runs only when gSupportUserDataField is True, gAppendData is
                    ' empty or a refresh is writing. When it is skipped, recordCount keeps the
                    ' value left by the previous bill. For the first bill that value is the initial
                    ' 0, which sends the bill down the insert path.
                    sql = "SELECT COUNT(*) FROM bill WHERE TxnID = :TxnID"
                    ' commandOracle is declared outside this method and replaced with a new
                    ' command for every statement. Parameters from an earlier statement are
                    ' therefore never bound again.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    ' This method never opens or closes oConnOracle, so it has to be open on
                    ' entry. If it is not, ExecuteScalar throws and the Catch below records the
                    ' failure against this bill.
                    commandOracle = New OracleCommand(sql, oConnOracle)
                    ' The parameter name carries no colon. The colon belongs only to the
                    ' placeholder in the SQL text.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", bl.TxnID))
                    ' COUNT(*) always returns exactly one row, so ExecuteScalar yields a number
                    ' here, never Nothing.
                    recordCount = commandOracle.ExecuteScalar
                End If

                ' recordCount is Object, so this comparison is resolved at run time, which
                ' requires Option Strict Off. Any positive count takes the update path. If the
                ' table holds more than one row with this TxnID, the UPDATE rewrites all of them.
                If recordCount > 0 Then
                    ' The text ends in "Set " with one space. When TimeCreated is empty, the first
                    ' clause appended starts with a comma, giving "Set ,TimeModified=...". The
                    ' Replace just before CommandText is assigned turns that into "Set
                    ' TimeModified=...". The Replace matches only this exact spelling, so a change
                    ' of case or spacing here stops it from working. Because LSData is added
                    ' unconditionally, the SET list is never empty.
                    updateSQL = "UPDATE bill Set "

                    ' ODP.NET binds parameters by position unless BindByName is set to True, and
                    ' this command leaves that setting at its default. Each Parameters.Add must
                    ' therefore come in the same order as its placeholder appears in updateSQL,
                    ' and the parameter names do not decide which value goes where. Every If block
                    ' adds its parameter and its SQL text together, so move a block as a whole or
                    ' the values land in the wrong columns.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    ' The command is created with no connection and no text. Both are assigned
                    ' only once the SET list and the WHERE clause are complete, just before the
                    ' statement runs.
                    commandOracle = New OracleCommand
                    With commandOracle
                        ' The command is new, so Clear finds nothing to remove and does not change
                        ' which parameters the statement ends up with.
                        .Parameters.Clear()

                        ' A field left empty is neither set nor bound, so an update never clears a
                        ' stored column. The row keeps whatever it already had, and only non-empty
                        ' fields overwrite. This clause carries no leading comma while every later
                        ' clause starts with one, so it has to stay first in the SET list.
                        If bl.TimeCreated <> "" Then
                            ' Convert.ToDateTime also reads the text with the current culture. A
                            ' value it cannot parse throws before the statement runs, so the bill
                            ' row is skipped as a whole, not just this column.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(bl.TimeCreated)))
                            updateSQL &= "TimeCreated =:TimeCreated"
                        End If

                        ' From here on every clause starts with a comma. Example: with TimeCreated
                        ' and TimeModified set, the text so far is "UPDATE bill Set TimeCreated
                        ' =:TimeCreated,TimeModified=:TimeModified", and two parameters are bound
                        ' in that order.
                        If bl.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(bl.TimeModified)))
                            updateSQL &= ",TimeModified=:TimeModified"
                        End If

                        ' EditSequence is bound as the raw string, with no conversion.
                        If bl.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", bl.EditSequence))
                            updateSQL &= ",EditSequence=:EditSequence"
                        End If

                        ' TxnNumber is sent as text and not parsed here. Any conversion to the
                        ' column's type happens in the database at ExecuteNonQuery, and a value
                        ' the column cannot take makes the whole update fail.
                        If bl.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", bl.TxnNumber))
                            updateSQL &= ",TxnNumber=:TxnNumber"
                        End If

                        If bl.VendorRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_ListID", bl.VendorRef_ListID))
                            updateSQL &= ",VendorRef_ListID=:VendorRef_ListID"
                        End If

                        If bl.VendorRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_FullName", bl.VendorRef_FullName))
                            updateSQL &= ",VendorRef_FullName=:VendorRef_FullName"
                        End If

                        ' Each address clause writes only when its field is non-empty, so an
                        ' update can refresh part of an address. Example: with Addr1 and City set
                        ' and Addr2 empty, the new Addr1 and City overwrite the stored values
                        ' while the stored Addr2 stays as it was.
                        If bl.VendorAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr1", bl.VendorAddress_Addr1))
                            updateSQL &= ",VendorAddress_Addr1=:VendorAddress_Addr1"
                        End If

                        If bl.VendorAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr2", bl.VendorAddress_Addr2))
                            updateSQL &= ",VendorAddress_Addr2=:VendorAddress_Addr2"
                        End If

                        If bl.VendorAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr3", bl.VendorAddress_Addr3))
                            updateSQL &= ",VendorAddress_Addr3=:VendorAddress_Addr3"
                        End If

                        If bl.VendorAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr4", bl.VendorAddress_Addr4))
                            updateSQL &= ",VendorAddress_Addr4=:VendorAddress_Addr4"
                        End If

                        If bl.VendorAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr5", bl.VendorAddress_Addr5))
                            updateSQL &= ",VendorAddress_Addr5=:VendorAddress_Addr5"
                        End If

                        If bl.VendorAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_City", bl.VendorAddress_City))
                            updateSQL &= ",VendorAddress_City=:VendorAddress_City"
                        End If

                        If bl.VendorAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_State", bl.VendorAddress_State))
                            updateSQL &= ",VendorAddress_State=:VendorAddress_State"
                        End If

                        If bl.VendorAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_PostalCode", bl.VendorAddress_PostalCode))
                            updateSQL &= ",VendorAddress_PostalCode=:VendorAddress_PostalCode"
                        End If

                        If bl.VendorAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Country", bl.VendorAddress_Country))
                            updateSQL &= ",VendorAddress_Country=:VendorAddress_Country"
                        End If

                        If bl.VendorAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Note", bl.VendorAddress_Note))
                            updateSQL &= ",VendorAddress_Note=:VendorAddress_Note"
                        End If

                        ' The ListID and FullName of each reference are tested separately. One can
                        ' be updated while the other keeps its stored value.
                        If bl.APAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_ListID", bl.APAccountRef_ListID))
                            updateSQL &= ",APAccountRef_ListID=:APAccountRef_ListID"
                        End If

                        If bl.APAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_FullName", bl.APAccountRef_FullName))
                            updateSQL &= ",APAccountRef_FullName=:APAccountRef_FullName"
                        End If

                        ' TxnDate and DueDate go through Convert.ToDateTime like the time stamps.
                        ' A date-only text becomes that day at midnight.
                        If bl.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(bl.TxnDate)))
                            updateSQL &= ",TxnDate=:TxnDate"
                        End If

                        If bl.DueDate <> "" Then
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(bl.DueDate)))
                            updateSQL &= ",DueDate=:DueDate"
                        End If

                        If bl.AmountDue <> "" Then
                            ' Convert.ToDecimal parses with the invariant culture, so a dot is
                            ' always the decimal separator. Text it cannot read throws
                            ' FormatException before ExecuteNonQuery, and nothing is written for
                            ' this bill.
                            .Parameters.Add(New OracleParameter("AmountDue", Convert.ToDecimal(bl.AmountDue, Globalization.CultureInfo.InvariantCulture)))
                            updateSQL &= ",AmountDue=:AmountDue"
                        End If

                        If bl.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", bl.CurrencyRef_ListID))
                            updateSQL &= ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If

                        If bl.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", bl.CurrencyRef_FullName))
                            updateSQL &= ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If

                        If bl.ExchangeRate <> "" Then
                            ' ExchangeRate goes through the same invariant-culture decimal parsing
                            ' as the amounts, and it throws on text that cannot be read.
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(bl.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            updateSQL &= ",ExchangeRate=:ExchangeRate"
                        End If

                        ' ClearExpenseLines, ClearItemLines, IsTaxIncluded and IsPaid are bound as
                        ' the text held in bl, with no conversion. Whatever string the bill
                        ' carries is what the column receives.
                        If bl.ClearExpenseLines <> "" Then
                            .Parameters.Add(New OracleParameter("ClearExpenseLines", bl.ClearExpenseLines))
                            updateSQL &= ",ClearExpenseLines=:ClearExpenseLines"
                        End If

                        If bl.ClearItemLines <> "" Then
                            .Parameters.Add(New OracleParameter("ClearItemLines", bl.ClearItemLines))
                            updateSQL &= ",ClearItemLines=:ClearItemLines"
                        End If

                        ' With the invariant culture a comma counts as a group separator.
                        ' "1,234.50" becomes 1234.50, and "12,5" becomes 125. A text that uses a
                        ' comma as its decimal separator is therefore read without error but as a
                        ' different number.
                        If bl.AmountDueInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("AmountDueInHomeCurrency", Convert.ToDecimal(bl.AmountDueInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            updateSQL &= ",AmountDueInHomeCurrency=:AmountDueInHomeCurrency"
                        End If

                        If bl.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", bl.RefNumber))
                            updateSQL &= ",RefNumber=:RefNumber"
                        End If

                        If bl.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", bl.TermsRef_ListID))
                            updateSQL &= ",TermsRef_ListID=:TermsRef_ListID"
                        End If

                        If bl.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", bl.TermsRef_FullName))
                            updateSQL &= ",TermsRef_FullName=:TermsRef_FullName"
                        End If

                        ' Memo is sent at full length. Text longer than the column makes Oracle
                        ' reject the statement, and then no field of this bill is updated, not
                        ' only Memo.
                        If bl.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", bl.Memo))
                            updateSQL &= ",Memo=:Memo"
                        End If

                        If bl.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", bl.IsTaxIncluded))
                            updateSQL &= ",IsTaxIncluded=:IsTaxIncluded"
                        End If

                        If bl.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", bl.SalesTaxCodeRef_ListID))
                            updateSQL &= ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If

                        If bl.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", bl.SalesTaxCodeRef_FullName))
                            updateSQL &= ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If

                        If bl.IsPaid <> "" Then
                            .Parameters.Add(New OracleParameter("IsPaid", bl.IsPaid))
                            updateSQL &= ",IsPaid=:IsPaid"
                        End If

                        ' OpenAmount, like AmountDue, is written only when non-empty. An empty
                        ' field therefore never resets a stored amount to NULL or zero on update.
                        If bl.OpenAmount <> "" Then
                            .Parameters.Add(New OracleParameter("OpenAmount", Convert.ToDecimal(bl.OpenAmount, Globalization.CultureInfo.InvariantCulture)))
                            updateSQL &= ",OpenAmount=:OpenAmount"
                        End If

                        If bl.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", bl.ExternalGUID))
                            updateSQL &= ",ExternalGUID=:ExternalGUID"
                        End If

                        ' Unlike the other fields, LSData is written on every update whatever bl
                        ' holds. Oracle treats an empty string as NULL, so each update leaves
                        ' LSData NULL. The insert branch does not list LSData at all.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        updateSQL &= ",LSData=:LSData"

                        ' UserData comes after LSData and before the WHERE clause. Its parameter
                        ' must stay between LSData's and TxnID's in the collection to match.
                        If bl.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", bl.UserData))
                            updateSQL &= ",UserData=:UserData"
                        End If

                        ' TxnID is bound last because its placeholder is the last one in the
                        ' statement, inside the WHERE clause. Positional binding needs the two to
                        ' line up, so keep this block at the end.
                        .Parameters.Add(New OracleParameter("TxnID", If(bl.TxnID, "")))
                        ' When bl.TxnID is Nothing, the If operator binds an empty string, which
                        ' Oracle treats as NULL. TxnID=NULL is never true, so such an update
                        ' changes no row.
                        updateSQL &= " WHERE TxnID=:TxnID"

                        ' The same oConnOracle serves the count query, this update and every
                        ' insert of the run. This method starts no transaction and issues no
                        ' commit or rollback.
                        .Connection = oConnOracle
                        ' Text is the default CommandType of OracleCommand, so this setting only
                        ' states it explicitly.
                        .CommandType = CommandType.Text
                        ' Example of a finished statement when only TimeCreated and TxnNumber are
                        ' set besides TxnID: "UPDATE bill Set TimeCreated
                        ' =:TimeCreated,TxnNumber=:TxnNumber,LSData=:LSData WHERE TxnID=:TxnID".
                        ' Its parameters are bound in that same order: TimeCreated, TxnNumber,
                        ' LSData, TxnID.
                        updateSQL = updateSQL.Replace("Set ,", "Set ")
                        ' Example: when only LSData and TxnID are bound, the final text is "UPDATE
                        ' bill Set LSData=:LSData WHERE TxnID=:TxnID". With TimeCreated empty, the
                        ' Replace has already removed the comma after "Set".
                        .CommandText = updateSQL

                    End With
                    ' ExecuteNonQuery returns the number of rows changed, and that number is not
                    ' read. A rejected value throws here, and the Catch is reached before
                    ' gRowsUpdated is incremented.
                    commandOracle.ExecuteNonQuery()
                    ' Counts UPDATE statements that ran without an exception, not rows changed.
                    ' The number returned by ExecuteNonQuery is not checked, so an update that
                    ' matches no row still counts.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    ' These builders are shared with the update path and with every child insert,
                    ' so they are cleared before each new statement. Leftover text would add
                    ' columns that have no matching parameter.
                    insertFieldsSQL = ""
                    insertValuesSQL = ""

                    ' updateSQL holds the INSERT text as well, because the Catch logs this one
                    ' variable whichever branch ran.
                    updateSQL = "INSERT INTO bill ( "

                    ' When the lookup ran, the command replaced here is the count query's. When
                    ' the lookup was skipped, it is whichever command ran last, possibly a child
                    ' insert of the previous bill.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' TxnID is the only column added without a leading comma, so it must stay
                        ' the first block of the insert. Its Add comes before every other Add,
                        ' matching its place in the column and value lists.
                        If bl.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", bl.TxnID))
                            insertFieldsSQL &= "TxnID"
                            insertValuesSQL &= ":TxnID"
                        End If

                        ' When TxnID is empty, the first column appended starts with a comma, and
                        ' TrimStart(","c) removes it when the statement is assembled. Example:
                        ' with only TimeCreated and Memo set, insertFieldsSQL is
                        ' ",TimeCreated,Memo", and the statement lists "TimeCreated,Memo".
                        If bl.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(bl.TimeCreated)))
                            insertFieldsSQL &= ",TimeCreated"
                            insertValuesSQL &= ",:TimeCreated"
                        End If

                        If bl.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(bl.TimeModified)))
                            insertFieldsSQL &= ",TimeModified"
                            insertValuesSQL &= ",:TimeModified"
                        End If

                        If bl.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", bl.EditSequence))
                            insertFieldsSQL &= ",EditSequence"
                            insertValuesSQL &= ",:EditSequence"
                        End If

                        If bl.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", bl.TxnNumber))
                            insertFieldsSQL &= ",TxnNumber"
                            insertValuesSQL &= ",:TxnNumber"
                        End If

                        If bl.VendorRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_ListID", bl.VendorRef_ListID))
                            insertFieldsSQL &= ",VendorRef_ListID"
                            insertValuesSQL &= ",:VendorRef_ListID"
                        End If

                        If bl.VendorRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_FullName", bl.VendorRef_FullName))
                            insertFieldsSQL &= ",VendorRef_FullName"
                            insertValuesSQL &= ",:VendorRef_FullName"
                        End If

                        If bl.APAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_ListID", bl.APAccountRef_ListID))
                            insertFieldsSQL &= ",APAccountRef_ListID"
                            insertValuesSQL &= ",:APAccountRef_ListID"
                        End If

                        If bl.APAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_FullName", bl.APAccountRef_FullName))
                            insertFieldsSQL &= ",APAccountRef_FullName"
                            insertValuesSQL &= ",:APAccountRef_FullName"
                        End If

                        ' A date text that Convert.ToDateTime cannot parse throws before
                        ' ExecuteNonQuery. No row is then inserted for this bill, and gRowsAdded
                        ' stays the same.
                        If bl.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(bl.TxnDate)))
                            insertFieldsSQL &= ",TxnDate"
                            insertValuesSQL &= ",:TxnDate"
                        End If

                        If bl.DueDate <> "" Then
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(bl.DueDate)))
                            insertFieldsSQL &= ",DueDate"
                            insertValuesSQL &= ",:DueDate"
                        End If

                        ' Example: "1234.56" becomes the decimal 1234.56 whatever the machine's
                        ' culture. "1234,56" is read with the comma as a group separator and
                        ' becomes 123456.
                        If bl.AmountDue <> "" Then
                            .Parameters.Add(New OracleParameter("AmountDue", Convert.ToDecimal(bl.AmountDue, Globalization.CultureInfo.InvariantCulture)))
                            insertFieldsSQL &= ",AmountDue"
                            insertValuesSQL &= ",:AmountDue"
                        End If

                        If bl.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", bl.CurrencyRef_ListID))
                            insertFieldsSQL &= ",CurrencyRef_ListID"
                            insertValuesSQL &= ",:CurrencyRef_ListID"
                        End If

                        If bl.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", bl.CurrencyRef_FullName))
                            insertFieldsSQL &= ",CurrencyRef_FullName"
                            insertValuesSQL &= ",:CurrencyRef_FullName"
                        End If

                        If bl.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(bl.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            insertFieldsSQL &= ",ExchangeRate"
                            insertValuesSQL &= ",:ExchangeRate"
                        End If

                        ' ClearExpenseLines and ClearItemLines are stored only as text. Nothing in
                        ' this method reads them, and the child tables below are cleared and
                        ' rewritten whatever they hold.
                        If bl.ClearExpenseLines <> "" Then
                            .Parameters.Add(New OracleParameter("ClearExpenseLines", bl.ClearExpenseLines))
                            insertFieldsSQL &= ",ClearExpenseLines"
                            insertValuesSQL &= ",:ClearExpenseLines"
                        End If

                        If bl.ClearItemLines <> "" Then
                            .Parameters.Add(New OracleParameter("ClearItemLines", bl.ClearItemLines))
                            insertFieldsSQL &= ",ClearItemLines"
                            insertValuesSQL &= ",:ClearItemLines"
                        End If

                        If bl.AmountDueInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("AmountDueInHomeCurrency", Convert.ToDecimal(bl.AmountDueInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            insertFieldsSQL &= ",AmountDueInHomeCurrency"
                            insertValuesSQL &= ",:AmountDueInHomeCurrency"
                        End If

                        If bl.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", bl.RefNumber))
                            insertFieldsSQL &= ",RefNumber"
                            insertValuesSQL &= ",:RefNumber"
                        End If

                        If bl.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", bl.TermsRef_ListID))
                            insertFieldsSQL &= ",TermsRef_ListID"
                            insertValuesSQL &= ",:TermsRef_ListID"
                        End If

                        If bl.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", bl.TermsRef_FullName))
                            insertFieldsSQL &= ",TermsRef_FullName"
                            insertValuesSQL &= ",:TermsRef_FullName"
                        End If

                        If bl.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", bl.Memo))
                            insertFieldsSQL &= ",Memo"
                            insertValuesSQL &= ",:Memo"
                        End If

                        If bl.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", bl.IsTaxIncluded))
                            insertFieldsSQL &= ",IsTaxIncluded"
                            insertValuesSQL &= ",:IsTaxIncluded"
                        End If

                        If bl.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", bl.SalesTaxCodeRef_ListID))
                            insertFieldsSQL &= ",SalesTaxCodeRef_ListID"
                            insertValuesSQL &= ",:SalesTaxCodeRef_ListID"
                        End If

                        If bl.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", bl.SalesTaxCodeRef_FullName))
                            insertFieldsSQL &= ",SalesTaxCodeRef_FullName"
                            insertValuesSQL &= ",:SalesTaxCodeRef_FullName"

                        End If

                        If bl.IsPaid <> "" Then
                            .Parameters.Add(New OracleParameter("IsPaid", bl.IsPaid))
                            insertFieldsSQL &= ",IsPaid"
                            insertValuesSQL &= ",:IsPaid"
                        End If

                        ' In the insert the vendor address columns come after IsPaid, not after
                        ' the vendor reference as in the update. Each branch only has to keep its
                        ' own Add order matching its own placeholder order.
                        If bl.VendorAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr1", bl.VendorAddress_Addr1))
                            insertFieldsSQL &= ",VendorAddress_Addr1"
                            insertValuesSQL &= ",:VendorAddress_Addr1"
                        End If

                        If bl.VendorAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr2", bl.VendorAddress_Addr2))
                            insertFieldsSQL &= ",VendorAddress_Addr2"
                            insertValuesSQL &= ",:VendorAddress_Addr2"
                        End If

                        If bl.VendorAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr3", bl.VendorAddress_Addr3))
                            insertFieldsSQL &= ",VendorAddress_Addr3"
                            insertValuesSQL &= ",:VendorAddress_Addr3"
                        End If

                        If bl.VendorAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr4", bl.VendorAddress_Addr4))
                            insertFieldsSQL &= ",VendorAddress_Addr4"
                            insertValuesSQL &= ",:VendorAddress_Addr4"
                        End If

                        If bl.VendorAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr5", bl.VendorAddress_Addr5))
                            insertFieldsSQL &= ",VendorAddress_Addr5"
                            insertValuesSQL &= ",:VendorAddress_Addr5"
                        End If

                        If bl.VendorAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_City", bl.VendorAddress_City))
                            insertFieldsSQL &= ",VendorAddress_City"
                            insertValuesSQL &= ",:VendorAddress_City"
                        End If

                        If bl.VendorAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_State", bl.VendorAddress_State))
                            insertFieldsSQL &= ",VendorAddress_State"
                            insertValuesSQL &= ",:VendorAddress_State"
                        End If

                        If bl.VendorAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_PostalCode", bl.VendorAddress_PostalCode))
                            insertFieldsSQL &= ",VendorAddress_PostalCode"
                            insertValuesSQL &= ",:VendorAddress_PostalCode"
                        End If

                        If bl.VendorAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Country", bl.VendorAddress_Country))
                            insertFieldsSQL &= ",VendorAddress_Country"
                            insertValuesSQL &= ",:VendorAddress_Country"
                        End If

                        If bl.VendorAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Note", bl.VendorAddress_Note))
                            insertFieldsSQL &= ",VendorAddress_Note"
                            insertValuesSQL &= ",:VendorAddress_Note"
                        End If

                        If bl.OpenAmount <> "" Then
                            .Parameters.Add(New OracleParameter("OpenAmount", Convert.ToDecimal(bl.OpenAmount, Globalization.CultureInfo.InvariantCulture)))
                            insertFieldsSQL &= ",OpenAmount"
                            insertValuesSQL &= ",:OpenAmount"
                        End If

                        If bl.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", bl.ExternalGUID))
                            insertFieldsSQL &= ",ExternalGUID"
                            insertValuesSQL &= ",:ExternalGUID"

                        End If

                        ' If every field, TxnID included, is empty, both lists stay empty and the
                        ' statement reads "INSERT INTO bill (  ) VALUES (  )". Oracle rejects
                        ' that, and the Catch records the error under an empty TxnID.
                        If bl.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", bl.UserData))
                            insertFieldsSQL &= ",UserData"
                            insertValuesSQL &= ",:UserData"
                        End If

                        ' Example: with only TxnID and TimeCreated set, the statement is "INSERT
                        ' INTO bill ( TxnID,TimeCreated ) VALUES ( :TxnID,:TimeCreated )". Columns
                        ' left out get their column default, or NULL where none is defined.
                        updateSQL = updateSQL & insertFieldsSQL.TrimStart(","c) & " ) " & "VALUES ( " & insertValuesSQL.TrimStart(","c) & " )"
                        ' The insert is given the same connection as the count query.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = updateSQL

                    End With
                    ' The return value of ExecuteNonQuery, the number of rows inserted, is not
                    ' read.
                    commandOracle.ExecuteNonQuery()
                    ' Reached only after ExecuteNonQuery returns. A failed insert jumps to the
                    ' Catch and leaves gRowsAdded unchanged.
                    GlobalVariable.gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The log holds the statement text with its placeholders, not the bound values. If
                ' a conversion failed, the text stops at the field being built. If the count query
                ' failed, updateSQL still holds whatever statement an earlier bill or child last
                ' built.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & bl.TxnID & ". " & updateSQL & " " & ex.Message, gMyName, False)
                ' The error is recorded under the bill's TxnID. The loop then goes on to this
                ' bill's child tables and then the next bill, so one bad bill does not stop the
                ' run.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, bl.TxnID, Nothing)
            End Try

            ' This block sits outside the bill's Try. The child tables are rewritten even when the
            ' bill row itself failed to update or insert. It runs only when
            ' gSupportSubTablesPopulate is True. Otherwise bills are written without touching any
            ' child table.
            If gSupportSubTablesPopulate = True Then
                ' The rewrite happens only when the list has entries. A bill that now has no linked
                ' transactions has the rows an earlier run wrote for it deleted. The same
                ' rule applies to expense lines, item lines and item groups below.
                If bl.linkedTxnList.Count > 0 Then
                    ' This StatusEvent is raised outside any Try. An exception from its handler
                    ' ends the whole run, unlike the bill-level events above.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                    ' Cancel is checked again before each child table. A cancel can therefore
                    ' leave a bill with some child tables rewritten and others not yet touched.
                    ' Nothing already written is rolled back here.
                    If gCancel Then
                        ' Cancelling here leaves in place the bill row just written, while its
                        ' linked transactions keep the rows of the earlier run, because the delete
                        ' below has not yet happened.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' This call is not inside any Try. An exception it throws is not caught in
                    ' this method, ends the whole run, and leaves the remaining bills unsent. Old
                    ' rows for this bill are removed before the inserts, so repeated runs rewrite
                    ' the set rather than adding to it.
                    DeleteChildRecordFromDB("linkedtxnret", bl.TxnID)
                    ' The loop variable's type is inferred from the list's element type. Each
                    ' linked transaction becomes its own INSERT.
                    For Each objlinkedTxn In bl.linkedTxnList

                        ' A failure inside this Try, including a date or amount that cannot be
                        ' parsed, skips only this one linked transaction.
                        Try

                            ' The builders still hold the bill's lists or the previous row's
                            ' lists, so they are reset for each row. Otherwise the column list
                            ' would repeat.
                            insertFieldsSQL = ""
                            insertValuesSQL = ""

                            updateSQL = "INSERT INTO linkedtxnret ( "

                            ' This disposes the command of the previous statement, which here can
                            ' be the bill's UPDATE or INSERT or the previous linked transaction's
                            ' insert.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' Each linked transaction is inserted in its own Try. TxnID here
                                ' comes from objlinkedTxn, not from the bill, and is the first
                                ' column, written without a leading comma.
                                If objlinkedTxn.TxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnID", objlinkedTxn.TxnID))
                                    insertFieldsSQL &= "TxnID"
                                    insertValuesSQL &= ":TxnID"
                                End If

                                ' TxnType and LinkType are bound as text with no check of their
                                ' values.
                                If objlinkedTxn.TxnType <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnType", objlinkedTxn.TxnType))
                                    insertFieldsSQL &= ",TxnType"
                                    insertValuesSQL &= ",:TxnType"
                                End If

                                If objlinkedTxn.TxnDate <> "" Then
                                    ' The linked TxnDate is parsed with the current culture, as
                                    ' the bill dates are, while Amount below uses the invariant
                                    ' culture.
                                    .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(objlinkedTxn.TxnDate)))
                                    insertFieldsSQL &= ",TxnDate"
                                    insertValuesSQL &= ",:TxnDate"
                                End If

                                If objlinkedTxn.RefNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("RefNumber", objlinkedTxn.RefNumber))
                                    insertFieldsSQL &= ",RefNumber"
                                    insertValuesSQL &= ",:RefNumber"
                                End If

                                If objlinkedTxn.LinkType <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkType", objlinkedTxn.LinkType))
                                    insertFieldsSQL &= ",LinkType"
                                    insertValuesSQL &= ",:LinkType"
                                End If

                                If objlinkedTxn.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(objlinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    insertFieldsSQL &= ",Amount"
                                    insertValuesSQL &= ",:Amount"
                                End If

                                ' PARENT_IDKEY is written as the child object holds it. This code
                                ' does not set it from bl.TxnID.
                                If objlinkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", objlinkedTxn.PARENT_IDKEY))
                                    insertFieldsSQL &= ",PARENT_IDKEY"
                                    insertValuesSQL &= ",:PARENT_IDKEY"
                                End If

                                ' SeqNum is tested through CStr. If SeqNum holds a number, CStr
                                ' never gives an empty string, so the condition holds and SeqNum
                                ' is always written.
                                If CStr(objlinkedTxn.SeqNum) <> "" Then
                                    ' SeqNum is passed as whatever object it holds, and
                                    ' OracleParameter chooses the Oracle type from the value's
                                    ' .NET type.
                                    .Parameters.Add(New OracleParameter("SeqNum", objlinkedTxn.SeqNum))
                                    insertFieldsSQL &= ",SeqNum"
                                    insertValuesSQL &= ",:SeqNum"
                                End If


                                ' Example: with TxnID empty and only TxnType and SeqNum set, the
                                ' lists are ",TxnType,SeqNum" and ",:TxnType,:SeqNum". TrimStart
                                ' drops the leading comma of each, giving "INSERT INTO
                                ' linkedtxnret ( TxnType,SeqNum ) VALUES ( :TxnType,:SeqNum )".
                                updateSQL = updateSQL & insertFieldsSQL.TrimStart(","c) & " ) " & "VALUES ( " & insertValuesSQL.TrimStart(","c) & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = updateSQL

                            End With
                            ' Linked transactions are not counted in gRowsAdded or gRowsUpdated.
                            ' In this method only bill rows are counted.
                            commandOracle.ExecuteNonQuery()

                        Catch ex As Exception
                            ' Logged and recorded under the linked transaction's own TxnID. The
                            ' remaining linked transactions of this bill are still inserted.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & objlinkedTxn.TxnID & ". " & updateSQL & " " & ex.Message, gMyName, False)
                            ' The literal "LinkedTxn" is the table name here, not TableNameQB as
                            ' in the bill Catch.
                            NewError("LinkedTxn", "Populating Oracle  db", ex.Message, objlinkedTxn.TxnID, Nothing)
                        End Try

                    Next
                Else
                    ' No StatusEvent or cancel check comes before this delete. A bill with no
                    ' linked transactions has its old rows removed even after gCancel is set, and
                    ' the cancel is noticed at the next non-empty child list.
                    DeleteChildRecordFromDB("linkedtxnret", bl.TxnID)
                End If

                ' Expense lines follow the same pattern as linked transactions: status, cancel
                ' check, delete by the bill's TxnID, then one insert per line.
                If bl.expenseLineRetList.Count > 0 Then
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                    If gCancel Then
                        ' Cancelling here leaves the bill row and its linked transactions already
                        ' rewritten, while the expense lines, item lines and item groups keep the
                        ' rows of the earlier run.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Like the linked-transaction delete, this call is outside any Try, so an
                    ' exception from it ends the whole run.
                    DeleteChildRecordFromDB("expenselineret", bl.TxnID)
                    For Each objexpenseLineRet In bl.expenseLineRetList

                        Try

                            insertFieldsSQL = ""
                            insertValuesSQL = ""

                            updateSQL = "INSERT INTO expenselineret ( "

                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID is the only expense column added without a leading
                                ' comma, so it must stay first. Each expense line has its own Try,
                                ' so one failing line does not stop the others.
                                If objexpenseLineRet.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", objexpenseLineRet.TxnLineID))
                                    insertFieldsSQL &= "TxnLineID"
                                    insertValuesSQL &= ":TxnLineID"
                                End If

                                ' Account, customer, class, sales tax code and sales rep
                                ' references are each a ListID and FullName pair written
                                ' independently. Either may be present without the other.
                                If objexpenseLineRet.AccountRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("AccountRef_ListID", objexpenseLineRet.AccountRef_ListID))
                                    insertFieldsSQL &= ",AccountRef_ListID"
                                    insertValuesSQL &= ",:AccountRef_ListID"
                                End If

                                If objexpenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("AccountRef_FullName", objexpenseLineRet.AccountRef_FullName))
                                    insertFieldsSQL &= ",AccountRef_FullName"
                                    insertValuesSQL &= ",:AccountRef_FullName"
                                End If

                                If objexpenseLineRet.Amount <> "" Then
                                    ' Example: "75.00" is bound as the decimal 75.00. An Amount of
                                    ' "abc" throws FormatException, and only this expense line is
                                    ' skipped.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(objexpenseLineRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    insertFieldsSQL &= ",Amount"
                                    insertValuesSQL &= ",:Amount"
                                End If

                                If objexpenseLineRet.Memo <> "" Then
                                    .Parameters.Add(New OracleParameter("Memo", objexpenseLineRet.Memo))
                                    insertFieldsSQL &= ",Memo"
                                    insertValuesSQL &= ",:Memo"
                                End If

                                If objexpenseLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", objexpenseLineRet.CustomerRef_ListID))
                                    insertFieldsSQL &= ",CustomerRef_ListID"
                                    insertValuesSQL &= ",:CustomerRef_ListID"
                                End If

                                If objexpenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", objexpenseLineRet.CustomerRef_FullName))
                                    insertFieldsSQL &= ",CustomerRef_FullName"
                                    insertValuesSQL &= ",:CustomerRef_FullName"
                                End If

                                If objexpenseLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", objexpenseLineRet.ClassRef_ListID))
                                    insertFieldsSQL &= ",ClassRef_ListID"
                                    insertValuesSQL &= ",:ClassRef_ListID"
                                End If

                                If objexpenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", objexpenseLineRet.ClassRef_FullName))
                                    insertFieldsSQL &= ",ClassRef_FullName"
                                    insertValuesSQL &= ",:ClassRef_FullName"
                                End If

                                If objexpenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", objexpenseLineRet.SalesTaxCodeRef_ListID))
                                    insertFieldsSQL &= ",SalesTaxCodeRef_ListID"
                                    insertValuesSQL &= ",:SalesTaxCodeRef_ListID"
                                End If

                                If objexpenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", objexpenseLineRet.SalesTaxCodeRef_FullName))
                                    insertFieldsSQL &= ",SalesTaxCodeRef_FullName"
                                    insertValuesSQL &= ",:SalesTaxCodeRef_FullName"
                                End If

                                If objexpenseLineRet.BillableStatus <> "" Then
                                    ' BillableStatus is bound as text with no check of its value.
                                    .Parameters.Add(New OracleParameter("BillableStatus", objexpenseLineRet.BillableStatus))
                                    insertFieldsSQL &= ",BillableStatus"
                                    insertValuesSQL &= ",:BillableStatus"
                                End If

                                If objexpenseLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", objexpenseLineRet.SalesRepRef_ListID))
                                    insertFieldsSQL &= ",SalesRepRef_ListID"
                                    insertValuesSQL &= ",:SalesRepRef_ListID"
                                End If

                                If objexpenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", objexpenseLineRet.SalesRepRef_FullName))
                                    insertFieldsSQL &= ",SalesRepRef_FullName"
                                    insertValuesSQL &= ",:SalesRepRef_FullName"
                                End If

                                ' CustomField1 to CustomField15 follow one pattern: a field is
                                ' listed only when non-empty. A line with only CustomField3 set
                                ' sends that one custom column and none of the other fourteen.
                                If objexpenseLineRet.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", objexpenseLineRet.CustomField1))
                                    insertFieldsSQL &= ",CustomField1"
                                    insertValuesSQL &= ",:CustomField1"
                                End If

                                If objexpenseLineRet.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", objexpenseLineRet.CustomField2))
                                    insertFieldsSQL &= ",CustomField2"
                                    insertValuesSQL &= ",:CustomField2"
                                End If

                                If objexpenseLineRet.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", objexpenseLineRet.CustomField3))
                                    insertFieldsSQL &= ",CustomField3"
                                    insertValuesSQL &= ",:CustomField3"
                                End If

                                If objexpenseLineRet.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", objexpenseLineRet.CustomField4))
                                    insertFieldsSQL &= ",CustomField4"
                                    insertValuesSQL &= ",:CustomField4"
                                End If

                                If objexpenseLineRet.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", objexpenseLineRet.CustomField5))
                                    insertFieldsSQL &= ",CustomField5"
                                    insertValuesSQL &= ",:CustomField5"
                                End If

                                If objexpenseLineRet.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", objexpenseLineRet.CustomField6))
                                    insertFieldsSQL &= ",CustomField6"
                                    insertValuesSQL &= ",:CustomField6"
                                End If

                                If objexpenseLineRet.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", objexpenseLineRet.CustomField7))
                                    insertFieldsSQL &= ",CustomField7"
                                    insertValuesSQL &= ",:CustomField7"
                                End If

                                If objexpenseLineRet.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", objexpenseLineRet.CustomField8))
                                    insertFieldsSQL &= ",CustomField8"
                                    insertValuesSQL &= ",:CustomField8"
                                End If

                                If objexpenseLineRet.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", objexpenseLineRet.CustomField9))
                                    insertFieldsSQL &= ",CustomField9"
                                    insertValuesSQL &= ",:CustomField9"
                                End If

                                If objexpenseLineRet.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", objexpenseLineRet.CustomField10))
                                    insertFieldsSQL &= ",CustomField10"
                                    insertValuesSQL &= ",:CustomField10"
                                End If

                                If objexpenseLineRet.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", objexpenseLineRet.CustomField11))
                                    insertFieldsSQL &= ",CustomField11"
                                    insertValuesSQL &= ",:CustomField11"
                                End If

                                If objexpenseLineRet.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", objexpenseLineRet.CustomField12))
                                    insertFieldsSQL &= ",CustomField12"
                                    insertValuesSQL &= ",:CustomField12"
                                End If

                                If objexpenseLineRet.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", objexpenseLineRet.CustomField13))
                                    insertFieldsSQL &= ",CustomField13"
                                    insertValuesSQL &= ",:CustomField13"
                                End If

                                If objexpenseLineRet.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", objexpenseLineRet.CustomField14))
                                    insertFieldsSQL &= ",CustomField14"
                                    insertValuesSQL &= ",:CustomField14"
                                End If

                                If objexpenseLineRet.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", objexpenseLineRet.CustomField15))
                                    insertFieldsSQL &= ",CustomField15"
                                    insertValuesSQL &= ",:CustomField15"
                                End If

                                If objexpenseLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", objexpenseLineRet.PARENT_IDKEY))
                                    insertFieldsSQL &= ",PARENT_IDKEY"
                                    insertValuesSQL &= ",:PARENT_IDKEY"
                                End If

                                If CStr(objexpenseLineRet.SeqNum) <> "" Then
                                    .Parameters.Add(New OracleParameter("SeqNum", objexpenseLineRet.SeqNum))
                                    insertFieldsSQL &= ",SeqNum"
                                    insertValuesSQL &= ",:SeqNum"
                                End If


                                ' Example: with TxnLineID, AccountRef_ListID and Amount set, the
                                ' statement is "INSERT INTO expenselineret (
                                ' TxnLineID,AccountRef_ListID,Amount ) VALUES (
                                ' :TxnLineID,:AccountRef_ListID,:Amount )", bound in that order.
                                updateSQL = updateSQL & insertFieldsSQL.TrimStart(","c) & " ) " & "VALUES ( " & insertValuesSQL.TrimStart(","c) & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = updateSQL

                            End With
                            commandOracle.ExecuteNonQuery()

                        Catch ex As Exception
                            ' Reported under the expense line's TxnLineID. The remaining expense
                            ' lines of this bill are still inserted.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & objexpenseLineRet.TxnLineID & ". " & updateSQL & " " & ex.Message, gMyName, False)
                            ' As with linked transactions, the error carries a literal table name,
                            ' here "ExpenseLineRet".
                            NewError("ExpenseLineRet", "Populating Oracle  db", ex.Message, objexpenseLineRet.TxnLineID, Nothing)
                        End Try

                    Next
                Else
                    ' This delete runs without a status event or a cancel check, like the
                    ' linked-transaction delete for an empty list.
                    DeleteChildRecordFromDB("expenselineret", bl.TxnID)
                End If

                If bl.itemLineRetList.Count > 0 Then
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                    If gCancel Then
                        ' Cancelling here leaves this bill's item lines and item groups with the
                        ' rows of the earlier run, while its linked transactions and expense lines
                        ' may already be rewritten.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Item lines are cleared here by the bill's TxnID. The nested item lines of
                    ' each item group are cleared separately below, keyed by that group line's
                    ' TxnLineID.
                    DeleteChildRecordFromDB("itemlineret", bl.TxnID)
                    ' Only the bill's direct item lines are inserted here. Lines nested in item
                    ' groups go into the same itemlineret table inside the group loop.
                    For Each objitemLineRet In bl.itemLineRetList

                        Try

                            insertFieldsSQL = ""
                            insertValuesSQL = ""

                            updateSQL = "INSERT INTO itemlineret ( "

                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' The nested item lines of item groups, further down, build this
                                ' same column list. Change both together. TxnLineID is the only
                                ' column appended without a leading comma, so it must stay first.
                                If objitemLineRet.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", objitemLineRet.TxnLineID))
                                    insertFieldsSQL &= "TxnLineID"
                                    insertValuesSQL &= ":TxnLineID"
                                End If

                                If objitemLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", objitemLineRet.ItemRef_ListID))
                                    insertFieldsSQL &= ",ItemRef_ListID"
                                    insertValuesSQL &= ",:ItemRef_ListID"
                                End If

                                If objitemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", objitemLineRet.ItemRef_FullName))
                                    insertFieldsSQL &= ",ItemRef_FullName"
                                    insertValuesSQL &= ",:ItemRef_FullName"
                                End If

                                If objitemLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", objitemLineRet.SalesRepRef_ListID))
                                    insertFieldsSQL &= ",SalesRepRef_ListID"
                                    insertValuesSQL &= ",:SalesRepRef_ListID"
                                End If

                                If objitemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", objitemLineRet.SalesRepRef_FullName))
                                    insertFieldsSQL &= ",SalesRepRef_FullName"
                                    insertValuesSQL &= ",:SalesRepRef_FullName"
                                End If

                                If objitemLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", objitemLineRet.InvSiteRef_ListID))
                                    insertFieldsSQL &= ",InvSiteRef_ListID"
                                    insertValuesSQL &= ",:InvSiteRef_ListID"
                                End If

                                If objitemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", objitemLineRet.InvSiteRef_FullName))
                                    insertFieldsSQL &= ",InvSiteRef_FullName"
                                    insertValuesSQL &= ",:InvSiteRef_FullName"
                                End If

                                If objitemLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", objitemLineRet.InvSiteLocRef_ListID))
                                    insertFieldsSQL &= ",InvSiteLocRef_ListID"
                                    insertValuesSQL &= ",:InvSiteLocRef_ListID"
                                End If

                                If objitemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", objitemLineRet.InvSiteLocRef_FullName))
                                    insertFieldsSQL &= ",InvSiteLocRef_FullName"
                                    insertValuesSQL &= ",:InvSiteLocRef_FullName"
                                End If

                                ' SerialNumber and LotNumber are tested separately, so a line can
                                ' carry both. Nothing here chooses between them.
                                If objitemLineRet.SerialNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("SerialNumber", objitemLineRet.SerialNumber))
                                    insertFieldsSQL &= ",SerialNumber"
                                    insertValuesSQL &= ",:SerialNumber"
                                End If

                                If objitemLineRet.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", objitemLineRet.LotNumber))
                                    insertFieldsSQL &= ",LotNumber"
                                    insertValuesSQL &= ",:LotNumber"
                                End If

                                If objitemLineRet.Desc <> "" Then
                                    ' Desc is stored in a column, with a parameter, named
                                    ' Description. DESC is an Oracle reserved word and cannot be
                                    ' used as an unquoted column name. The same mapping is used
                                    ' for group lines and nested item lines.
                                    .Parameters.Add(New OracleParameter("Description", objitemLineRet.Desc))
                                    insertFieldsSQL &= ",Description"
                                    insertValuesSQL &= ",:Description"
                                End If

                                If objitemLineRet.Quantity <> "" Then
                                    ' Example: a Quantity of "2.5" is bound as 2.5. Quantity, Cost
                                    ' and Amount all use the invariant culture.
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(objitemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                    insertFieldsSQL &= ",Quantity"
                                    insertValuesSQL &= ",:Quantity"
                                End If

                                If objitemLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", objitemLineRet.UnitOfMeasure))
                                    insertFieldsSQL &= ",UnitOfMeasure"
                                    insertValuesSQL &= ",:UnitOfMeasure"
                                End If

                                If objitemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", objitemLineRet.OverrideUOMSetRef_ListID))
                                    insertFieldsSQL &= ",OverrideUOMSetRef_ListID"
                                    insertValuesSQL &= ",:OverrideUOMSetRef_ListID"
                                End If

                                If objitemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", objitemLineRet.OverrideUOMSetRef_FullName))
                                    insertFieldsSQL &= ",OverrideUOMSetRef_FullName"
                                    insertValuesSQL &= ",:OverrideUOMSetRef_FullName"
                                End If

                                If objitemLineRet.Cost <> "" Then
                                    .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(objitemLineRet.Cost, Globalization.CultureInfo.InvariantCulture)))
                                    insertFieldsSQL &= ",Cost"
                                    insertValuesSQL &= ",:Cost"
                                End If

                                ' Amount is written as given, and nothing here checks it against
                                ' Quantity times Cost. Example: Quantity "2", Cost "10" and Amount
                                ' "25" are stored as 2, 10 and 25.
                                If objitemLineRet.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(objitemLineRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    insertFieldsSQL &= ",Amount"
                                    insertValuesSQL &= ",:Amount"
                                End If

                                If objitemLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", objitemLineRet.CustomerRef_ListID))
                                    insertFieldsSQL &= ",CustomerRef_ListID"
                                    insertValuesSQL &= ",:CustomerRef_ListID"
                                End If

                                If objitemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", objitemLineRet.CustomerRef_FullName))
                                    insertFieldsSQL &= ",CustomerRef_FullName"
                                    insertValuesSQL &= ",:CustomerRef_FullName"
                                End If

                                If objitemLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", objitemLineRet.ClassRef_ListID))
                                    insertFieldsSQL &= ",ClassRef_ListID"
                                    insertValuesSQL &= ",:ClassRef_ListID"
                                End If

                                If objitemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", objitemLineRet.ClassRef_FullName))
                                    insertFieldsSQL &= ",ClassRef_FullName"
                                    insertValuesSQL &= ",:ClassRef_FullName"
                                End If

                                If objitemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", objitemLineRet.SalesTaxCodeRef_ListID))
                                    insertFieldsSQL &= ",SalesTaxCodeRef_ListID"
                                    insertValuesSQL &= ",:SalesTaxCodeRef_ListID"
                                End If

                                If objitemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", objitemLineRet.SalesTaxCodeRef_FullName))
                                    insertFieldsSQL &= ",SalesTaxCodeRef_FullName"
                                    insertValuesSQL &= ",:SalesTaxCodeRef_FullName"
                                End If

                                If objitemLineRet.BillableStatus <> "" Then
                                    .Parameters.Add(New OracleParameter("BillableStatus", objitemLineRet.BillableStatus))
                                    insertFieldsSQL &= ",BillableStatus"
                                    insertValuesSQL &= ",:BillableStatus"
                                End If

                                ' LinkedTxnID and LinkedTxnLineID are written as plain text. No
                                ' lookup checks that the linked transaction exists.
                                If objitemLineRet.LinkedTxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnID", objitemLineRet.LinkedTxnID))
                                    insertFieldsSQL &= ",LinkedTxnID"
                                    insertValuesSQL &= ",:LinkedTxnID"
                                End If

                                If objitemLineRet.LinkedTxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnLineID", objitemLineRet.LinkedTxnLineID))
                                    insertFieldsSQL &= ",LinkedTxnLineID"
                                    insertValuesSQL &= ",:LinkedTxnLineID"
                                End If

                                If objitemLineRet.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", objitemLineRet.CustomField1))
                                    insertFieldsSQL &= ",CustomField1"
                                    insertValuesSQL &= ",:CustomField1"
                                End If

                                If objitemLineRet.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", objitemLineRet.CustomField2))
                                    insertFieldsSQL &= ",CustomField2"
                                    insertValuesSQL &= ",:CustomField2"
                                End If

                                If objitemLineRet.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", objitemLineRet.CustomField3))
                                    insertFieldsSQL &= ",CustomField3"
                                    insertValuesSQL &= ",:CustomField3"
                                End If

                                If objitemLineRet.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", objitemLineRet.CustomField4))
                                    insertFieldsSQL &= ",CustomField4"
                                    insertValuesSQL &= ",:CustomField4"
                                End If

                                If objitemLineRet.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", objitemLineRet.CustomField5))
                                    insertFieldsSQL &= ",CustomField5"
                                    insertValuesSQL &= ",:CustomField5"
                                End If

                                If objitemLineRet.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", objitemLineRet.CustomField6))
                                    insertFieldsSQL &= ",CustomField6"
                                    insertValuesSQL &= ",:CustomField6"
                                End If

                                If objitemLineRet.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", objitemLineRet.CustomField7))
                                    insertFieldsSQL &= ",CustomField7"
                                    insertValuesSQL &= ",:CustomField7"
                                End If

                                If objitemLineRet.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", objitemLineRet.CustomField8))
                                    insertFieldsSQL &= ",CustomField8"
                                    insertValuesSQL &= ",:CustomField8"
                                End If

                                If objitemLineRet.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", objitemLineRet.CustomField9))
                                    insertFieldsSQL &= ",CustomField9"
                                    insertValuesSQL &= ",:CustomField9"
                                End If

                                If objitemLineRet.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", objitemLineRet.CustomField10))
                                    insertFieldsSQL &= ",CustomField10"
                                    insertValuesSQL &= ",:CustomField10"
                                End If

                                If objitemLineRet.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", objitemLineRet.CustomField11))
                                    insertFieldsSQL &= ",CustomField11"
                                    insertValuesSQL &= ",:CustomField11"
                                End If

                                If objitemLineRet.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", objitemLineRet.CustomField12))
                                    insertFieldsSQL &= ",CustomField12"
                                    insertValuesSQL &= ",:CustomField12"
                                End If

                                If objitemLineRet.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", objitemLineRet.CustomField13))
                                    insertFieldsSQL &= ",CustomField13"
                                    insertValuesSQL &= ",:CustomField13"
                                End If

                                If objitemLineRet.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", objitemLineRet.CustomField14))
                                    insertFieldsSQL &= ",CustomField14"
                                    insertValuesSQL &= ",:CustomField14"
                                End If

                                If objitemLineRet.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", objitemLineRet.CustomField15))
                                    insertFieldsSQL &= ",CustomField15"
                                    insertValuesSQL &= ",:CustomField15"
                                End If

                                If objitemLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", objitemLineRet.PARENT_IDKEY))
                                    insertFieldsSQL &= ",PARENT_IDKEY"
                                    insertValuesSQL &= ",:PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is written only when the item line object
                                ' carries one. This code does not set it for the bill's direct
                                ' item lines.
                                If objitemLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", objitemLineRet.GroupPARENT_IDKEY))
                                    insertFieldsSQL &= ",GroupPARENT_IDKEY"
                                    insertValuesSQL &= ",:GroupPARENT_IDKEY"
                                End If

                                If CStr(objitemLineRet.SeqNum) <> "" Then
                                    .Parameters.Add(New OracleParameter("SeqNum", objitemLineRet.SeqNum))
                                    insertFieldsSQL &= ",SeqNum"
                                    insertValuesSQL &= ",:SeqNum"
                                End If

                                ' Example: with TxnLineID, Quantity and Amount set, the statement
                                ' is "INSERT INTO itemlineret ( TxnLineID,Quantity,Amount ) VALUES
                                ' ( :TxnLineID,:Quantity,:Amount )". The values are bound in that
                                ' order.
                                updateSQL = updateSQL & insertFieldsSQL.TrimStart(","c) & " ) " & "VALUES ( " & insertValuesSQL.TrimStart(","c) & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = updateSQL

                            End With
                            ' Each item line is its own statement. The Catch issues no rollback,
                            ' so lines already inserted for this bill stay.
                            commandOracle.ExecuteNonQuery()

                        Catch ex As Exception
                            ' Reported under the item line's TxnLineID. The remaining item lines
                            ' of this bill are still inserted.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & objitemLineRet.TxnLineID & ". " & updateSQL & " " & ex.Message, gMyName, False)
                            ' The error carries the literal table name "ItemLineRet".
                            NewError("ItemLineRet", "Populating Oracle  db", ex.Message, objitemLineRet.TxnLineID, Nothing)
                        End Try

                    Next
                Else
                    DeleteChildRecordFromDB("itemlineret", bl.TxnID)
                End If


                ' Group lines are the last child table of each bill. After them the loop moves on
                ' to the next bill.
                If bl.itemGroupLineRetList.Count > 0 Then
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                    ' Checked before the group lines are cleared. Cancelling here leaves this
                    ' bill's item groups, and their nested item lines, as they were.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Group lines are deleted by the bill's TxnID. Their nested item lines are
                    ' cleared per group inside the loop, after each group row is inserted.
                    DeleteChildRecordFromDB("itemgrouplineret", bl.TxnID)
                    For Each objitemGroupLine In bl.itemGroupLineRetList

                        Try

                            insertFieldsSQL = ""
                            insertValuesSQL = ""

                            updateSQL = "INSERT INTO itemgrouplineret ( "

                            ' This disposes the previous command, which can be the last nested
                            ' item line insert of the previous group.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID is the only group column added without a leading
                                ' comma, so it must stay first.
                                If objitemGroupLine.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", objitemGroupLine.TxnLineID))
                                    insertFieldsSQL &= "TxnLineID"
                                    insertValuesSQL &= ":TxnLineID"
                                End If

                                If objitemGroupLine.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", objitemGroupLine.ItemRef_ListID))
                                    insertFieldsSQL &= ",ItemRef_ListID"
                                    insertValuesSQL &= ",:ItemRef_ListID"
                                End If

                                If objitemGroupLine.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", objitemGroupLine.ItemRef_FullName))
                                    insertFieldsSQL &= ",ItemRef_FullName"
                                    insertValuesSQL &= ",:ItemRef_FullName"
                                End If

                                ' A group row carries both an ItemRef pair and an ItemGroupRef
                                ' pair, each written only when non-empty.
                                If objitemGroupLine.ItemGroupRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", objitemGroupLine.ItemGroupRef_ListID))
                                    insertFieldsSQL &= ",ItemGroupRef_ListID"
                                    insertValuesSQL &= ",:ItemGroupRef_ListID"
                                End If

                                If objitemGroupLine.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", objitemGroupLine.ItemGroupRef_FullName))
                                    insertFieldsSQL &= ",ItemGroupRef_FullName"
                                    insertValuesSQL &= ",:ItemGroupRef_FullName"
                                End If

                                If objitemGroupLine.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", objitemGroupLine.Desc))
                                    insertFieldsSQL &= ",Description"
                                    insertValuesSQL &= ",:Description"
                                End If

                                ' Group Quantity is parsed with the invariant culture, like item
                                ' line quantities.
                                If objitemGroupLine.Quantity <> "" Then
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(objitemGroupLine.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                    insertFieldsSQL &= ",Quantity"
                                    insertValuesSQL &= ",:Quantity"
                                End If

                                If objitemGroupLine.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", objitemGroupLine.UnitOfMeasure))
                                    insertFieldsSQL &= ",UnitOfMeasure"
                                    insertValuesSQL &= ",:UnitOfMeasure"
                                End If

                                If objitemGroupLine.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", objitemGroupLine.OverrideUOMSetRef_ListID))
                                    insertFieldsSQL &= ",OverrideUOMSetRef_ListID"
                                    insertValuesSQL &= ",:OverrideUOMSetRef_ListID"
                                End If

                                If objitemGroupLine.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", objitemGroupLine.OverrideUOMSetRef_FullName))
                                    insertFieldsSQL &= ",OverrideUOMSetRef_FullName"
                                    insertValuesSQL &= ",:OverrideUOMSetRef_FullName"
                                End If

                                ' TotalAmount is parsed as a decimal with the invariant culture.
                                ' Text that cannot be read throws and skips this group line and
                                ' its nested lines.
                                If objitemGroupLine.TotalAmount <> "" Then
                                    .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(objitemGroupLine.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                                    insertFieldsSQL &= ",TotalAmount"
                                    insertValuesSQL &= ",:TotalAmount"
                                End If

                                ' The fifteen custom fields follow the same rule as for expense
                                ' and item lines: only non-empty ones are listed.
                                If objitemGroupLine.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", objitemGroupLine.CustomField1))
                                    insertFieldsSQL &= ",CustomField1"
                                    insertValuesSQL &= ",:CustomField1"
                                End If

                                If objitemGroupLine.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", objitemGroupLine.CustomField2))
                                    insertFieldsSQL &= ",CustomField2"
                                    insertValuesSQL &= ",:CustomField2"
                                End If

                                If objitemGroupLine.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", objitemGroupLine.CustomField3))
                                    insertFieldsSQL &= ",CustomField3"
                                    insertValuesSQL &= ",:CustomField3"
                                End If

                                If objitemGroupLine.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", objitemGroupLine.CustomField4))
                                    insertFieldsSQL &= ",CustomField4"
                                    insertValuesSQL &= ",:CustomField4"
                                End If

                                If objitemGroupLine.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", objitemGroupLine.CustomField5))
                                    insertFieldsSQL &= ",CustomField5"
                                    insertValuesSQL &= ",:CustomField5"
                                End If

                                If objitemGroupLine.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", objitemGroupLine.CustomField6))
                                    insertFieldsSQL &= ",CustomField6"
                                    insertValuesSQL &= ",:CustomField6"
                                End If

                                If objitemGroupLine.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", objitemGroupLine.CustomField7))
                                    insertFieldsSQL &= ",CustomField7"
                                    insertValuesSQL &= ",:CustomField7"
                                End If

                                If objitemGroupLine.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", objitemGroupLine.CustomField8))
                                    insertFieldsSQL &= ",CustomField8"
                                    insertValuesSQL &= ",:CustomField8"
                                End If

                                If objitemGroupLine.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", objitemGroupLine.CustomField9))
                                    insertFieldsSQL &= ",CustomField9"
                                    insertValuesSQL &= ",:CustomField9"
                                End If

                                If objitemGroupLine.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", objitemGroupLine.CustomField10))
                                    insertFieldsSQL &= ",CustomField10"
                                    insertValuesSQL &= ",:CustomField10"
                                End If

                                If objitemGroupLine.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", objitemGroupLine.CustomField11))
                                    insertFieldsSQL &= ",CustomField11"
                                    insertValuesSQL &= ",:CustomField11"
                                End If

                                If objitemGroupLine.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", objitemGroupLine.CustomField12))
                                    insertFieldsSQL &= ",CustomField12"
                                    insertValuesSQL &= ",:CustomField12"
                                End If

                                If objitemGroupLine.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", objitemGroupLine.CustomField13))
                                    insertFieldsSQL &= ",CustomField13"
                                    insertValuesSQL &= ",:CustomField13"
                                End If

                                If objitemGroupLine.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", objitemGroupLine.CustomField14))
                                    insertFieldsSQL &= ",CustomField14"
                                    insertValuesSQL &= ",:CustomField14"
                                End If

                                If objitemGroupLine.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", objitemGroupLine.CustomField15))
                                    insertFieldsSQL &= ",CustomField15"
                                    insertValuesSQL &= ",:CustomField15"
                                End If

                                If objitemGroupLine.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", objitemGroupLine.PARENT_IDKEY))
                                    insertFieldsSQL &= ",PARENT_IDKEY"
                                    insertValuesSQL &= ",:PARENT_IDKEY"
                                End If

                                If CStr(objitemGroupLine.SeqNum) <> "" Then
                                    .Parameters.Add(New OracleParameter("SeqNum", objitemGroupLine.SeqNum))
                                    insertFieldsSQL &= ",SeqNum"
                                    insertValuesSQL &= ",:SeqNum"

                                End If


                                ' Example: with TxnLineID, ItemGroupRef_ListID and TotalAmount
                                ' set, the statement is "INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                ' :TxnLineID,:ItemGroupRef_ListID,:TotalAmount )".
                                updateSQL = updateSQL & insertFieldsSQL.TrimStart(","c) & " ) " & "VALUES ( " & insertValuesSQL.TrimStart(","c) & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                ' The group command has to run before the nested loop starts,
                                ' because the loop disposes commandOracle and replaces it for each
                                ' nested line.
                                .CommandText = updateSQL

                            End With
                            ' The group row is written first, and its nested item lines follow
                            ' only if that insert succeeded, since an exception above jumps
                            ' straight to the Catch. The nested lines are cleared by the group
                            ' line's TxnLineID, not by the bill's TxnID, and that clearing runs
                            ' inside this Try.
                            commandOracle.ExecuteNonQuery()
                            '>> Delete the children of this parent before populating
                            DeleteChildRecordFromDB("itemlineret", objitemGroupLine.TxnLineID)
                            '>> Populate ItemLineRet child here. 
                            For Each objItem1 In objitemGroupLine.itemLineRetList
                                ' Nested item lines share the group's Try and have none of their
                                ' own. The first failing line stops the remaining lines of this
                                ' group. The error is reported under the group's TxnLineID, while
                                ' the logged statement is the item line's partial INSERT.
                                insertFieldsSQL = ""
                                insertValuesSQL = ""

                                ' Nested lines go into itemlineret, the same table as the bill's
                                ' direct item lines, with the same column list.
                                updateSQL = "INSERT INTO itemlineret ( "

                                ' This disposes the previous command: the group's insert for the
                                ' first nested line, and the previous nested line's insert after
                                ' that.
                                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' This column list repeats the one used for the bill's own
                                    ' item lines above, in the same order. A column added to
                                    ' itemlineret has to be added in both places, with its
                                    ' parameter and placeholder in step.
                                    If objItem1.TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnLineID", objItem1.TxnLineID))
                                        insertFieldsSQL &= "TxnLineID"
                                        insertValuesSQL &= ":TxnLineID"
                                    End If

                                    If objItem1.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", objItem1.ItemRef_ListID))
                                        insertFieldsSQL &= ",ItemRef_ListID"
                                        insertValuesSQL &= ",:ItemRef_ListID"
                                    End If

                                    If objItem1.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", objItem1.ItemRef_FullName))
                                        insertFieldsSQL &= ",ItemRef_FullName"
                                        insertValuesSQL &= ",:ItemRef_FullName"
                                    End If

                                    If objItem1.SalesRepRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_ListID", objItem1.SalesRepRef_ListID))
                                        insertFieldsSQL &= ",SalesRepRef_ListID"
                                        insertValuesSQL &= ",:SalesRepRef_ListID"
                                    End If

                                    If objItem1.SalesRepRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_FullName", objItem1.SalesRepRef_FullName))
                                        insertFieldsSQL &= ",SalesRepRef_FullName"
                                        insertValuesSQL &= ",:SalesRepRef_FullName"
                                    End If

                                    If objItem1.InvSiteRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", objItem1.InvSiteRef_ListID))
                                        insertFieldsSQL &= ",InvSiteRef_ListID"
                                        insertValuesSQL &= ",:InvSiteRef_ListID"
                                    End If

                                    If objItem1.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", objItem1.InvSiteRef_FullName))
                                        insertFieldsSQL &= ",InvSiteRef_FullName"
                                        insertValuesSQL &= ",:InvSiteRef_FullName"
                                    End If

                                    If objItem1.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", objItem1.InvSiteLocRef_ListID))
                                        insertFieldsSQL &= ",InvSiteLocRef_ListID"
                                        insertValuesSQL &= ",:InvSiteLocRef_ListID"
                                    End If

                                    If objItem1.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", objItem1.InvSiteLocRef_FullName))
                                        insertFieldsSQL &= ",InvSiteLocRef_FullName"
                                        insertValuesSQL &= ",:InvSiteLocRef_FullName"
                                    End If

                                    If objItem1.SerialNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("SerialNumber", objItem1.SerialNumber))
                                        insertFieldsSQL &= ",SerialNumber"
                                        insertValuesSQL &= ",:SerialNumber"
                                    End If

                                    If objItem1.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", objItem1.LotNumber))
                                        insertFieldsSQL &= ",LotNumber"
                                        insertValuesSQL &= ",:LotNumber"
                                    End If

                                    If objItem1.Desc <> "" Then
                                        .Parameters.Add(New OracleParameter("Description", objItem1.Desc))
                                        insertFieldsSQL &= ",Description"
                                        insertValuesSQL &= ",:Description"
                                    End If

                                    If objItem1.Quantity <> "" Then
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(objItem1.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                        insertFieldsSQL &= ",Quantity"
                                        insertValuesSQL &= ",:Quantity"
                                    End If

                                    If objItem1.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", objItem1.UnitOfMeasure))
                                        insertFieldsSQL &= ",UnitOfMeasure"
                                        insertValuesSQL &= ",:UnitOfMeasure"
                                    End If

                                    If objItem1.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", objItem1.OverrideUOMSetRef_ListID))
                                        insertFieldsSQL &= ",OverrideUOMSetRef_ListID"
                                        insertValuesSQL &= ",:OverrideUOMSetRef_ListID"
                                    End If

                                    If objItem1.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", objItem1.OverrideUOMSetRef_FullName))
                                        insertFieldsSQL &= ",OverrideUOMSetRef_FullName"
                                        insertValuesSQL &= ",:OverrideUOMSetRef_FullName"
                                    End If

                                    If objItem1.Cost <> "" Then
                                        .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(objItem1.Cost, Globalization.CultureInfo.InvariantCulture)))
                                        insertFieldsSQL &= ",Cost"
                                        insertValuesSQL &= ",:Cost"
                                    End If

                                    If objItem1.Amount <> "" Then
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(objItem1.Amount, Globalization.CultureInfo.InvariantCulture)))
                                        insertFieldsSQL &= ",Amount"
                                        insertValuesSQL &= ",:Amount"
                                    End If

                                    If objItem1.CustomerRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_ListID", objItem1.CustomerRef_ListID))
                                        insertFieldsSQL &= ",CustomerRef_ListID"
                                        insertValuesSQL &= ",:CustomerRef_ListID"
                                    End If

                                    If objItem1.CustomerRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_FullName", objItem1.CustomerRef_FullName))
                                        insertFieldsSQL &= ",CustomerRef_FullName"
                                        insertValuesSQL &= ",:CustomerRef_FullName"
                                    End If

                                    If objItem1.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", objItem1.ClassRef_ListID))
                                        insertFieldsSQL &= ",ClassRef_ListID"
                                        insertValuesSQL &= ",:ClassRef_ListID"
                                    End If

                                    If objItem1.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", objItem1.ClassRef_FullName))
                                        insertFieldsSQL &= ",ClassRef_FullName"
                                        insertValuesSQL &= ",:ClassRef_FullName"
                                    End If

                                    If objItem1.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", objItem1.SalesTaxCodeRef_ListID))
                                        insertFieldsSQL &= ",SalesTaxCodeRef_ListID"
                                        insertValuesSQL &= ",:SalesTaxCodeRef_ListID"
                                    End If

                                    If objItem1.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", objItem1.SalesTaxCodeRef_FullName))
                                        insertFieldsSQL &= ",SalesTaxCodeRef_FullName"
                                        insertValuesSQL &= ",:SalesTaxCodeRef_FullName"
                                    End If

                                    If objItem1.BillableStatus <> "" Then
                                        .Parameters.Add(New OracleParameter("BillableStatus", objItem1.BillableStatus))
                                        insertFieldsSQL &= ",BillableStatus"
                                        insertValuesSQL &= ",:BillableStatus"
                                    End If

                                    If objItem1.LinkedTxnID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnID", objItem1.LinkedTxnID))
                                        insertFieldsSQL &= ",LinkedTxnID"
                                        insertValuesSQL &= ",:LinkedTxnID"
                                    End If

                                    If objItem1.LinkedTxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnLineID", objItem1.LinkedTxnLineID))
                                        insertFieldsSQL &= ",LinkedTxnLineID"
                                        insertValuesSQL &= ",:LinkedTxnLineID"
                                    End If

                                    If objItem1.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", objItem1.CustomField1))
                                        insertFieldsSQL &= ",CustomField1"
                                        insertValuesSQL &= ",:CustomField1"
                                    End If

                                    If objItem1.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", objItem1.CustomField2))
                                        insertFieldsSQL &= ",CustomField2"
                                        insertValuesSQL &= ",:CustomField2"
                                    End If

                                    If objItem1.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", objItem1.CustomField3))
                                        insertFieldsSQL &= ",CustomField3"
                                        insertValuesSQL &= ",:CustomField3"
                                    End If

                                    If objItem1.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", objItem1.CustomField4))
                                        insertFieldsSQL &= ",CustomField4"
                                        insertValuesSQL &= ",:CustomField4"
                                    End If

                                    If objItem1.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", objItem1.CustomField5))
                                        insertFieldsSQL &= ",CustomField5"
                                        insertValuesSQL &= ",:CustomField5"
                                    End If

                                    If objItem1.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", objItem1.CustomField6))
                                        insertFieldsSQL &= ",CustomField6"
                                        insertValuesSQL &= ",:CustomField6"
                                    End If

                                    If objItem1.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", objItem1.CustomField7))
                                        insertFieldsSQL &= ",CustomField7"
                                        insertValuesSQL &= ",:CustomField7"
                                    End If

                                    If objItem1.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", objItem1.CustomField8))
                                        insertFieldsSQL &= ",CustomField8"
                                        insertValuesSQL &= ",:CustomField8"
                                    End If

                                    If objItem1.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", objItem1.CustomField9))
                                        insertFieldsSQL &= ",CustomField9"
                                        insertValuesSQL &= ",:CustomField9"
                                    End If

                                    If objItem1.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", objItem1.CustomField10))
                                        insertFieldsSQL &= ",CustomField10"
                                        insertValuesSQL &= ",:CustomField10"
                                    End If

                                    If objItem1.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", objItem1.CustomField11))
                                        insertFieldsSQL &= ",CustomField11"
                                        insertValuesSQL &= ",:CustomField11"
                                    End If

                                    If objItem1.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", objItem1.CustomField12))
                                        insertFieldsSQL &= ",CustomField12"
                                        insertValuesSQL &= ",:CustomField12"
                                    End If

                                    If objItem1.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", objItem1.CustomField13))
                                        insertFieldsSQL &= ",CustomField13"
                                        insertValuesSQL &= ",:CustomField13"
                                    End If

                                    If objItem1.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", objItem1.CustomField14))
                                        insertFieldsSQL &= ",CustomField14"
                                        insertValuesSQL &= ",:CustomField14"
                                    End If

                                    If objItem1.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", objItem1.CustomField15))
                                        insertFieldsSQL &= ",CustomField15"
                                        insertValuesSQL &= ",:CustomField15"
                                    End If

                                    If objItem1.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", objItem1.PARENT_IDKEY))
                                        insertFieldsSQL &= ",PARENT_IDKEY"
                                        insertValuesSQL &= ",:PARENT_IDKEY"
                                    End If

                                    ' GroupPARENT_IDKEY is taken from the nested line as it
                                    ' stands. This code does not copy the group's TxnLineID into
                                    ' it.
                                    If objItem1.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", objItem1.GroupPARENT_IDKEY))
                                        insertFieldsSQL &= ",GroupPARENT_IDKEY"
                                        insertValuesSQL &= ",:GroupPARENT_IDKEY"
                                    End If

                                    If CStr(objItem1.SeqNum) <> "" Then
                                        .Parameters.Add(New OracleParameter("SeqNum", objItem1.SeqNum))
                                        insertFieldsSQL &= ",SeqNum"
                                        insertValuesSQL &= ",:SeqNum"
                                    End If

                                    ' Example: with TxnLineID, ItemRef_ListID and
                                    ' GroupPARENT_IDKEY set, the statement is "INSERT INTO
                                    ' itemlineret ( TxnLineID,ItemRef_ListID,GroupPARENT_IDKEY )
                                    ' VALUES ( :TxnLineID,:ItemRef_ListID,:GroupPARENT_IDKEY )".
                                    updateSQL = updateSQL & insertFieldsSQL.TrimStart(","c) & " ) " & "VALUES ( " & insertValuesSQL.TrimStart(","c) & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = updateSQL

                                End With
                                ' This call has no Try of its own. A failure here is caught by the
                                ' group's Try and ends the nested loop for this group.
                                commandOracle.ExecuteNonQuery()
                            Next

                        Catch ex As Exception
                            ' A failure in the group row, in the clearing of its nested lines, or
                            ' in any nested line is reported under the group's TxnLineID. The next
                            ' group line of the same bill is still processed.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & objitemGroupLine.TxnLineID & ". " & updateSQL & " " & ex.Message, gMyName, False)
                            ' The error carries the literal table name "ItemGroupLine", even when
                            ' the failing statement was a nested itemlineret insert.
                            NewError("ItemGroupLine", "Populating Oracle  db", ex.Message, objitemGroupLine.TxnLineID, Nothing)
                        End Try
                    Next
                Else
                    ' An empty group list removes the bill's stored group rows without a status
                    ' event or cancel check. This is the last step for the bill before the loop
                    ' moves on.
                    DeleteChildRecordFromDB("itemgrouplineret", bl.TxnID)
                End If

            End If
        Next


    End Sub

End Class
