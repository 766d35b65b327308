Partial Public Class Transactions

  ''' <summary>
  ''' Writes each transaction to the MySQL `transaction` table. A record is updated if its TxnID
  ''' already exists and inserted otherwise. A record that fails is logged and skipped, and the loop
  ''' continues. Cancellation ends the loop before the next record.
  ''' </summary>
  Private Sub MySQLServerPopulate(_transactionList As List(Of Transaction))
    ' These four strings are declared outside the loop and reused for every record. sSQLUpdate is
    ' what the Catch writes to the log, so each path must set it before anything that can throw.
    Dim sSQLCmd As String = ""
    Dim sSQLUpdate As String = ""
    Dim sSQLFields As String = ""
    Dim sSQLValues As String = ""
    ' Declared outside the loop, so when the existence query is skipped it keeps the count from
    ' the previous record. If the query never runs at all, it stays 0 and every record takes the
    ' insert branch.
    Dim irowCount As Object = 0

    ' An empty list writes nothing and raises no events. A Nothing list throws here, outside the
    ' Try, so that exception reaches the caller instead of being logged.
    For Each oTransaction As Transaction In _transactionList

      ' The Try is inside the loop, so each record fails on its own. The cancel check is inside it
      ' as well.
      Try

        ' Checked before each record, so records already written stay in the database after a
        ' cancel.
        If gCancel Then
          RaiseEvent CancelEvent()
          Exit Sub
        End If

        ' Counted before the write, so progress includes records that later fail.
        gRecordSent += 1
        ' Cleared before the existence query. If ExecuteScalar throws, the log then shows an empty
        ' statement and not the previous record's SQL.
        sSQLUpdate = ""
        RaiseEvent StatusEvent("Sending to database: Transaction")
        ' RecordEvent reports the running count against gtotalRecord, for example 3 of 10 on the
        ' third record.
        RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

        ' When gSupportUserDataField is false, gAppendData is not empty and no refresh is writing,
        ' no existence query runs for this record.
        If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
          ' TxnID is passed as a parameter, so its text is never spliced into the SQL.
          sSQLCmd = "SELECT COUNT(*) FROM `transaction` WHERE TxnID = @TxnID"
          commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sSQLCmd, oConnMySQL)
          commandMySQL.Parameters.AddWithValue("@TxnID", oTransaction.TxnID)
          irowCount = commandMySQL.ExecuteScalar()
          ' commandMySQL is shared by the query, update and insert steps, so each step disposes
          ' its command before the next one is created.
          commandMySQL.Dispose()
        End If

        ' irowCount is an Object holding the boxed COUNT(*) result, so this comparison is resolved
        ' at run time.
        If irowCount > 0 Then
          ' Only TimeCreated is appended without a leading comma. Every later column starts with
          ' ",", and the Replace further down removes the stray comma when TimeCreated is empty.
          sSQLUpdate = "UPDATE `transaction` Set "

          commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
          With commandMySQL
            .Parameters.Clear()

            ' An empty property adds no SET clause, so that column keeps its stored value rather
            ' than being cleared. The same applies to every field below except LSData.
            If oTransaction.TimeCreated <> "" Then
              ' Convert.ToDateTime throws on text it cannot parse. The Catch below logs it, and
              ' the record is neither updated nor counted.
              .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oTransaction.TimeCreated))
              sSQLUpdate = sSQLUpdate & "TimeCreated =@TimeCreated"
            End If
            If oTransaction.TimeModified <> "" Then
              ' Date text is parsed with the machine's current culture. The decimal fields below
              ' use the invariant culture, so "1234.50" gives 1234.50 on any machine.
              .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oTransaction.TimeModified))
              sSQLUpdate = sSQLUpdate & ",TimeModified=@TimeModified"
            End If
            If oTransaction.TxnType <> "" Then
              .Parameters.AddWithValue("@TxnType", oTransaction.TxnType)
              sSQLUpdate = sSQLUpdate & ",TxnType=@TxnType"
            End If
            If oTransaction.TxnLineID <> "" Then
              .Parameters.AddWithValue("@TxnLineID", oTransaction.TxnLineID)
              sSQLUpdate = sSQLUpdate & ",TxnLineID=@TxnLineID"
            End If
            If oTransaction.EntityRef_ListID <> "" Then
              .Parameters.AddWithValue("@EntityRef_ListID", oTransaction.EntityRef_ListID)
              sSQLUpdate = sSQLUpdate & ",EntityRef_ListID=@EntityRef_ListID"
            End If
            If oTransaction.EntityRef_FullName <> "" Then
              .Parameters.AddWithValue("@EntityRef_FullName", oTransaction.EntityRef_FullName)
              sSQLUpdate = sSQLUpdate & ",EntityRef_FullName=@EntityRef_FullName"
            End If
            If oTransaction.AccountRef_ListID <> "" Then
              .Parameters.AddWithValue("@AccountRef_ListID", oTransaction.AccountRef_ListID)
              sSQLUpdate = sSQLUpdate & ",AccountRef_ListID=@AccountRef_ListID"
            End If
            If oTransaction.AccountRef_FullName <> "" Then
              .Parameters.AddWithValue("@AccountRef_FullName", oTransaction.AccountRef_FullName)
              sSQLUpdate = sSQLUpdate & ",AccountRef_FullName=@AccountRef_FullName"
            End If
            If oTransaction.TxnDate <> "" Then
              .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oTransaction.TxnDate))
              sSQLUpdate = sSQLUpdate & ",TxnDate=@TxnDate"
            End If
            If oTransaction.RefNumber <> "" Then
              .Parameters.AddWithValue("@RefNumber", oTransaction.RefNumber)
              sSQLUpdate = sSQLUpdate & ",RefNumber=@RefNumber"
            End If
            If oTransaction.Amount <> "" Then
              ' Convert.ToDecimal throws on non-numeric text, which sends the record to the Catch.
              .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oTransaction.Amount, Globalization.CultureInfo.InvariantCulture))
              sSQLUpdate = sSQLUpdate & ",Amount=@Amount"
            End If
            If oTransaction.CurrencyRef_ListID <> "" Then
              .Parameters.AddWithValue("@CurrencyRef_ListID", oTransaction.CurrencyRef_ListID)
              sSQLUpdate = sSQLUpdate & ",CurrencyRef_ListID=@CurrencyRef_ListID"
            End If
            If oTransaction.CurrencyRef_FullName <> "" Then
              .Parameters.AddWithValue("@CurrencyRef_FullName", oTransaction.CurrencyRef_FullName)
              sSQLUpdate = sSQLUpdate & ",CurrencyRef_FullName=@CurrencyRef_FullName"
            End If
            If oTransaction.ExchangeRate <> "" Then
              .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oTransaction.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
              sSQLUpdate = sSQLUpdate & ",ExchangeRate=@ExchangeRate"
            End If
            If oTransaction.AmountInHomeCurrency <> "" Then
              .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(oTransaction.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
              sSQLUpdate = sSQLUpdate & ",AmountInHomeCurrency=@AmountInHomeCurrency"
            End If
            ' Memo is only written when non-empty, so a record whose memo was blanked keeps its
            ' old memo on update.
            If oTransaction.Memo <> "" Then
              .Parameters.AddWithValue("@Memo", oTransaction.Memo)
              sSQLUpdate = sSQLUpdate & ",Memo=@Memo"
            End If
            ' LSData is reset to an empty string on every update. The insert branch never sets it.
            .Parameters.AddWithValue("@LSData", "")
            ' LSData is always appended, so the SET list can never be empty even when every
            ' optional field is blank.
            sSQLUpdate = sSQLUpdate & ",LSData=@LSData"
            ' For example, with TimeCreated empty and only TxnType set, the text is "UPDATE
            ' `transaction` Set ,TxnType=@TxnType,LSData=@LSData". This Replace turns it into "Set
            ' TxnType=@TxnType,LSData=@LSData". It runs before UserData is appended, but UserData
            ' always starts with a comma after LSData, so its position does not matter.
            sSQLUpdate = sSQLUpdate.Replace("UPDATE `transaction` Set ,", "UPDATE `transaction` Set ")
            If oTransaction.UserData <> "" Then
              .Parameters.AddWithValue("@UserData", oTransaction.UserData)
              sSQLUpdate = sSQLUpdate & ",UserData=@UserData"
            End If
            ' A Nothing TxnID is sent as an empty string, so the WHERE clause compares against ""
            ' rather than NULL.
            .Parameters.AddWithValue("@TxnID", If(oTransaction.TxnID, ""))
            sSQLUpdate = sSQLUpdate & " WHERE TxnID=@TxnID"

            ' The connection is assigned here because this command was created without one.
            ' oConnMySQL must already be open.
            .Connection = oConnMySQL
            .CommandType = CommandType.Text
            .CommandText = sSQLUpdate
          End With
          ' The number of affected rows is not checked. gRowsUpdated grows by one whenever the
          ' statement runs without throwing.
          commandMySQL.ExecuteNonQuery()
          commandMySQL.Dispose()
          ' Incremented only after ExecuteNonQuery returns, so failed records are not counted as
          ' updated.
          gRowsUpdated = gRowsUpdated + 1

        Else

          'Insert if rowcount = 0
          sSQLFields = ""
          ' Cleared per record so columns from the previous insert are not carried over.
          sSQLValues = ""
          ' Reuses sSQLUpdate for the INSERT text so the error log shows whichever statement was
          ' attempted.
          sSQLUpdate = "INSERT INTO `transaction` ( "

          commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
          With commandMySQL
            .Parameters.Clear()

            'transaction
            If oTransaction.TxnID <> "" Then
              ' TxnID is the only column that starts without a comma. When it is empty, the first
              ' column added begins with ",", which the TrimStart below removes.
              .Parameters.AddWithValue("@TxnID", oTransaction.TxnID)
              sSQLFields = sSQLFields & "TxnID"
              sSQLValues = sSQLValues & "@TxnID"
            End If
            If oTransaction.TimeCreated <> "" Then

              .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oTransaction.TimeCreated))
              sSQLFields = sSQLFields & ",TimeCreated"
              sSQLValues = sSQLValues & ",@TimeCreated"
            End If
            If oTransaction.TimeModified <> "" Then
              .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oTransaction.TimeModified))
              sSQLFields = sSQLFields & ",TimeModified"
              sSQLValues = sSQLValues & ",@TimeModified"
            End If
            If oTransaction.TxnType <> "" Then
              .Parameters.AddWithValue("@TxnType", oTransaction.TxnType)
              sSQLFields = sSQLFields & ",TxnType"
              sSQLValues = sSQLValues & ",@TxnType"
            End If
            If oTransaction.TxnLineID <> "" Then
              .Parameters.AddWithValue("@TxnLineID", oTransaction.TxnLineID)
              sSQLFields = sSQLFields & ",TxnLineID"
              sSQLValues = sSQLValues & ",@TxnLineID"
            End If
            If oTransaction.EntityRef_ListID <> "" Then
              .Parameters.AddWithValue("@EntityRef_ListID", oTransaction.EntityRef_ListID)
              sSQLFields = sSQLFields & ",EntityRef_ListID"
              sSQLValues = sSQLValues & ",@EntityRef_ListID"
            End If
            If oTransaction.EntityRef_FullName <> "" Then
              .Parameters.AddWithValue("@EntityRef_FullName", oTransaction.EntityRef_FullName)
              sSQLFields = sSQLFields & ",EntityRef_FullName"
              sSQLValues = sSQLValues & ",@EntityRef_FullName"
            End If
            If oTransaction.AccountRef_ListID <> "" Then
              .Parameters.AddWithValue("@AccountRef_ListID", oTransaction.AccountRef_ListID)
              sSQLFields = sSQLFields & ",AccountRef_ListID"
              sSQLValues = sSQLValues & ",@AccountRef_ListID"
            End If
            If oTransaction.AccountRef_FullName <> "" Then
              .Parameters.AddWithValue("@AccountRef_FullName", oTransaction.AccountRef_FullName)
              sSQLFields = sSQLFields & ",AccountRef_FullName"
              sSQLValues = sSQLValues & ",@AccountRef_FullName"
            End If
            If oTransaction.TxnDate <> "" Then
              .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oTransaction.TxnDate))
              sSQLFields = sSQLFields & ",TxnDate"
              sSQLValues = sSQLValues & ",@TxnDate"
            End If
            If oTransaction.RefNumber <> "" Then
              .Parameters.AddWithValue("@RefNumber", oTransaction.RefNumber)
              sSQLFields = sSQLFields & ",RefNumber"
              sSQLValues = sSQLValues & ",@RefNumber"
            End If
            If oTransaction.Amount <> "" Then
              .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oTransaction.Amount, Globalization.CultureInfo.InvariantCulture))
              sSQLFields = sSQLFields & ",Amount"
              sSQLValues = sSQLValues & ",@Amount"
            End If
            If oTransaction.CurrencyRef_ListID <> "" Then
              .Parameters.AddWithValue("@CurrencyRef_ListID", oTransaction.CurrencyRef_ListID)
              sSQLFields = sSQLFields & ",CurrencyRef_ListID"
              sSQLValues = sSQLValues & ",@CurrencyRef_ListID"
            End If
            If oTransaction.CurrencyRef_FullName <> "" Then
              .Parameters.AddWithValue("@CurrencyRef_FullName", oTransaction.CurrencyRef_FullName)
              sSQLFields = sSQLFields & ",CurrencyRef_FullName"
              sSQLValues = sSQLValues & ",@CurrencyRef_FullName"
            End If
            If oTransaction.ExchangeRate <> "" Then
              .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oTransaction.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
              sSQLFields = sSQLFields & ",ExchangeRate"
              sSQLValues = sSQLValues & ",@ExchangeRate"
            End If
            If oTransaction.AmountInHomeCurrency <> "" Then
              .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(oTransaction.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
              sSQLFields = sSQLFields & ",AmountInHomeCurrency"
              sSQLValues = sSQLValues & ",@AmountInHomeCurrency"
            End If
            If oTransaction.Memo <> "" Then
              .Parameters.AddWithValue("@Memo", oTransaction.Memo)
              sSQLFields = sSQLFields & ",Memo"
              sSQLValues = sSQLValues & ",@Memo"
            End If
            ' UserData is only inserted when non-empty. Unlike the update branch, the insert never
            ' writes LSData.
            If oTransaction.UserData <> "" Then
              .Parameters.AddWithValue("@UserData", oTransaction.UserData)
              sSQLFields = sSQLFields & ",UserData"
              sSQLValues = sSQLValues & ",@UserData"
            End If
            ' With only TxnID and Amount set, this gives "INSERT INTO `transaction` ( TxnID,Amount
            ' ) VALUES ( @TxnID,@Amount )". Columns left out get the table's defaults.
            sSQLUpdate = sSQLUpdate & sSQLFields.TrimStart(","c) & " ) VALUES ( " & sSQLValues.TrimStart(","c) & " )"

            ' As in the update branch, the connection is set here because the parameterless
            ' constructor leaves it unset.
            .Connection = oConnMySQL
            .CommandType = CommandType.Text
            .CommandText = sSQLUpdate
          End With
          ' Any database error here, such as a duplicate key, goes to the Catch, so gRowsAdded is
          ' not incremented.
          commandMySQL.ExecuteNonQuery()
          commandMySQL.Dispose()
          ' Incremented only after a successful insert.
          gRowsAdded = gRowsAdded + 1

        End If

      Catch ex As Exception
        ' Releases whatever command commandMySQL held when the failure happened, whether from the
        ' existence query, the update or the insert.
        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
        ' The log holds the statement text with its @ placeholders, not the parameter values. A
        ' failure on one record does not stop the rest.
        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & oTransaction.TxnID & ". " & sSQLUpdate & " " & ex.Message, gMyName, False)
        ' Beside the log entry, the error is also recorded through NewError under TableNameQB.
        ' Then the loop moves on to the next record.
        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
      End Try
    Next

  End Sub

End Class
