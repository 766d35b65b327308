Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations
Imports System.Data


Partial Public Class VendorCredits

#Region "SQL Server Functions"

  ''' <summary>
  ''' Writes each credit's header row to vendorcredit, updating when a row with its TxnID is found
  ''' and inserting otherwise. When gSupportSubTablesPopulate is set, it then rewrites linked
  ''' transactions, expense lines, item lines and item groups for every credit in the list. Every
  ''' statement runs on oConnSQL, which must already be open. A column is written only when its
  ''' source value is non-empty, so an update leaves that column as it was and an insert leaves it
  ''' to the column default.
  ''' </summary>
  Private Sub SQLServerPopulate(ByVal _vendorCreditList As List(Of VendorCredit))
    ' SQL holds only the count query. SQLText holds whichever UPDATE or INSERT is being assembled,
    ' and it is also the text written to the error log, so at the moment of failure it has to
    ' describe the statement that failed.
    Dim SQL As String = ""
    ' SQLText is shared by the header pass and all four child passes below, so whatever it holds
    ' when a Catch runs is the most recent statement built, whichever table that was.
    Dim SQLText As String = ""
    ' SQLFields and SqlValues are built in step. Each block that appends a column name to
    ' SQLFields appends the matching parameter name to SqlValues, so the nth column in one list
    ' pairs with the nth value in the other.
    Dim SQLFields As String = ""
    ' Both builders are reused by the header insert and by every child insert in this method, so
    ' each insert resets them before it appends anything.
    Dim SqlValues As String = ""
    ' Declared outside the loop so its value carries from one credit to the next. It is an Object
    ' because it holds the boxed Integer from ExecuteScalar, and Option Strict Off lets the
    ' comparison below be late-bound.
    Dim RecordCount As Object = 0

    ' Each credit gets its own Try. An exception from one credit's lookup, value conversion or
    ' execute is logged, and the loop goes on to the next credit instead of leaving the method.
    For Each o As VendorCredit In _vendorCreditList
      Try
        ' Cancellation is checked once per credit before any work on it. Exiting here also skips
        ' the whole sub-table phase, including children of credits whose headers were already
        ' written.
        If gCancel Then
          ' CancelEvent is raised before Exit Sub, so listeners are told about the cancellation
          ' even though nothing after this point runs.
          RaiseEvent CancelEvent()
          Exit Sub
        End If
        ' The counter advances before any database work, so credits that fail still move the
        ' progress forward.
        gRecordSent += 1
        ' Cleared here so an error logged for this credit never shows the previous credit's SQL.
        SQLText = ""
        ' The status text is the same for every credit and names only the header table. Each child
        ' pass below raises its own status text when it starts on a credit.
        RaiseEvent StatusEvent("Sending to database: VendorCredit")
        ' Example: if gRecordSent was 10 on entry, the first credit raises RecordEvent(11,
        ' gtotalRecord) and the second raises RecordEvent(12, gtotalRecord). gtotalRecord is only
        ' read here and never changed.
        RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
        ' The lookup runs only when one of these flags allows it. When it is skipped, RecordCount
        ' keeps the value from the previous credit (0 for the first one), and the UPDATE/INSERT
        ' choice below follows that value.
        If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
          ' COUNT(*) returns exactly one row even when nothing matches, so ExecuteScalar yields 0
          ' rather than Nothing. If several rows share the TxnID, the count exceeds 1, the UPDATE
          ' path is still chosen, and its WHERE clause then changes all of those rows.
          SQL = "SELECT COUNT(*) FROM vendorcredit WHERE TxnID = @TxnID"
          ' commandSQL is not declared in this method. The same variable is reassigned for the
          ' lookup and for every later statement, and the Catch blocks dispose whatever it
          ' references when the failure happens.
          commandSQL = New SqlCommand(SQL, oConnSQL)
          ' If(o.TxnID, "") sends an empty string rather than a null reference when TxnID is
          ' Nothing, so the parameter always has a value.
          commandSQL.Parameters.AddWithValue("@TxnID", If(o.TxnID, ""))
          ' This is the only place RecordCount is assigned, so the UPDATE or INSERT decision below
          ' depends on this call when the flags allow it.
          RecordCount = commandSQL.ExecuteScalar()
          ' The lookup command is disposed at once. Only its result, kept in RecordCount, is used
          ' after this point.
          commandSQL.Dispose()
        End If

        ' Any positive count takes the UPDATE path. Zero, or the initial 0, takes the INSERT path.
        If RecordCount > 0 Then
          ' The Replace call further down matches this exact prefix, including the capitalised
          ' "Set" and the trailing space. Changing the text here without changing the Replace
          ' would leave a stray comma in the statement.
          SQLText = "UPDATE vendorcredit Set "
          ' The command is created with no text and no connection. Both are set at the end of the
          ' With block, once every assignment has been appended.
          commandSQL = New SqlCommand
          With commandSQL
            .Parameters.Clear()
            ' In Visual Basic a Nothing string compares equal to "", so each of these "<> """
            ' tests skips both Nothing and empty values.
            If o.TimeCreated <> "" Then
              ' Convert.ToDateTime parses with the current culture. A value it cannot read throws
              ' here, before ExecuteNonQuery, so nothing is written for this credit and the Catch
              ' below logs it.
              .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(o.TimeCreated))
              ' TimeCreated is the first assignment and carries no leading comma. Every later
              ' assignment prepends its own comma, so the order of these blocks matters.
              SQLText = SQLText & "TimeCreated=@TimeCreated"
            End If
            ' TimeModified goes through the same Convert.ToDateTime parse as TimeCreated. A value
            ' that cannot be parsed in the current culture fails the whole credit, not just this
            ' column.
            If o.TimeModified <> "" Then
              .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(o.TimeModified))
              SQLText = SQLText & ",TimeModified=@TimeModified"
            End If
            If o.EditSequence <> "" Then
              ' EditSequence is bound as a String with no conversion. AddWithValue infers NVarChar
              ' from it, and any conversion to the column's type happens on the server.
              .Parameters.AddWithValue("@EditSequence", o.EditSequence)
              SQLText = SQLText & ",EditSequence=@EditSequence"
            End If
            If o.TxnNumber <> "" Then
              ' Int32.Parse throws FormatException on non-numeric text and OverflowException above
              ' 2,147,483,647. Either one lands in the Catch and skips the credit.
              .Parameters.AddWithValue("@TxnNumber", Int32.Parse(o.TxnNumber))
              ' Example: a TxnNumber of "42" is sent as the Int32 42. "1,000" throws, because
              ' Int32.Parse with its default style accepts no group separator.
              SQLText = SQLText & ",TxnNumber=@TxnNumber"
            End If
            ' The ListID and the FullName of each reference are tested separately. A credit that
            ' supplies only the ListID updates that column and leaves the stored FullName as it
            ' was.
            If o.VendorRef_ListID <> "" Then
              .Parameters.AddWithValue("@VendorRef_ListID", o.VendorRef_ListID)
              SQLText = SQLText & ",VendorRef_ListID=@VendorRef_ListID"
            End If
            ' VendorRef_FullName is bound as plain text. Nothing here checks that it agrees with
            ' VendorRef_ListID.
            If o.VendorRef_FullName <> "" Then
              .Parameters.AddWithValue("@VendorRef_FullName", o.VendorRef_FullName)
              SQLText = SQLText & ",VendorRef_FullName=@VendorRef_FullName"
            End If
            ' The AP account reference follows the same rule as the vendor reference: each half is
            ' written only when it is non-empty.
            If o.APAccountRef_ListID <> "" Then
              .Parameters.AddWithValue("@APAccountRef_ListID", o.APAccountRef_ListID)
              SQLText = SQLText & ",APAccountRef_ListID=@APAccountRef_ListID"
            End If
            If o.APAccountRef_FullName <> "" Then
              .Parameters.AddWithValue("@APAccountRef_FullName", o.APAccountRef_FullName)
              SQLText = SQLText & ",APAccountRef_FullName=@APAccountRef_FullName"
            End If
            If o.IsTaxIncluded <> "" Then
              ' Convert.ToBoolean on a string accepts only "True" or "False", ignoring case and
              ' surrounding spaces. Any other text throws and skips the credit.
              .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(o.IsTaxIncluded))
              ' AddWithValue infers a Bit parameter from the Boolean that Convert.ToBoolean
              ' returns.
              SQLText = SQLText & ",IsTaxIncluded=@IsTaxIncluded"
            End If
            ' The sales tax code reference is two independent text columns, each written only when
            ' present.
            If o.SalesTaxCodeRef_ListID <> "" Then
              .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", o.SalesTaxCodeRef_ListID)
              SQLText = SQLText & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
            End If
            If o.SalesTaxCodeRef_FullName <> "" Then
              .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", o.SalesTaxCodeRef_FullName)
              SQLText = SQLText & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
            End If
            ' TxnDate, like the two timestamps, is parsed with the current culture. The same text
            ' can therefore give a different day on a machine with other regional settings.
            If o.TxnDate <> "" Then
              .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(o.TxnDate))
              SQLText = SQLText & ",TxnDate=@TxnDate"
            End If
            If o.CreditAmount <> "" Then
              ' Convert.ToDecimal uses the invariant culture, so the dot decimal separator in the
              ' source text reads the same on any machine.
              .Parameters.AddWithValue("@CreditAmount", Convert.ToDecimal(o.CreditAmount, Globalization.CultureInfo.InvariantCulture))
              ' Example: "12.50" becomes 12.50, but "12,50" becomes 1250, because the invariant
              ' culture treats the comma as a group separator and Convert.ToDecimal accepts one.
              SQLText = SQLText & ",CreditAmount=@CreditAmount"
            End If
            ' The currency reference halves are written independently, like the other references.
            If o.CurrencyRef_ListID <> "" Then
              .Parameters.AddWithValue("@CurrencyRef_ListID", o.CurrencyRef_ListID)
              SQLText = SQLText & ",CurrencyRef_ListID=@CurrencyRef_ListID"
            End If
            If o.CurrencyRef_FullName <> "" Then
              .Parameters.AddWithValue("@CurrencyRef_FullName", o.CurrencyRef_FullName)
              SQLText = SQLText & ",CurrencyRef_FullName=@CurrencyRef_FullName"
            End If
            ' ExchangeRate and the home-currency amount use the same invariant Decimal parse as
            ' CreditAmount, so all three read the dot as the decimal point.
            If o.ExchangeRate <> "" Then
              .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(o.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
              SQLText = SQLText & ",ExchangeRate=@ExchangeRate"
            End If
            If o.CreditAmountInHomeCurrency <> "" Then
              .Parameters.AddWithValue("@CreditAmountInHomeCurrency", Convert.ToDecimal(o.CreditAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
              SQLText = SQLText & ",CreditAmountInHomeCurrency=@CreditAmountInHomeCurrency"
            End If
            ' RefNumber is bound as text and not parsed, so a value such as "007" reaches the
            ' database with its leading zeros intact.
            If o.RefNumber <> "" Then
              .Parameters.AddWithValue("@RefNumber", o.RefNumber)
              SQLText = SQLText & ",RefNumber=@RefNumber"
            End If
            If o.Memo <> "" Then
              ' The parameter name @FooMemo differs from the column name [Memo]. The insert path
              ' uses the same pair, so the two must be changed together.
              .Parameters.AddWithValue("@FooMemo", o.Memo)
              SQLText = SQLText & ",[Memo]=@FooMemo"
            End If
            ' OpenAmount uses the same invariant Decimal parse. A value that fails the parse
            ' abandons the header write for this credit before anything is sent.
            If o.OpenAmount <> "" Then
              .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(o.OpenAmount, Globalization.CultureInfo.InvariantCulture))
              SQLText = SQLText & ",OpenAmount=@OpenAmount"
            End If
            ' ExternalGUID is bound as a String, not a Guid, so no format check happens before the
            ' write.
            If o.ExternalGUID <> "" Then
              .Parameters.AddWithValue("@ExternalGUID", o.ExternalGUID)
              SQLText = SQLText & ",ExternalGUID=@ExternalGUID"
            End If
            ' LSData is set to an empty string on every update, whatever it held before. The
            ' insert path never writes LSData.
            .Parameters.AddWithValue("@LSData", "")
            SQLText = SQLText & ",LSData=@LSData"
            ' This removes the comma left behind when TimeCreated was empty. Example: with only
            ' EditSequence set, the text is "UPDATE vendorcredit Set
            ' ,EditSequence=@EditSequence,LSData=@LSData", and the Replace turns it into "UPDATE
            ' vendorcredit Set EditSequence=@EditSequence,LSData=@LSData".
            SQLText = SQLText.Replace("UPDATE vendorcredit Set ,", "UPDATE vendorcredit Set ")
            ' UserData is appended after the Replace. Because LSData always comes before it, its
            ' leading comma always follows an assignment. The UserData flag used for the lookup
            ' has no effect here: UserData is written whenever the credit carries it.
            If o.UserData <> "" Then
              .Parameters.AddWithValue("@UserData", o.UserData)
              SQLText = SQLText & ",UserData=@UserData"
            End If
            ' The WHERE clause keys on the same TxnID that the count lookup above used to find the
            ' row.
            .Parameters.AddWithValue("@TxnID", If(o.TxnID, ""))
            ' The WHERE text is appended last, after every assignment, so the statement ends with
            ' the key filter.
            SQLText = SQLText & " WHERE TxnID=@TxnID"
            ' The connection is attached only now, and no Transaction object is set. The header
            ' write runs before, and apart from, the BEGIN TRANSACTION statements issued later for
            ' the child tables.
            .Connection = oConnSQL
            .CommandType = CommandType.Text
            ' Example: with TimeCreated and TxnID set, this gives "UPDATE vendorcredit Set
            ' TimeCreated=@TimeCreated,LSData=@LSData WHERE TxnID=@TxnID".
            .CommandText = SQLText
          End With
          ' The affected-row count that ExecuteNonQuery returns is discarded, so this path never
          ' learns whether any row matched the TxnID.
          commandSQL.ExecuteNonQuery()
          commandSQL.Dispose()
          ' This counts executed statements, not affected rows. An UPDATE that matches no row
          ' still adds one.
          GlobalVariable.gRowsUpdated += 1
        Else
          ' These builders are declared outside the loop and reused, so they must be reset for
          ' each credit.
          SQLFields = ""
          SqlValues = ""
          ' The column list and the value list are appended to this prefix only after every field
          ' has been tested, so the full statement exists only once the With block ends.
          SQLText = "INSERT INTO vendorcredit ( "
          commandSQL = New SqlCommand
          With commandSQL
            .Parameters.Clear()
            ' TxnID is the first column and carries no leading comma. Each later column and value
            ' prepends a comma, so SQLFields and SqlValues stay aligned.
            If o.TxnID <> "" Then
              ' The UPDATE path always binds @TxnID. Here @TxnID is bound only when TxnID is
              ' non-empty, and this block is the one that opens the column list without a comma.
              .Parameters.AddWithValue("@TxnID", o.TxnID)
              SQLFields = SQLFields & "TxnID"
              SqlValues = SqlValues & "@TxnID"
            End If
            If o.TimeCreated <> "" Then
              ' On insert, dates go through the same current-culture parse as on update, so an
              ' unreadable timestamp stops the insert before it runs.
              .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(o.TimeCreated))
              SQLFields = SQLFields & ",TimeCreated"
              SqlValues = SqlValues & ",@TimeCreated"
            End If
            If o.TimeModified <> "" Then
              .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(o.TimeModified))
              SQLFields = SQLFields & ",TimeModified"
              SqlValues = SqlValues & ",@TimeModified"
            End If
            If o.EditSequence <> "" Then
              .Parameters.AddWithValue("@EditSequence", o.EditSequence)
              SQLFields = SQLFields & ",EditSequence"
              SqlValues = SqlValues & ",@EditSequence"
            End If
            If o.TxnNumber <> "" Then
              ' This is the same Int32.Parse as on update. The parse happens while parameters are
              ' being built, so a bad TxnNumber stops the statement before execute and no partial
              ' row is inserted.
              .Parameters.AddWithValue("@TxnNumber", Int32.Parse(o.TxnNumber))
              SQLFields = SQLFields & ",TxnNumber"
              SqlValues = SqlValues & ",@TxnNumber"
            End If
            If o.VendorRef_ListID <> "" Then
              .Parameters.AddWithValue("@VendorRef_ListID", o.VendorRef_ListID)
              SQLFields = SQLFields & ",VendorRef_ListID"
              SqlValues = SqlValues & ",@VendorRef_ListID"
            End If
            If o.VendorRef_FullName <> "" Then
              .Parameters.AddWithValue("@VendorRef_FullName", o.VendorRef_FullName)
              SQLFields = SQLFields & ",VendorRef_FullName"
              SqlValues = SqlValues & ",@VendorRef_FullName"
            End If
            If o.APAccountRef_ListID <> "" Then
              .Parameters.AddWithValue("@APAccountRef_ListID", o.APAccountRef_ListID)
              SQLFields = SQLFields & ",APAccountRef_ListID"
              SqlValues = SqlValues & ",@APAccountRef_ListID"
            End If
            If o.APAccountRef_FullName <> "" Then
              .Parameters.AddWithValue("@APAccountRef_FullName", o.APAccountRef_FullName)
              SQLFields = SQLFields & ",APAccountRef_FullName"
              SqlValues = SqlValues & ",@APAccountRef_FullName"
            End If
            If o.IsTaxIncluded <> "" Then
              ' As on update, Convert.ToBoolean returns a Boolean, which AddWithValue sends as
              ' Bit.
              .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(o.IsTaxIncluded))
              SQLFields = SQLFields & ",IsTaxIncluded"
              SqlValues = SqlValues & ",@IsTaxIncluded"
            End If
            If o.SalesTaxCodeRef_ListID <> "" Then
              .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", o.SalesTaxCodeRef_ListID)
              SQLFields = SQLFields & ",SalesTaxCodeRef_ListID"
              SqlValues = SqlValues & ",@SalesTaxCodeRef_ListID"
            End If
            If o.SalesTaxCodeRef_FullName <> "" Then
              .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", o.SalesTaxCodeRef_FullName)
              SQLFields = SQLFields & ",SalesTaxCodeRef_FullName"
              SqlValues = SqlValues & ",@SalesTaxCodeRef_FullName"
            End If
            If o.TxnDate <> "" Then
              ' TxnDate is parsed with the current culture, exactly as on the update path.
              .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(o.TxnDate))
              SQLFields = SQLFields & ",TxnDate"
              SqlValues = SqlValues & ",@TxnDate"
            End If
            If o.CreditAmount <> "" Then
              ' CreditAmount is parsed with the invariant culture here too, so the same text gives
              ' the same stored number on either path.
              .Parameters.AddWithValue("@CreditAmount", Convert.ToDecimal(o.CreditAmount, Globalization.CultureInfo.InvariantCulture))
              SQLFields = SQLFields & ",CreditAmount"
              SqlValues = SqlValues & ",@CreditAmount"
            End If
            If o.CurrencyRef_ListID <> "" Then
              .Parameters.AddWithValue("@CurrencyRef_ListID", o.CurrencyRef_ListID)
              SQLFields = SQLFields & ",CurrencyRef_ListID"
              SqlValues = SqlValues & ",@CurrencyRef_ListID"
            End If
            If o.CurrencyRef_FullName <> "" Then
              .Parameters.AddWithValue("@CurrencyRef_FullName", o.CurrencyRef_FullName)
              SQLFields = SQLFields & ",CurrencyRef_FullName"
              SqlValues = SqlValues & ",@CurrencyRef_FullName"
            End If
            If o.ExchangeRate <> "" Then
              .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(o.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
              SQLFields = SQLFields & ",ExchangeRate"
              SqlValues = SqlValues & ",@ExchangeRate"
            End If
            If o.CreditAmountInHomeCurrency <> "" Then
              .Parameters.AddWithValue("@CreditAmountInHomeCurrency", Convert.ToDecimal(o.CreditAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
              SQLFields = SQLFields & ",CreditAmountInHomeCurrency"
              SqlValues = SqlValues & ",@CreditAmountInHomeCurrency"
            End If
            If o.RefNumber <> "" Then
              ' RefNumber is inserted as text, with no parsing.
              .Parameters.AddWithValue("@RefNumber", o.RefNumber)
              SQLFields = SQLFields & ",RefNumber"
              SqlValues = SqlValues & ",@RefNumber"
            End If
            If o.Memo <> "" Then
              .Parameters.AddWithValue("@FooMemo", o.Memo)
              ' The bracketed [Memo] column and the @FooMemo parameter are appended together, so
              ' the column list and the value list stay the same length.
              SQLFields = SQLFields & ",[Memo]"
              SqlValues = SqlValues & ",@FooMemo"
            End If
            If o.OpenAmount <> "" Then
              .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(o.OpenAmount, Globalization.CultureInfo.InvariantCulture))
              SQLFields = SQLFields & ",OpenAmount"
              SqlValues = SqlValues & ",@OpenAmount"
            End If
            ' ExternalGUID is inserted as text, exactly as on update.
            If o.ExternalGUID <> "" Then
              .Parameters.AddWithValue("@ExternalGUID", o.ExternalGUID)
              SQLFields = SQLFields & ",ExternalGUID"
              SqlValues = SqlValues & ",@ExternalGUID"
            End If
            ' UserData is inserted under the same non-empty test as on update.
            If o.UserData <> "" Then
              .Parameters.AddWithValue("@UserData", o.UserData)
              SQLFields = SQLFields & ",UserData"
              SqlValues = SqlValues & ",@UserData"
            End If
            ' Example: with only TxnID, TimeCreated and Memo set, this gives "INSERT INTO
            ' vendorcredit ( TxnID,TimeCreated,[Memo] ) VALUES ( @TxnID,@TimeCreated,@FooMemo )".
            SQLText = SQLText & SQLFields & " ) VALUES ( " & SqlValues & " )"
            ' As on update, the connection is attached only after the statement text is complete,
            ' and no Transaction object is set.
            .Connection = oConnSQL
            .CommandType = CommandType.Text
            .CommandText = SQLText
          End With
          ' If the database rejects the row for any reason, the exception goes to the Catch and
          ' the added counter below is not incremented.
          commandSQL.ExecuteNonQuery()
          commandSQL.Dispose()
          ' gRowsAdded moves only after ExecuteNonQuery returns without throwing, so it counts one
          ' per credit whose insert ran.
          GlobalVariable.gRowsAdded += 1
        End If

      Catch ex As Exception
          ' The command may already be disposed if the failure came after its execute. Calling
          ' Dispose again on a SqlCommand has no further effect.
          If commandSQL IsNot Nothing Then commandSQL.Dispose()
        ' One failing credit is logged with its TxnID and the SQL text built so far, and the loop
        ' then moves on to the next credit. SQLText is reset at the top of each iteration, so the
        ' log shows only this credit's statement.
        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & o.TxnID & ". " & SQLText & " " & ex.Message, gMyName, False)
        ' NewError receives only the exception message. The TxnID and the SQL text appear only in
        ' the log entry written just above.
        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
      End Try
    Next

    ' entry my lists
    If gSupportSubTablesPopulate Then

      ' This second pass walks the whole list again, including credits whose header row failed
      ' above. The same holds for the expense, item and group passes that follow.
      For Each apVC As VendorCredit In _vendorCreditList
        ' Children are replaced only when the credit carries at least one. An empty list gets only
        ' the delete, so rows already stored for that credit are removed.
        If apVC.linkedTxnList.Count > 0 Then
          Try
            ' In each child pass, cancellation is checked once per credit, not once per row.
            If gCancel Then
              RaiseEvent CancelEvent()
              Exit Sub
            End If
            ' Existing child rows are deleted before the new ones are inserted, and a transaction
            ' wraps the pair. If an insert fails partway, the delete and the earlier inserts are
            ' rolled back.
            ExecSQLServerTxnText("BEGIN TRANSACTION")
            ' The table name is passed as text and must match the INSERT target below exactly.
            ' Otherwise old rows would be left in place while new ones are added elsewhere.
            DeleteChildRecordFromDB("linkedtxnret", apVC.TxnID)
            ' The status text is raised once per credit that has linked transactions, not once per
            ' row.
            RaiseEvent StatusEvent("Sending to database: LinkedTxn")
            ' Progress restarts for each credit's list. For example, three linked transactions
            ' raise (1,3), (2,3) and (3,3).
            Dim count As Long = 0
            ' perCount is read once, before the loop, and serves as the total for every progress
            ' event raised for this credit.
            Dim perCount As Long = apVC.linkedTxnList.Count
                  ' No existence check is made before each insert. The delete above is the only
                  ' step that clears rows from an earlier write of this credit.
                  For Each a As LinkedTxn In apVC.linkedTxnList
                      count += 1
                      RaiseEvent RecordEvent(count, perCount)
                      ' The builders are reset for each row because they are shared with the
                      ' header pass and with every other child pass.
                      SQLFields = ""
                      SqlValues = ""
                      ' Each linked transaction becomes its own INSERT, so a credit with three
                      ' links sends three statements inside the one transaction.
                      SQLText = "INSERT INTO linkedtxnret ( "
                      commandSQL = New SqlCommand
                      With commandSQL
                          .Parameters.Clear()
                          ' This TxnID is the linked transaction's own value, taken from a.
                          ' apVC.TxnID itself is never written into this row; only a's fields are.
                          If a.TxnID <> "" Then
                              .Parameters.AddWithValue("@TxnID", a.TxnID)
                              SQLFields = SQLFields & "TxnID"
                              SqlValues = SqlValues & "@TxnID"
                          End If
                          ' TxnType and LinkType are bound as text without any check on their
                          ' values.
                          If a.TxnType <> "" Then
                              .Parameters.AddWithValue("@TxnType", a.TxnType)
                              SQLFields = SQLFields & ",TxnType"
                              SqlValues = SqlValues & ",@TxnType"
                          End If
                          If a.TxnDate <> "" Then
                              ' This TxnDate parse depends on the current culture, like the header
                              ' dates. A failure rolls back every linked row written so far for
                              ' this credit.
                              .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(a.TxnDate))
                              SQLFields = SQLFields & ",TxnDate"
                              SqlValues = SqlValues & ",@TxnDate"
                          End If
                          If a.RefNumber <> "" Then
                              .Parameters.AddWithValue("@RefNumber", a.RefNumber)
                              SQLFields = SQLFields & ",RefNumber"
                              SqlValues = SqlValues & ",@RefNumber"
                          End If
                          If a.LinkType <> "" Then
                              .Parameters.AddWithValue("@LinkType", a.LinkType)
                              SQLFields = SQLFields & ",LinkType"
                              SqlValues = SqlValues & ",@LinkType"
                          End If
                          ' Amount is parsed with the invariant culture, so "5.00" is read as five
                          ' with a dot decimal point on any machine.
                          If a.Amount <> "" Then
                              .Parameters.AddWithValue("@Amount", Convert.ToDecimal(a.Amount, Globalization.CultureInfo.InvariantCulture))
                              SQLFields = SQLFields & ",Amount"
                              SqlValues = SqlValues & ",@Amount"
                          End If
                          ' PARENT_IDKEY is written only when the child sets it, so a child
                          ' without it is inserted with the column default.
                          If a.PARENT_IDKEY <> "" Then
                              .Parameters.AddWithValue("@PARENT_IDKEY", a.PARENT_IDKEY)
                              SQLFields = SQLFields & ",PARENT_IDKEY"
                              SqlValues = SqlValues & ",@PARENT_IDKEY"
                          End If
                          ' A SeqNum of -1 means no sequence number is set, and the column is then
                          ' left out. The value is sent as text, and SQL Server converts it to the
                          ' column's type.
                          If a.SeqNum <> -1 Then
                              .Parameters.AddWithValue("@SeqNum", a.SeqNum.ToString)
                              SQLFields = SQLFields & ",SeqNum"
                              SqlValues = SqlValues & ",@SeqNum"
                          End If
                          ' Example: a linked transaction with TxnID, TxnType and Amount set gives
                          ' "INSERT INTO linkedtxnret ( TxnID,TxnType,Amount ) VALUES (
                          ' @TxnID,@TxnType,@Amount )".
                          SQLText = SQLText & SQLFields & " ) VALUES ( " & SqlValues & " )"
                          .Connection = oConnSQL
                          .CommandType = CommandType.Text
                          .CommandText = SQLText
                      End With
                      ' A failing insert jumps straight to the Catch, so the COMMIT below runs
                      ' only when every linked row for this credit has been inserted.
                      commandSQL.ExecuteNonQuery()
                      commandSQL.Dispose()
                  Next
            ' The COMMIT is inside the Try. If it fails, the Catch still issues the rollback and
            ' logs the error.
            ExecSQLServerTxnText("COMMIT TRANSACTION")

          Catch ex As Exception
              If commandSQL IsNot Nothing Then commandSQL.Dispose()
            ' RollbackSQLServerTxn runs for any exception in the Try, including one from BEGIN
            ' TRANSACTION or from the delete, before any insert has run.
            RollbackSQLServerTxn()
            ' A failure stops the remaining children of this credit only. The next credit's
            ' children are still processed.
            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & apVC.TxnID & ". " & SQLText & " " & ex.Message, gMyName, False)
            ' NewError receives only the message. The credit's TxnID appears only in the log entry
            ' above.
            NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
          End Try
        Else
          ' This delete is outside any Try and any transaction here, so an exception from it ends
          ' the method rather than being logged.
          DeleteChildRecordFromDB("linkedtxnret", apVC.TxnID)
        End If
      Next

      ' The expense pass starts only after the linked pass has finished for all credits. A cancel
      ' seen here leaves every linked row already committed.
      For Each apVC As VendorCredit In _vendorCreditList
        If apVC.expenseLineRetList.Count > 0 Then
          Try
            ' As in the linked pass, cancellation is checked before the transaction opens, so no
            ' transaction is left open by this exit.
            If gCancel Then
              RaiseEvent CancelEvent()
              Exit Sub
            End If
            ' The credit's expense lines are cleared by its TxnID before being re-inserted, just
            ' as linked transactions are.
            ExecSQLServerTxnText("BEGIN TRANSACTION")
            ' The table name here must match the expenselineret INSERT target below, or old rows
            ' stay alongside new ones.
            DeleteChildRecordFromDB("expenselineret", apVC.TxnID)
            ' The status text is raised once per credit that has expense lines.
            RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
            Dim count As Long = 0
            ' Example: two expense lines raise RecordEvent(1, 2) and then RecordEvent(2, 2). The
            ' next credit with expense lines starts again at 1.
            Dim perCount As Long = apVC.expenseLineRetList.Count
                  ' Each expense line becomes its own INSERT within this credit's transaction.
                  For Each a As ExpenseLineRet In apVC.expenseLineRetList
                      count += 1
                      RaiseEvent RecordEvent(count, perCount)
                      ' The builders are cleared for each line, so no column from the previous
                      ' line carries over.
                      SQLFields = ""
                      SqlValues = ""
                      SQLText = "INSERT INTO expenselineret ( "
                      commandSQL = New SqlCommand
                      With commandSQL
                          .Parameters.Clear()
                          ' TxnLineID is the line's own ID, taken from a, and is written only when
                          ' non-empty.
                          If a.TxnLineID <> "" Then
                              .Parameters.AddWithValue("@TxnLineID", a.TxnLineID)
                              SQLFields = SQLFields & "TxnLineID"
                              SqlValues = SqlValues & "@TxnLineID"
                          End If
                          ' The account reference halves are written independently, each only when
                          ' present.
                          If a.AccountRef_ListID <> "" Then
                              .Parameters.AddWithValue("@AccountRef_ListID", a.AccountRef_ListID)
                              SQLFields = SQLFields & ",AccountRef_ListID"
                              SqlValues = SqlValues & ",@AccountRef_ListID"
                          End If
                          If a.AccountRef_FullName <> "" Then
                              .Parameters.AddWithValue("@AccountRef_FullName", a.AccountRef_FullName)
                              SQLFields = SQLFields & ",AccountRef_FullName"
                              SqlValues = SqlValues & ",@AccountRef_FullName"
                          End If
                          If a.Amount <> "" Then
                              ' The expense Amount is parsed with the invariant culture. A value
                              ' that fails the parse rolls back the whole expense set for this
                              ' credit.
                              .Parameters.AddWithValue("@Amount", Convert.ToDecimal(a.Amount, Globalization.CultureInfo.InvariantCulture))
                              SQLFields = SQLFields & ",Amount"
                              SqlValues = SqlValues & ",@Amount"
                          End If
                          If a.Memo <> "" Then
                              ' The @FooMemo parameter maps to the bracketed [Memo] column, the
                              ' same pairing used for the header row.
                              .Parameters.AddWithValue("@FooMemo", a.Memo)
                              SQLFields = SQLFields & ",[Memo]"
                              SqlValues = SqlValues & ",@FooMemo"
                          End If
                          ' The customer and class references are bound as text, with no lookup
                          ' against other tables.
                          If a.CustomerRef_ListID <> "" Then
                              .Parameters.AddWithValue("@CustomerRef_ListID", a.CustomerRef_ListID)
                              SQLFields = SQLFields & ",CustomerRef_ListID"
                              SqlValues = SqlValues & ",@CustomerRef_ListID"
                          End If
                          If a.CustomerRef_FullName <> "" Then
                              .Parameters.AddWithValue("@CustomerRef_FullName", a.CustomerRef_FullName)
                              SQLFields = SQLFields & ",CustomerRef_FullName"
                              SqlValues = SqlValues & ",@CustomerRef_FullName"
                          End If
                          If a.ClassRef_ListID <> "" Then
                              .Parameters.AddWithValue("@ClassRef_ListID", a.ClassRef_ListID)
                              SQLFields = SQLFields & ",ClassRef_ListID"
                              SqlValues = SqlValues & ",@ClassRef_ListID"
                          End If
                          If a.ClassRef_FullName <> "" Then
                              .Parameters.AddWithValue("@ClassRef_FullName", a.ClassRef_FullName)
                              SQLFields = SQLFields & ",ClassRef_FullName"
                              SqlValues = SqlValues & ",@ClassRef_FullName"
                          End If
                          ' The sales tax code reference on the line is independent of the one on
                          ' the header. Either can be written without the other.
                          If a.SalesTaxCodeRef_ListID <> "" Then
                              .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", a.SalesTaxCodeRef_ListID)
                              SQLFields = SQLFields & ",SalesTaxCodeRef_ListID"
                              SqlValues = SqlValues & ",@SalesTaxCodeRef_ListID"
                          End If
                          If a.SalesTaxCodeRef_FullName <> "" Then
                              .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", a.SalesTaxCodeRef_FullName)
                              SQLFields = SQLFields & ",SalesTaxCodeRef_FullName"
                              SqlValues = SqlValues & ",@SalesTaxCodeRef_FullName"
                          End If
                          ' BillableStatus is bound as text, with no check on its value.
                          If a.BillableStatus <> "" Then
                              .Parameters.AddWithValue("@BillableStatus", a.BillableStatus)
                              SQLFields = SQLFields & ",BillableStatus"
                              SqlValues = SqlValues & ",@BillableStatus"
                          End If
                          ' The sales rep reference halves are written only when present, like
                          ' every other reference.
                          If a.SalesRepRef_ListID <> "" Then
                              .Parameters.AddWithValue("@SalesRepRef_ListID", a.SalesRepRef_ListID)
                              SQLFields = SQLFields & ",SalesRepRef_ListID"
                              SqlValues = SqlValues & ",@SalesRepRef_ListID"
                          End If
                          If a.SalesRepRef_FullName <> "" Then
                              .Parameters.AddWithValue("@SalesRepRef_FullName", a.SalesRepRef_FullName)
                              SQLFields = SQLFields & ",SalesRepRef_FullName"
                              SqlValues = SqlValues & ",@SalesRepRef_FullName"
                          End If
                          ' The fifteen custom fields are bound as text, in order from
                          ' CustomField1 to CustomField15. Each is tested on its own, so gaps such
                          ' as fields 1 and 4 alone are allowed.
                          If a.CustomField1 <> "" Then
                              .Parameters.AddWithValue("@CustomField1", a.CustomField1)
                              SQLFields = SQLFields & ",CustomField1"
                              SqlValues = SqlValues & ",@CustomField1"
                          End If
                          If a.CustomField2 <> "" Then
                              .Parameters.AddWithValue("@CustomField2", a.CustomField2)
                              SQLFields = SQLFields & ",CustomField2"
                              SqlValues = SqlValues & ",@CustomField2"
                          End If
                          If a.CustomField3 <> "" Then
                              .Parameters.AddWithValue("@CustomField3", a.CustomField3)
                              SQLFields = SQLFields & ",CustomField3"
                              SqlValues = SqlValues & ",@CustomField3"
                          End If
                          If a.CustomField4 <> "" Then
                              .Parameters.AddWithValue("@CustomField4", a.CustomField4)
                              SQLFields = SQLFields & ",CustomField4"
                              SqlValues = SqlValues & ",@CustomField4"
                          End If
                          If a.CustomField5 <> "" Then
                              .Parameters.AddWithValue("@CustomField5", a.CustomField5)
                              SQLFields = SQLFields & ",CustomField5"
                              SqlValues = SqlValues & ",@CustomField5"
                          End If
                          If a.CustomField6 <> "" Then
                              .Parameters.AddWithValue("@CustomField6", a.CustomField6)
                              SQLFields = SQLFields & ",CustomField6"
                              SqlValues = SqlValues & ",@CustomField6"
                          End If
                          If a.CustomField7 <> "" Then
                              .Parameters.AddWithValue("@CustomField7", a.CustomField7)
                              SQLFields = SQLFields & ",CustomField7"
                              SqlValues = SqlValues & ",@CustomField7"
                          End If
                          If a.CustomField8 <> "" Then
                              .Parameters.AddWithValue("@CustomField8", a.CustomField8)
                              SQLFields = SQLFields & ",CustomField8"
                              SqlValues = SqlValues & ",@CustomField8"
                          End If
                          If a.CustomField9 <> "" Then
                              .Parameters.AddWithValue("@CustomField9", a.CustomField9)
                              SQLFields = SQLFields & ",CustomField9"
                              SqlValues = SqlValues & ",@CustomField9"
                          End If
                          If a.CustomField10 <> "" Then
                              .Parameters.AddWithValue("@CustomField10", a.CustomField10)
                              SQLFields = SQLFields & ",CustomField10"
                              SqlValues = SqlValues & ",@CustomField10"
                          End If
                          If a.CustomField11 <> "" Then
                              .Parameters.AddWithValue("@CustomField11", a.CustomField11)
                              SQLFields = SQLFields & ",CustomField11"
                              SqlValues = SqlValues & ",@CustomField11"
                          End If
                          If a.CustomField12 <> "" Then
                              .Parameters.AddWithValue("@CustomField12", a.CustomField12)
                              SQLFields = SQLFields & ",CustomField12"
                              SqlValues = SqlValues & ",@CustomField12"
                          End If
                          If a.CustomField13 <> "" Then
                              .Parameters.AddWithValue("@CustomField13", a.CustomField13)
                              SQLFields = SQLFields & ",CustomField13"
                              SqlValues = SqlValues & ",@CustomField13"
                          End If
                          If a.CustomField14 <> "" Then
                              .Parameters.AddWithValue("@CustomField14", a.CustomField14)
                              SQLFields = SQLFields & ",CustomField14"
                              SqlValues = SqlValues & ",@CustomField14"
                          End If
                          If a.CustomField15 <> "" Then
                              .Parameters.AddWithValue("@CustomField15", a.CustomField15)
                              SQLFields = SQLFields & ",CustomField15"
                              SqlValues = SqlValues & ",@CustomField15"
                          End If
                          ' PARENT_IDKEY comes from the expense line itself, not from apVC.TxnID.
                          If a.PARENT_IDKEY <> "" Then
                              .Parameters.AddWithValue("@PARENT_IDKEY", a.PARENT_IDKEY)
                              SQLFields = SQLFields & ",PARENT_IDKEY"
                              SqlValues = SqlValues & ",@PARENT_IDKEY"
                          End If
                          ' The same -1 sentinel as for linked transactions leaves SeqNum out of
                          ' the insert.
                          If a.SeqNum <> -1 Then
                              .Parameters.AddWithValue("@SeqNum", a.SeqNum.ToString)
                              SQLFields = SQLFields & ",SeqNum"
                              SqlValues = SqlValues & ",@SeqNum"
                          End If
                          ' Example: a line with TxnLineID, Amount and CustomField3 set gives
                          ' "INSERT INTO expenselineret ( TxnLineID,Amount,CustomField3 ) VALUES (
                          ' @TxnLineID,@Amount,@CustomField3 )".
                          SQLText = SQLText & SQLFields & " ) VALUES ( " & SqlValues & " )"
                          .Connection = oConnSQL
                          .CommandType = CommandType.Text
                          .CommandText = SQLText
                      End With
                      ' A failure on any expense line skips the rest of this credit's lines and
                      ' goes to the Catch.
                      commandSQL.ExecuteNonQuery()
                      commandSQL.Dispose()
                  Next
            ' One COMMIT covers the delete and every expense line inserted for this credit.
            ExecSQLServerTxnText("COMMIT TRANSACTION")

          Catch ex As Exception
              If commandSQL IsNot Nothing Then commandSQL.Dispose()
            RollbackSQLServerTxn()
            ' As with linked transactions, the expense lines deleted for this credit are
            ' restored when a later insert fails.
            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & apVC.TxnID & ". " & SQLText & " " & ex.Message, gMyName, False)
            ' As elsewhere, NewError receives only the message, and the TxnID appears only in the
            ' log entry.
            NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
          End Try
        Else
          ' A credit with no expense lines gets only this delete, which runs outside the Try and
          ' outside any transaction.
          DeleteChildRecordFromDB("expenselineret", apVC.TxnID)
        End If
      Next

      ' The direct item pass runs after the expense pass has finished for all credits.
      For Each apVC As VendorCredit In _vendorCreditList
        If apVC.itemLineRetList.Count > 0 Then
          Try
            ' The cancel check comes before the transaction opens, as in the other passes.
            If gCancel Then
              RaiseEvent CancelEvent()
              Exit Sub
            End If
            ' This pass clears only the credit's direct item lines by TxnID. Item lines belonging
            ' to groups are cleared later, per group line.
            ExecSQLServerTxnText("BEGIN TRANSACTION")
            ' Only the credit's TxnID is used to clear here. Nested group item lines, which share
            ' itemlineret, are cleared by their group's TxnLineID in the next pass.
            DeleteChildRecordFromDB("itemlineret", apVC.TxnID)
            ' The status text is raised once per credit that has direct item lines.
            RaiseEvent StatusEvent("Sending to database: ItemLineRet")
            Dim count As Long = 0
            ' perCount counts direct item lines only. Lines nested in groups are not included.
            Dim perCount As Long = apVC.itemLineRetList.Count
            ' Each direct item line becomes its own INSERT into itemlineret.
            For Each li As ItemLineRet In apVC.itemLineRetList
              count += 1
              RaiseEvent RecordEvent(count, perCount)
              SQLFields = ""
              SqlValues = ""
              SQLText = "INSERT INTO itemlineret ( "
              commandSQL = New SqlCommand
              With commandSQL
                .Parameters.Clear()
                ' TxnLineID is the item line's own ID, written only when present.
                If li.TxnLineID <> "" Then
                  .Parameters.AddWithValue("@TxnLineID", li.TxnLineID)
                  SQLFields = SQLFields & "TxnLineID"
                  SqlValues = SqlValues & "@TxnLineID"
                End If
                ' The item reference halves are written independently.
                If li.ItemRef_ListID <> "" Then
                  .Parameters.AddWithValue("@ItemRef_ListID", li.ItemRef_ListID)
                  SQLFields = SQLFields & ",ItemRef_ListID"
                  SqlValues = SqlValues & ",@ItemRef_ListID"
                End If
                If li.ItemRef_FullName <> "" Then
                  .Parameters.AddWithValue("@ItemRef_FullName", li.ItemRef_FullName)
                  SQLFields = SQLFields & ",ItemRef_FullName"
                  SqlValues = SqlValues & ",@ItemRef_FullName"
                End If
                If li.SalesRepRef_ListID <> "" Then
                  .Parameters.AddWithValue("@SalesRepRef_ListID", li.SalesRepRef_ListID)
                  SQLFields = SQLFields & ",SalesRepRef_ListID"
                  SqlValues = SqlValues & ",@SalesRepRef_ListID"
                End If
                If li.SalesRepRef_FullName <> "" Then
                  .Parameters.AddWithValue("@SalesRepRef_FullName", li.SalesRepRef_FullName)
                  SQLFields = SQLFields & ",SalesRepRef_FullName"
                  SqlValues = SqlValues & ",@SalesRepRef_FullName"
                End If
                ' The inventory site and site location references are four independent text
                ' columns, each written only when non-empty.
                If li.InvSiteRef_ListID <> "" Then
                  .Parameters.AddWithValue("@InvSiteRef_ListID", li.InvSiteRef_ListID)
                  SQLFields = SQLFields & ",InvSiteRef_ListID"
                  SqlValues = SqlValues & ",@InvSiteRef_ListID"
                End If
                If li.InvSiteRef_FullName <> "" Then
                  .Parameters.AddWithValue("@InvSiteRef_FullName", li.InvSiteRef_FullName)
                  SQLFields = SQLFields & ",InvSiteRef_FullName"
                  SqlValues = SqlValues & ",@InvSiteRef_FullName"
                End If
                If li.InvSiteLocRef_ListID <> "" Then
                  .Parameters.AddWithValue("@InvSiteLocRef_ListID", li.InvSiteLocRef_ListID)
                  SQLFields = SQLFields & ",InvSiteLocRef_ListID"
                  SqlValues = SqlValues & ",@InvSiteLocRef_ListID"
                End If
                If li.InvSiteLocRef_FullName <> "" Then
                  .Parameters.AddWithValue("@InvSiteLocRef_FullName", li.InvSiteLocRef_FullName)
                  SQLFields = SQLFields & ",InvSiteLocRef_FullName"
                  SqlValues = SqlValues & ",@InvSiteLocRef_FullName"
                End If
                ' SerialNumber and LotNumber are separate text columns. Either, both or neither
                ' may be written.
                If li.SerialNumber <> "" Then
                  .Parameters.AddWithValue("@SerialNumber", li.SerialNumber)
                  SQLFields = SQLFields & ",SerialNumber"
                  SqlValues = SqlValues & ",@SerialNumber"
                End If
                If li.LotNumber <> "" Then
                  .Parameters.AddWithValue("@LotNumber", li.LotNumber)
                  SQLFields = SQLFields & ",LotNumber"
                  SqlValues = SqlValues & ",@LotNumber"
                End If
                If li.Desc <> "" Then
                  ' DESC is a reserved word in T-SQL, so the column has to be bracketed. The
                  ' parameter is named @FooDesc to match.
                  .Parameters.AddWithValue("@FooDesc", li.Desc)
                  SQLFields = SQLFields & ",[Desc]"
                  SqlValues = SqlValues & ",@FooDesc"
                End If
                ' Example: "2.5" becomes 2.5, but "1E3" throws, because Convert.ToDecimal's
                ' default number style does not allow an exponent.
                If li.Quantity <> "" Then
                  .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(li.Quantity, Globalization.CultureInfo.InvariantCulture))
                  SQLFields = SQLFields & ",Quantity"
                  SqlValues = SqlValues & ",@Quantity"
                End If
                If li.UnitOfMeasure <> "" Then
                  .Parameters.AddWithValue("@UnitOfMeasure", li.UnitOfMeasure)
                  SQLFields = SQLFields & ",UnitOfMeasure"
                  SqlValues = SqlValues & ",@UnitOfMeasure"
                End If
                ' Cost and Amount are parsed independently. Nothing here checks that Amount equals
                ' Quantity times Cost.
                If li.Cost <> "" Then
                  .Parameters.AddWithValue("@Cost", Convert.ToDecimal(li.Cost, Globalization.CultureInfo.InvariantCulture))
                  SQLFields = SQLFields & ",Cost"
                  SqlValues = SqlValues & ",@Cost"
                End If
                If li.Amount <> "" Then
                  .Parameters.AddWithValue("@Amount", Convert.ToDecimal(li.Amount, Globalization.CultureInfo.InvariantCulture))
                  SQLFields = SQLFields & ",Amount"
                  SqlValues = SqlValues & ",@Amount"
                End If
                ' The customer reference halves are bound as text, each only when present.
                If li.CustomerRef_ListID <> "" Then
                  .Parameters.AddWithValue("@CustomerRef_ListID", li.CustomerRef_ListID)
                  SQLFields = SQLFields & ",CustomerRef_ListID"
                  SqlValues = SqlValues & ",@CustomerRef_ListID"
                End If
                If li.CustomerRef_FullName <> "" Then
                  .Parameters.AddWithValue("@CustomerRef_FullName", li.CustomerRef_FullName)
                  SQLFields = SQLFields & ",CustomerRef_FullName"
                  SqlValues = SqlValues & ",@CustomerRef_FullName"
                End If
                If li.ClassRef_ListID <> "" Then
                  .Parameters.AddWithValue("@ClassRef_ListID", li.ClassRef_ListID)
                  SQLFields = SQLFields & ",ClassRef_ListID"
                  SqlValues = SqlValues & ",@ClassRef_ListID"
                End If
                If li.ClassRef_FullName <> "" Then
                  .Parameters.AddWithValue("@ClassRef_FullName", li.ClassRef_FullName)
                  SQLFields = SQLFields & ",ClassRef_FullName"
                  SqlValues = SqlValues & ",@ClassRef_FullName"
                End If
                If li.SalesTaxCodeRef_ListID <> "" Then
                  .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", li.SalesTaxCodeRef_ListID)
                  SQLFields = SQLFields & ",SalesTaxCodeRef_ListID"
                  SqlValues = SqlValues & ",@SalesTaxCodeRef_ListID"
                End If
                If li.SalesTaxCodeRef_FullName <> "" Then
                  .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", li.SalesTaxCodeRef_FullName)
                  SQLFields = SQLFields & ",SalesTaxCodeRef_FullName"
                  SqlValues = SqlValues & ",@SalesTaxCodeRef_FullName"
                End If
                ' BillableStatus is bound as text, as on expense lines.
                If li.BillableStatus <> "" Then
                  .Parameters.AddWithValue("@BillableStatus", li.BillableStatus)
                  SQLFields = SQLFields & ",BillableStatus"
                  SqlValues = SqlValues & ",@BillableStatus"
                End If
                ' LinkedTxnID and LinkedTxnLineID are optional text columns, written separately.
                If li.LinkedTxnID <> "" Then
                  .Parameters.AddWithValue("@LinkedTxnID", li.LinkedTxnID)
                  SQLFields = SQLFields & ",LinkedTxnID"
                  SqlValues = SqlValues & ",@LinkedTxnID"
                End If
                If li.LinkedTxnLineID <> "" Then
                  .Parameters.AddWithValue("@LinkedTxnLineID", li.LinkedTxnLineID)
                  SQLFields = SQLFields & ",LinkedTxnLineID"
                  SqlValues = SqlValues & ",@LinkedTxnLineID"
                End If
                ' The custom fields are bound as text, each under its own non-empty test, as on
                ' expense lines.
                If li.CustomField1 <> "" Then
                  .Parameters.AddWithValue("@CustomField1", li.CustomField1)
                  SQLFields = SQLFields & ",CustomField1"
                  SqlValues = SqlValues & ",@CustomField1"
                End If
                If li.CustomField2 <> "" Then
                  .Parameters.AddWithValue("@CustomField2", li.CustomField2)
                  SQLFields = SQLFields & ",CustomField2"
                  SqlValues = SqlValues & ",@CustomField2"
                End If
                If li.CustomField3 <> "" Then
                  .Parameters.AddWithValue("@CustomField3", li.CustomField3)
                  SQLFields = SQLFields & ",CustomField3"
                  SqlValues = SqlValues & ",@CustomField3"
                End If
                If li.CustomField4 <> "" Then
                  .Parameters.AddWithValue("@CustomField4", li.CustomField4)
                  SQLFields = SQLFields & ",CustomField4"
                  SqlValues = SqlValues & ",@CustomField4"
                End If
                If li.CustomField5 <> "" Then
                  .Parameters.AddWithValue("@CustomField5", li.CustomField5)
                  SQLFields = SQLFields & ",CustomField5"
                  SqlValues = SqlValues & ",@CustomField5"
                End If
                If li.CustomField6 <> "" Then
                  .Parameters.AddWithValue("@CustomField6", li.CustomField6)
                  SQLFields = SQLFields & ",CustomField6"
                  SqlValues = SqlValues & ",@CustomField6"
                End If
                If li.CustomField7 <> "" Then
                  .Parameters.AddWithValue("@CustomField7", li.CustomField7)
                  SQLFields = SQLFields & ",CustomField7"
                  SqlValues = SqlValues & ",@CustomField7"
                End If
                If li.CustomField8 <> "" Then
                  .Parameters.AddWithValue("@CustomField8", li.CustomField8)
                  SQLFields = SQLFields & ",CustomField8"
                  SqlValues = SqlValues & ",@CustomField8"
                End If
                If li.CustomField9 <> "" Then
                  .Parameters.AddWithValue("@CustomField9", li.CustomField9)
                  SQLFields = SQLFields & ",CustomField9"
                  SqlValues = SqlValues & ",@CustomField9"
                End If
                If li.CustomField10 <> "" Then
                  .Parameters.AddWithValue("@CustomField10", li.CustomField10)
                  SQLFields = SQLFields & ",CustomField10"
                  SqlValues = SqlValues & ",@CustomField10"
                End If
                If li.CustomField11 <> "" Then
                  .Parameters.AddWithValue("@CustomField11", li.CustomField11)
                  SQLFields = SQLFields & ",CustomField11"
                  SqlValues = SqlValues & ",@CustomField11"
                End If
                If li.CustomField12 <> "" Then
                  .Parameters.AddWithValue("@CustomField12", li.CustomField12)
                  SQLFields = SQLFields & ",CustomField12"
                  SqlValues = SqlValues & ",@CustomField12"
                End If
                If li.CustomField13 <> "" Then
                  .Parameters.AddWithValue("@CustomField13", li.CustomField13)
                  SQLFields = SQLFields & ",CustomField13"
                  SqlValues = SqlValues & ",@CustomField13"
                End If
                If li.CustomField14 <> "" Then
                  .Parameters.AddWithValue("@CustomField14", li.CustomField14)
                  SQLFields = SQLFields & ",CustomField14"
                  SqlValues = SqlValues & ",@CustomField14"
                End If
                If li.CustomField15 <> "" Then
                  .Parameters.AddWithValue("@CustomField15", li.CustomField15)
                  SQLFields = SQLFields & ",CustomField15"
                  SqlValues = SqlValues & ",@CustomField15"
                End If
                ' PARENT_IDKEY is taken from the item line itself.
                If li.PARENT_IDKEY <> "" Then
                  .Parameters.AddWithValue("@PARENT_IDKEY", li.PARENT_IDKEY)
                  SQLFields = SQLFields & ",PARENT_IDKEY"
                  SqlValues = SqlValues & ",@PARENT_IDKEY"
                End If
                ' GroupPARENT_IDKEY is written only when non-empty, so direct item lines usually
                ' leave it at the column default.
                If li.GroupPARENT_IDKEY <> "" Then
                  .Parameters.AddWithValue("@GroupPARENT_IDKEY", li.GroupPARENT_IDKEY)
                  SQLFields = SQLFields & ",GroupPARENT_IDKEY"
                  SqlValues = SqlValues & ",@GroupPARENT_IDKEY"
                End If
                ' A SeqNum of -1 leaves the column out. Any other value, including 0, is sent as
                ' its text form.
                If li.SeqNum <> -1 Then
                  .Parameters.AddWithValue("@SeqNum", li.SeqNum.ToString)
                  SQLFields = SQLFields & ",SeqNum"
                  SqlValues = SqlValues & ",@SeqNum"
                End If
                ' Example: a line with TxnLineID, ItemRef_ListID and Quantity gives "INSERT INTO
                ' itemlineret ( TxnLineID,ItemRef_ListID,Quantity ) VALUES (
                ' @TxnLineID,@ItemRef_ListID,@Quantity )".
                SQLText = SQLText & SQLFields & " ) VALUES ( " & SqlValues & " )"
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = SQLText
              End With
              ' A failing insert sends control to the Catch, which skips this credit's remaining
              ' direct lines.
              commandSQL.ExecuteNonQuery()
              commandSQL.Dispose()
            Next
            ' One COMMIT covers the delete and every direct item line inserted for this credit.
            ExecSQLServerTxnText("COMMIT TRANSACTION")

          Catch ex As Exception
              If commandSQL IsNot Nothing Then commandSQL.Dispose()
            RollbackSQLServerTxn()
            ' The logged SQLText is the direct item insert that failed, or the INSERT prefix if
            ' the failure came during parameter building.
            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & apVC.TxnID & ". " & SQLText & " " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
          End Try
        Else
          ' A credit with no direct item lines gets only this delete, outside any Try and any
          ' transaction.
          DeleteChildRecordFromDB("itemlineret", apVC.TxnID)
        End If
      Next

      ' This pass runs after the direct item pass has finished for all credits, so nested group
      ' item lines reach itemlineret after the direct lines of every credit.
      For Each apVC As VendorCredit In _vendorCreditList
        If apVC.itemGroupLineRetList.Count > 0 Then
          Try
            ' Cancellation is checked once per credit, before its transaction opens.
            If gCancel Then
              RaiseEvent CancelEvent()
              Exit Sub
            End If
            ' Group lines for the credit are cleared by its TxnID before each group line is
            ' re-inserted below.
            ExecSQLServerTxnText("BEGIN TRANSACTION")
            ' Only itemgrouplineret is cleared by TxnID here. The nested lines in itemlineret are
            ' cleared later, one group at a time.
            DeleteChildRecordFromDB("itemgrouplineret", apVC.TxnID)
            RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
            Dim count As Long = 0
            Dim perCount As Long = apVC.itemGroupLineRetList.Count
            ' Each group line is inserted, and then its own nested item lines are handled, before
            ' the next group line starts.
            For Each ig As ItemGroupLineRet In apVC.itemGroupLineRetList
              count += 1
              ' Progress in this pass counts group lines only. The item lines nested in each group
              ' do not advance it.
              RaiseEvent RecordEvent(count, perCount)
              SQLFields = ""
              SqlValues = ""
              SQLText = "INSERT INTO itemgrouplineret ( "
              commandSQL = New SqlCommand
              With commandSQL
                .Parameters.Clear()
                ' The group line's TxnLineID is also the key used below to clear its nested item
                ' lines.
                If ig.TxnLineID <> "" Then
                  .Parameters.AddWithValue("@TxnLineID", ig.TxnLineID)
                  SQLFields = SQLFields & "TxnLineID"
                  SqlValues = SqlValues & "@TxnLineID"
                End If
                If ig.ItemRef_ListID <> "" Then
                  .Parameters.AddWithValue("@ItemRef_ListID", ig.ItemRef_ListID)
                  SQLFields = SQLFields & ",ItemRef_ListID"
                  SqlValues = SqlValues & ",@ItemRef_ListID"
                End If
                If ig.ItemRef_FullName <> "" Then
                  .Parameters.AddWithValue("@ItemRef_FullName", ig.ItemRef_FullName)
                  SQLFields = SQLFields & ",ItemRef_FullName"
                  SqlValues = SqlValues & ",@ItemRef_FullName"
                End If
                ' The item group reference halves are written independently, each only when
                ' present.
                If ig.ItemGroupRef_ListID <> "" Then
                  .Parameters.AddWithValue("@ItemGroupRef_ListID", ig.ItemGroupRef_ListID)
                  SQLFields = SQLFields & ",ItemGroupRef_ListID"
                  SqlValues = SqlValues & ",@ItemGroupRef_ListID"
                End If
                If ig.ItemGroupRef_FullName <> "" Then
                  .Parameters.AddWithValue("@ItemGroupRef_FullName", ig.ItemGroupRef_FullName)
                  SQLFields = SQLFields & ",ItemGroupRef_FullName"
                  SqlValues = SqlValues & ",@ItemGroupRef_FullName"
                End If

                ' The group's Desc uses the same bracketed [Desc] column and @FooDesc parameter as
                ' the item lines.
                If ig.Desc <> "" Then
                  .Parameters.AddWithValue("@FooDesc", ig.Desc)
                  SQLFields = SQLFields & ",[Desc]"
                  SqlValues = SqlValues & ",@FooDesc"
                End If
                ' Quantity on the group line is parsed with the invariant culture, like item
                ' quantities.
                If ig.Quantity <> "" Then
                  .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ig.Quantity, Globalization.CultureInfo.InvariantCulture))
                  SQLFields = SQLFields & ",Quantity"
                  SqlValues = SqlValues & ",@Quantity"
                End If
                If ig.UnitOfMeasure <> "" Then
                  .Parameters.AddWithValue("@UnitOfMeasure", ig.UnitOfMeasure)
                  SQLFields = SQLFields & ",UnitOfMeasure"
                  SqlValues = SqlValues & ",@UnitOfMeasure"
                End If
                ' TotalAmount is read from the group line as given. It is not computed from the
                ' nested item lines.
                If ig.TotalAmount <> "" Then
                  .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(ig.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                  SQLFields = SQLFields & ",TotalAmount"
                  SqlValues = SqlValues & ",@TotalAmount"
                End If
                ' The group line's custom fields are bound as text, each under its own non-empty
                ' test.
                If ig.CustomField1 <> "" Then
                  .Parameters.AddWithValue("@CustomField1", ig.CustomField1)
                  SQLFields = SQLFields & ",CustomField1"
                  SqlValues = SqlValues & ",@CustomField1"
                End If
                If ig.CustomField2 <> "" Then
                  .Parameters.AddWithValue("@CustomField2", ig.CustomField2)
                  SQLFields = SQLFields & ",CustomField2"
                  SqlValues = SqlValues & ",@CustomField2"
                End If
                If ig.CustomField3 <> "" Then
                  .Parameters.AddWithValue("@CustomField3", ig.CustomField3)
                  SQLFields = SQLFields & ",CustomField3"
                  SqlValues = SqlValues & ",@CustomField3"
                End If
                If ig.CustomField4 <> "" Then
                  .Parameters.AddWithValue("@CustomField4", ig.CustomField4)
                  SQLFields = SQLFields & ",CustomField4"
                  SqlValues = SqlValues & ",@CustomField4"
                End If
                If ig.CustomField5 <> "" Then
                  .Parameters.AddWithValue("@CustomField5", ig.CustomField5)
                  SQLFields = SQLFields & ",CustomField5"
                  SqlValues = SqlValues & ",@CustomField5"
                End If
                If ig.CustomField6 <> "" Then
                  .Parameters.AddWithValue("@CustomField6", ig.CustomField6)
                  SQLFields = SQLFields & ",CustomField6"
                  SqlValues = SqlValues & ",@CustomField6"
                End If
                If ig.CustomField7 <> "" Then
                  .Parameters.AddWithValue("@CustomField7", ig.CustomField7)
                  SQLFields = SQLFields & ",CustomField7"
                  SqlValues = SqlValues & ",@CustomField7"
                End If
                If ig.CustomField8 <> "" Then
                  .Parameters.AddWithValue("@CustomField8", ig.CustomField8)
                  SQLFields = SQLFields & ",CustomField8"
                  SqlValues = SqlValues & ",@CustomField8"
                End If
                If ig.CustomField9 <> "" Then
                  .Parameters.AddWithValue("@CustomField9", ig.CustomField9)
                  SQLFields = SQLFields & ",CustomField9"
                  SqlValues = SqlValues & ",@CustomField9"
                End If
                If ig.CustomField10 <> "" Then
                  .Parameters.AddWithValue("@CustomField10", ig.CustomField10)
                  SQLFields = SQLFields & ",CustomField10"
                  SqlValues = SqlValues & ",@CustomField10"
                End If
                If ig.CustomField11 <> "" Then
                  .Parameters.AddWithValue("@CustomField11", ig.CustomField11)
                  SQLFields = SQLFields & ",CustomField11"
                  SqlValues = SqlValues & ",@CustomField11"
                End If
                If ig.CustomField12 <> "" Then
                  .Parameters.AddWithValue("@CustomField12", ig.CustomField12)
                  SQLFields = SQLFields & ",CustomField12"
                  SqlValues = SqlValues & ",@CustomField12"
                End If
                If ig.CustomField13 <> "" Then
                  .Parameters.AddWithValue("@CustomField13", ig.CustomField13)
                  SQLFields = SQLFields & ",CustomField13"
                  SqlValues = SqlValues & ",@CustomField13"
                End If
                If ig.CustomField14 <> "" Then
                  .Parameters.AddWithValue("@CustomField14", ig.CustomField14)
                  SQLFields = SQLFields & ",CustomField14"
                  SqlValues = SqlValues & ",@CustomField14"
                End If
                If ig.CustomField15 <> "" Then
                  .Parameters.AddWithValue("@CustomField15", ig.CustomField15)
                  SQLFields = SQLFields & ",CustomField15"
                  SqlValues = SqlValues & ",@CustomField15"
                End If
                ' PARENT_IDKEY is taken from the group line itself.
                If ig.PARENT_IDKEY <> "" Then
                  .Parameters.AddWithValue("@PARENT_IDKEY", ig.PARENT_IDKEY)
                  SQLFields = SQLFields & ",PARENT_IDKEY"
                  SqlValues = SqlValues & ",@PARENT_IDKEY"
                End If
                ' The same -1 sentinel decides whether SeqNum is written for the group line.
                If ig.SeqNum <> -1 Then
                  .Parameters.AddWithValue("@SeqNum", ig.SeqNum.ToString)
                  SQLFields = SQLFields & ",SeqNum"
                  SqlValues = SqlValues & ",@SeqNum"
                End If
                ' Example: a group line with TxnLineID, ItemGroupRef_ListID and TotalAmount gives
                ' "INSERT INTO itemgrouplineret ( TxnLineID,ItemGroupRef_ListID,TotalAmount )
                ' VALUES ( @TxnLineID,@ItemGroupRef_ListID,@TotalAmount )".
                SQLText = SQLText & SQLFields & " ) VALUES ( " & SqlValues & " )"
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = SQLText
              End With
              ' The group line is inserted before its nested item lines are cleared and
              ' re-inserted. A failure in the nested lines leaves the group row in place, and the
              ' remaining groups for this credit are skipped.
              commandSQL.ExecuteNonQuery()
              ' The group command is disposed before the nested loop reassigns commandSQL. If a
              ' nested insert fails, the Catch disposes the nested command, not this one.
              commandSQL.Dispose()

              ' The group's own item lines go into the same itemlineret table as the credit's
              ' direct item lines. They are cleared by the group line's TxnLineID, not by the
              ' credit's TxnID, and the clearing runs even when the group has no item lines.
              DeleteChildRecordFromDB("itemlineret", ig.TxnLineID)
              ' These nested lines raise no RecordEvent, so progress counts only the group lines.
              ' There is also no cancel check inside this loop.
              For Each li As ItemLineRet In ig.itemLineRetList
                ' The builders are reset for each nested line. SQLText now holds the nested
                ' statement, so an error logged during this loop shows a nested insert rather than
                ' the group insert.
                SQLFields = ""
                SqlValues = ""
                ' Nested lines use the same itemlineret table and the same column set as direct
                ' item lines.
                SQLText = "INSERT INTO itemlineret ( "
                commandSQL = New SqlCommand
                With commandSQL
                  .Parameters.Clear()
                  ' The nested line's TxnLineID is its own, distinct from the group line's
                  ' TxnLineID that was used for the delete.
                  If li.TxnLineID <> "" Then
                    .Parameters.AddWithValue("@TxnLineID", li.TxnLineID)
                    SQLFields = SQLFields & "TxnLineID"
                    SqlValues = SqlValues & "@TxnLineID"
                  End If
                  ' The item reference halves are written independently, as for direct lines.
                  If li.ItemRef_ListID <> "" Then
                    .Parameters.AddWithValue("@ItemRef_ListID", li.ItemRef_ListID)
                    SQLFields = SQLFields & ",ItemRef_ListID"
                    SqlValues = SqlValues & ",@ItemRef_ListID"
                  End If
                  If li.ItemRef_FullName <> "" Then
                    .Parameters.AddWithValue("@ItemRef_FullName", li.ItemRef_FullName)
                    SQLFields = SQLFields & ",ItemRef_FullName"
                    SqlValues = SqlValues & ",@ItemRef_FullName"
                  End If
                  If li.SalesRepRef_ListID <> "" Then
                    .Parameters.AddWithValue("@SalesRepRef_ListID", li.SalesRepRef_ListID)
                    SQLFields = SQLFields & ",SalesRepRef_ListID"
                    SqlValues = SqlValues & ",@SalesRepRef_ListID"
                  End If
                  If li.SalesRepRef_FullName <> "" Then
                    .Parameters.AddWithValue("@SalesRepRef_FullName", li.SalesRepRef_FullName)
                    SQLFields = SQLFields & ",SalesRepRef_FullName"
                    SqlValues = SqlValues & ",@SalesRepRef_FullName"
                  End If
                  ' The inventory site and location references are four independent text columns.
                  If li.InvSiteRef_ListID <> "" Then
                    .Parameters.AddWithValue("@InvSiteRef_ListID", li.InvSiteRef_ListID)
                    SQLFields = SQLFields & ",InvSiteRef_ListID"
                    SqlValues = SqlValues & ",@InvSiteRef_ListID"
                  End If
                  If li.InvSiteRef_FullName <> "" Then
                    .Parameters.AddWithValue("@InvSiteRef_FullName", li.InvSiteRef_FullName)
                    SQLFields = SQLFields & ",InvSiteRef_FullName"
                    SqlValues = SqlValues & ",@InvSiteRef_FullName"
                  End If
                  If li.InvSiteLocRef_ListID <> "" Then
                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", li.InvSiteLocRef_ListID)
                    SQLFields = SQLFields & ",InvSiteLocRef_ListID"
                    SqlValues = SqlValues & ",@InvSiteLocRef_ListID"
                  End If
                  If li.InvSiteLocRef_FullName <> "" Then
                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", li.InvSiteLocRef_FullName)
                    SQLFields = SQLFields & ",InvSiteLocRef_FullName"
                    SqlValues = SqlValues & ",@InvSiteLocRef_FullName"
                  End If
                  ' SerialNumber and LotNumber are optional text columns, as on direct lines.
                  If li.SerialNumber <> "" Then
                    .Parameters.AddWithValue("@SerialNumber", li.SerialNumber)
                    SQLFields = SQLFields & ",SerialNumber"
                    SqlValues = SqlValues & ",@SerialNumber"
                  End If
                  If li.LotNumber <> "" Then
                    .Parameters.AddWithValue("@LotNumber", li.LotNumber)
                    SQLFields = SQLFields & ",LotNumber"
                    SqlValues = SqlValues & ",@LotNumber"
                  End If
                  If li.Desc <> "" Then
                    ' Same [Desc] bracketing and @FooDesc parameter as the direct item lines,
                    ' because DESC is reserved.
                    .Parameters.AddWithValue("@FooDesc", li.Desc)
                    SQLFields = SQLFields & ",[Desc]"
                    SqlValues = SqlValues & ",@FooDesc"
                  End If
                  ' A Quantity that fails the invariant parse ends this group's nested lines and
                  ' the credit's remaining groups, through the Catch.
                  If li.Quantity <> "" Then
                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(li.Quantity, Globalization.CultureInfo.InvariantCulture))
                    SQLFields = SQLFields & ",Quantity"
                    SqlValues = SqlValues & ",@Quantity"
                  End If
                  If li.UnitOfMeasure <> "" Then
                    .Parameters.AddWithValue("@UnitOfMeasure", li.UnitOfMeasure)
                    SQLFields = SQLFields & ",UnitOfMeasure"
                    SqlValues = SqlValues & ",@UnitOfMeasure"
                  End If
                  ' Cost and Amount are parsed separately, with no cross-check between them.
                  If li.Cost <> "" Then
                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(li.Cost, Globalization.CultureInfo.InvariantCulture))
                    SQLFields = SQLFields & ",Cost"
                    SqlValues = SqlValues & ",@Cost"
                  End If
                  If li.Amount <> "" Then
                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(li.Amount, Globalization.CultureInfo.InvariantCulture))
                    SQLFields = SQLFields & ",Amount"
                    SqlValues = SqlValues & ",@Amount"
                  End If
                  ' The customer and class references are bound as text, each only when present.
                  If li.CustomerRef_ListID <> "" Then
                    .Parameters.AddWithValue("@CustomerRef_ListID", li.CustomerRef_ListID)
                    SQLFields = SQLFields & ",CustomerRef_ListID"
                    SqlValues = SqlValues & ",@CustomerRef_ListID"
                  End If
                  If li.CustomerRef_FullName <> "" Then
                    .Parameters.AddWithValue("@CustomerRef_FullName", li.CustomerRef_FullName)
                    SQLFields = SQLFields & ",CustomerRef_FullName"
                    SqlValues = SqlValues & ",@CustomerRef_FullName"
                  End If
                  If li.ClassRef_ListID <> "" Then
                    .Parameters.AddWithValue("@ClassRef_ListID", li.ClassRef_ListID)
                    SQLFields = SQLFields & ",ClassRef_ListID"
                    SqlValues = SqlValues & ",@ClassRef_ListID"
                  End If
                  If li.ClassRef_FullName <> "" Then
                    .Parameters.AddWithValue("@ClassRef_FullName", li.ClassRef_FullName)
                    SQLFields = SQLFields & ",ClassRef_FullName"
                    SqlValues = SqlValues & ",@ClassRef_FullName"
                  End If
                  If li.SalesTaxCodeRef_ListID <> "" Then
                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", li.SalesTaxCodeRef_ListID)
                    SQLFields = SQLFields & ",SalesTaxCodeRef_ListID"
                    SqlValues = SqlValues & ",@SalesTaxCodeRef_ListID"
                  End If
                  If li.SalesTaxCodeRef_FullName <> "" Then
                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", li.SalesTaxCodeRef_FullName)
                    SQLFields = SQLFields & ",SalesTaxCodeRef_FullName"
                    SqlValues = SqlValues & ",@SalesTaxCodeRef_FullName"
                  End If
                  If li.BillableStatus <> "" Then
                    .Parameters.AddWithValue("@BillableStatus", li.BillableStatus)
                    SQLFields = SQLFields & ",BillableStatus"
                    SqlValues = SqlValues & ",@BillableStatus"
                  End If
                  ' The linked transaction IDs are optional text columns, as on direct lines.
                  If li.LinkedTxnID <> "" Then
                    .Parameters.AddWithValue("@LinkedTxnID", li.LinkedTxnID)
                    SQLFields = SQLFields & ",LinkedTxnID"
                    SqlValues = SqlValues & ",@LinkedTxnID"
                  End If
                  If li.LinkedTxnLineID <> "" Then
                    .Parameters.AddWithValue("@LinkedTxnLineID", li.LinkedTxnLineID)
                    SQLFields = SQLFields & ",LinkedTxnLineID"
                    SqlValues = SqlValues & ",@LinkedTxnLineID"
                  End If
                  ' The custom fields follow the same per-field non-empty rule as direct item
                  ' lines.
                  If li.CustomField1 <> "" Then
                    .Parameters.AddWithValue("@CustomField1", li.CustomField1)
                    SQLFields = SQLFields & ",CustomField1"
                    SqlValues = SqlValues & ",@CustomField1"
                  End If
                  If li.CustomField2 <> "" Then
                    .Parameters.AddWithValue("@CustomField2", li.CustomField2)
                    SQLFields = SQLFields & ",CustomField2"
                    SqlValues = SqlValues & ",@CustomField2"
                  End If
                  If li.CustomField3 <> "" Then
                    .Parameters.AddWithValue("@CustomField3", li.CustomField3)
                    SQLFields = SQLFields & ",CustomField3"
                    SqlValues = SqlValues & ",@CustomField3"
                  End If
                  If li.CustomField4 <> "" Then
                    .Parameters.AddWithValue("@CustomField4", li.CustomField4)
                    SQLFields = SQLFields & ",CustomField4"
                    SqlValues = SqlValues & ",@CustomField4"
                  End If
                  If li.CustomField5 <> "" Then
                    .Parameters.AddWithValue("@CustomField5", li.CustomField5)
                    SQLFields = SQLFields & ",CustomField5"
                    SqlValues = SqlValues & ",@CustomField5"
                  End If
                  If li.CustomField6 <> "" Then
                    .Parameters.AddWithValue("@CustomField6", li.CustomField6)
                    SQLFields = SQLFields & ",CustomField6"
                    SqlValues = SqlValues & ",@CustomField6"
                  End If
                  If li.CustomField7 <> "" Then
                    .Parameters.AddWithValue("@CustomField7", li.CustomField7)
                    SQLFields = SQLFields & ",CustomField7"
                    SqlValues = SqlValues & ",@CustomField7"
                  End If
                  If li.CustomField8 <> "" Then
                    .Parameters.AddWithValue("@CustomField8", li.CustomField8)
                    SQLFields = SQLFields & ",CustomField8"
                    SqlValues = SqlValues & ",@CustomField8"
                  End If
                  If li.CustomField9 <> "" Then
                    .Parameters.AddWithValue("@CustomField9", li.CustomField9)
                    SQLFields = SQLFields & ",CustomField9"
                    SqlValues = SqlValues & ",@CustomField9"
                  End If
                  If li.CustomField10 <> "" Then
                    .Parameters.AddWithValue("@CustomField10", li.CustomField10)
                    SQLFields = SQLFields & ",CustomField10"
                    SqlValues = SqlValues & ",@CustomField10"
                  End If
                  If li.CustomField11 <> "" Then
                    .Parameters.AddWithValue("@CustomField11", li.CustomField11)
                    SQLFields = SQLFields & ",CustomField11"
                    SqlValues = SqlValues & ",@CustomField11"
                  End If
                  If li.CustomField12 <> "" Then
                    .Parameters.AddWithValue("@CustomField12", li.CustomField12)
                    SQLFields = SQLFields & ",CustomField12"
                    SqlValues = SqlValues & ",@CustomField12"
                  End If
                  If li.CustomField13 <> "" Then
                    .Parameters.AddWithValue("@CustomField13", li.CustomField13)
                    SQLFields = SQLFields & ",CustomField13"
                    SqlValues = SqlValues & ",@CustomField13"
                  End If
                  If li.CustomField14 <> "" Then
                    .Parameters.AddWithValue("@CustomField14", li.CustomField14)
                    SQLFields = SQLFields & ",CustomField14"
                    SqlValues = SqlValues & ",@CustomField14"
                  End If
                  If li.CustomField15 <> "" Then
                    .Parameters.AddWithValue("@CustomField15", li.CustomField15)
                    SQLFields = SQLFields & ",CustomField15"
                    SqlValues = SqlValues & ",@CustomField15"
                  End If
                  ' PARENT_IDKEY is taken from the nested line as given.
                  If li.PARENT_IDKEY <> "" Then
                    .Parameters.AddWithValue("@PARENT_IDKEY", li.PARENT_IDKEY)
                    SQLFields = SQLFields & ",PARENT_IDKEY"
                    SqlValues = SqlValues & ",@PARENT_IDKEY"
                  End If
                  ' GroupPARENT_IDKEY is taken from the nested line itself, not filled in from
                  ' ig.TxnLineID. A nested line without it is inserted with the column default.
                  If li.GroupPARENT_IDKEY <> "" Then
                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", li.GroupPARENT_IDKEY)
                    SQLFields = SQLFields & ",GroupPARENT_IDKEY"
                    SqlValues = SqlValues & ",@GroupPARENT_IDKEY"
                  End If
                  ' The same -1 sentinel decides whether SeqNum is written for nested lines.
                  If li.SeqNum <> -1 Then
                    .Parameters.AddWithValue("@SeqNum", li.SeqNum.ToString)
                    SQLFields = SQLFields & ",SeqNum"
                    SqlValues = SqlValues & ",@SeqNum"
                  End If
                  ' Example: a nested line with only TxnLineID, Amount and SeqNum 2 gives "INSERT
                  ' INTO itemlineret ( TxnLineID,Amount,SeqNum ) VALUES (
                  ' @TxnLineID,@Amount,@SeqNum )".
                  SQLText = SQLText & SQLFields & " ) VALUES ( " & SqlValues & " )"
                  .Connection = oConnSQL
                  .CommandType = CommandType.Text
                  .CommandText = SQLText
                End With
                ' A nested insert failure leaves this loop and the group loop at once, and skips
                ' the COMMIT.
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
              Next

            Next
            ' One COMMIT spans the group delete, every group line and every nested item line of
            ' this credit.
            ExecSQLServerTxnText("COMMIT TRANSACTION")

          Catch ex As Exception
              If commandSQL IsNot Nothing Then commandSQL.Dispose()
            ' The rollback runs for failures in group inserts, in nested deletes and in nested
            ' inserts alike.
            RollbackSQLServerTxn()
            ' Errors from a group line or any of its nested item lines end up here. The message
            ' carries the credit's TxnID and the last statement built.
            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & apVC.TxnID & ". " & SQLText & " " & ex.Message, gMyName, False)
            ' NewError receives only the message. The credit's TxnID and the last statement appear
            ' only in the log entry above.
            NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
          End Try
        Else
          ' In this branch only itemgrouplineret is cleared. Rows in itemlineret stored under
          ' earlier group lines' TxnLineID are not touched by this delete.
          DeleteChildRecordFromDB("itemgrouplineret", apVC.TxnID)
        End If
      Next


    End If

  End Sub

#End Region

End Class
