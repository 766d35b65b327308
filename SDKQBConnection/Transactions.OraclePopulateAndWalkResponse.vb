' Turns a transaction query response into rows of an Oracle table named transaction.
' WalkTransactionQueryRs loads the XML and finds each TransactionRet element. It hands each one to
' WalkTransactionRet, which copies its child elements as strings into a new Transaction and
' appends it to the caller's list. OraclePopulate then takes that list and, for each record,
' either updates the rows with the same TxnID or inserts a new one; dates and decimals are
' converted only at that point. The methods share class state: gCancel stops any of them,
' gStatusCode (and gResponse when no response is passed) must be set before the walk, and the
' progress and row counters are global. Exceptions caught in each method are logged and reported
' through NewError, not rethrown.
Imports System.Xml
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations


Partial Public Class Transactions

    ''' <summary>
    ''' Processes records in list order, each inside its own Try, so a failing record is logged and
    ''' the loop moves on to the next. A cancel, by contrast, ends the method and leaves the
    ''' remaining records unwritten.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _transactionList As List(Of Transaction))

        Dim Query As String = ""
        Dim RowQuery As String = ""
        Dim FieldList As String = ""
        Dim ValueList As String = ""
        ' rowCount is declared once for the whole loop and never reset. When the existence check
        ' below is skipped, the UPDATE/INSERT choice reuses the previous record's count, which is
        ' 0 before the first SELECT.
        Dim rowCount As Object = 0

        For Each Transaction As Transaction In _transactionList

            Try

                ' Check to see if the user wants to abort operation
                If gCancel Then
                    ' The cancel exits the whole method, not just this record, so records after
                    ' this one are neither sent nor counted.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent counts records attempted and is incremented before the write, so it
                ' includes records whose write later fails. Together with gtotalRecord it forms
                ' the RecordEvent progress pair.
                gRecordSent += 1

                ' RowQuery is cleared first so the Catch below does not log SQL left over from the
                ' previous record.
                RowQuery = ""

                ' update the status textbox on the display
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)

                ' update the progress bar
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only when gSupportUserDataField is set, gAppendData
                ' is empty or a refresh is writing. Otherwise no SELECT is issued for this record.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    Query = "SELECT COUNT(*) FROM transaction " &
                                "WHERE TxnID = :TxnID"

                    commandOracle = New OracleCommand(Query, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", Transaction.TxnID))
                    ' COUNT(*) comes back as an Object and is compared below through late binding.
                    ' A value above 0 means at least one row with this TxnID already exists.
                    rowCount = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                ' Any positive count chooses UPDATE, and the WHERE clause then updates every row
                ' carrying this TxnID. A count of 0 chooses INSERT.
                If rowCount > 0 Then

                    ' found the row so update with the latest data from Quickbooks
                    RowQuery = "UPDATE transaction Set "

                    ' The command starts without text; connection and SQL are attached only after
                    ' all parameters are added, because the text is known only once every optional
                    ' column has been decided.
                    commandOracle = New OracleCommand

                    With commandOracle
                        .Parameters.Clear()

                        ' Each column is set only when its value is non-empty (in VB a Nothing
                        ' string also equals ""), so an empty value leaves the stored column as it
                        ' was rather than clearing it. OracleCommand binds by position unless
                        ' BindByName is set, so each Add must stay in the same order as its
                        ' placeholder in RowQuery.
                        If Transaction.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, Convert.ToDecimal
                            ' with the invariant one. A value that does not parse throws, and the Catch below
                            ' logs this record and moves on to the next one.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(Transaction.TimeCreated)))
                            ' TimeCreated is the only column appended without a leading comma.
                            ' Every later column starts with one, and the Replace after LSData
                            ' removes that comma when TimeCreated is absent.
                            RowQuery &= "TimeCreated =:TimeCreated"
                        End If
                        If Transaction.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(Transaction.TimeModified)))
                            RowQuery &= ",TimeModified=:TimeModified"
                        End If
                        If Transaction.TxnType <> "" Then
                            .Parameters.Add(New OracleParameter("TxnType", Transaction.TxnType))
                            RowQuery &= ",TxnType=:TxnType"
                        End If

                        If Transaction.TxnLineID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnLineID", Transaction.TxnLineID))
                            RowQuery &= ",TxnLineID=:TxnLineID"
                        End If
                        If Transaction.EntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_ListID", Transaction.EntityRef_ListID))
                            RowQuery &= ",EntityRef_ListID=:EntityRef_ListID"
                        End If
                        If Transaction.EntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_FullName", Transaction.EntityRef_FullName))
                            RowQuery &= ",EntityRef_FullName=:EntityRef_FullName"
                        End If
                        If Transaction.AccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_ListID", Transaction.AccountRef_ListID))
                            RowQuery &= ",AccountRef_ListID=:AccountRef_ListID"
                        End If
                        If Transaction.AccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_FullName", Transaction.AccountRef_FullName))
                            RowQuery &= ",AccountRef_FullName=:AccountRef_FullName"
                        End If
                        If Transaction.TxnDate <> "" Then
                            ' TxnDate is parsed with Convert.ToDateTime like the time stamps, so a
                            ' date-only value becomes a DateTime at midnight.
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(Transaction.TxnDate)))
                            RowQuery &= ",TxnDate=:TxnDate"
                        End If
                        If Transaction.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", Transaction.RefNumber))
                            RowQuery &= ",RefNumber=:RefNumber"
                        End If

                        If Transaction.Amount <> "" Then
                            ' The invariant culture makes "12.50" bind as 12.50 whatever the
                            ' machine's regional settings are.
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(Transaction.Amount, Globalization.CultureInfo.InvariantCulture)))
                            RowQuery &= ",Amount=:Amount"
                        End If
                        If Transaction.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", Transaction.CurrencyRef_ListID))
                            RowQuery &= ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If Transaction.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", Transaction.CurrencyRef_FullName))
                            RowQuery &= ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        If Transaction.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(Transaction.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            RowQuery &= ",ExchangeRate=:ExchangeRate"
                        End If
                        If Transaction.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(Transaction.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            RowQuery &= ",AmountInHomeCurrency=:AmountInHomeCurrency"
                        End If

                        If Transaction.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", Transaction.Memo))
                            RowQuery &= ",Memo=:Memo"
                        End If

                        ' We need to update another field, so that when a record is deleted in QB, we can see it
                        ' in the database.       
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        RowQuery &= ",LSData=:LSData"
                        ' Example: with TimeCreated empty and only TxnType set, the text is
                        ' "UPDATE transaction Set ,TxnType=:TxnType,LSData=:LSData". The Replace
                        ' turns it into "UPDATE transaction Set TxnType=:TxnType,LSData=:LSData".
                        ' Because LSData is always appended, the SET list is never empty.
                        RowQuery = RowQuery.Replace("UPDATE transaction Set ,", "UPDATE transaction Set ")


                        ' UserData always follows LSData, so its leading comma is always correct.
                        If Transaction.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", Transaction.UserData))
                            RowQuery &= ",UserData=:UserData"
                        End If

                        ' TxnID is added last to match the position of :TxnID at the end of the
                        ' text. If() turns a Nothing TxnID into an empty string.
                        .Parameters.Add(New OracleParameter("TxnID", If(Transaction.TxnID, "")))
                        RowQuery &= " WHERE TxnID=:TxnID"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = RowQuery
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' Counted only after ExecuteNonQuery returns. A failure jumps to the Catch and
                    ' leaves the counter unchanged.
                    GlobalVariable.gRowsUpdated += 1

                Else
                    ' insert row
                    FieldList = ""
                    ' FieldList and ValueList grow in step, so the Nth column lines up with the
                    ' Nth placeholder and the Nth parameter.
                    ValueList = ""

                    ' create the query with the issued parameter

                    RowQuery = "INSERT INTO transaction ( "

                    commandOracle = New OracleCommand

                    With commandOracle
                        .Parameters.Clear()

                        ' TxnID is the only column added without a leading comma. When TxnID is
                        ' empty, the next column's comma is removed by the TrimStart below.
                        If Transaction.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", Transaction.TxnID))
                            FieldList &= "TxnID"
                            ValueList &= ":TxnID"
                        End If
                        If Transaction.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(Transaction.TimeCreated)))
                            FieldList &= ",TimeCreated"
                            ValueList &= ",:TimeCreated"
                        End If
                        If Transaction.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(Transaction.TimeModified)))
                            FieldList &= ",TimeModified"
                            ValueList &= ",:TimeModified"
                        End If
                        If Transaction.TxnType <> "" Then
                            .Parameters.Add(New OracleParameter("TxnType", Transaction.TxnType))
                            FieldList &= ",TxnType"
                            ValueList &= ",:TxnType"
                        End If

                        If Transaction.TxnLineID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnLineID", Transaction.TxnLineID))
                            FieldList &= ",TxnLineID"
                            ValueList &= ",:TxnLineID"
                        End If
                        If Transaction.EntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_ListID", Transaction.EntityRef_ListID))
                            FieldList &= ",EntityRef_ListID"
                            ValueList &= ",:EntityRef_ListID"
                        End If
                        If Transaction.EntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_FullName", Transaction.EntityRef_FullName))
                            FieldList &= ",EntityRef_FullName"
                            ValueList &= ",:EntityRef_FullName"
                        End If
                        If Transaction.AccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_ListID", Transaction.AccountRef_ListID))
                            FieldList &= ",AccountRef_ListID"
                            ValueList &= ",:AccountRef_ListID"
                        End If
                        If Transaction.AccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_FullName", Transaction.AccountRef_FullName))
                            FieldList &= ",AccountRef_FullName"
                            ValueList &= ",:AccountRef_FullName"
                        End If
                        If Transaction.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(Transaction.TxnDate)))
                            FieldList &= ",TxnDate"
                            ValueList &= ",:TxnDate"
                        End If
                        If Transaction.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", Transaction.RefNumber))
                            FieldList &= ",RefNumber"
                            ValueList &= ",:RefNumber"
                        End If
                        If Transaction.Amount <> "" Then
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(Transaction.Amount, Globalization.CultureInfo.InvariantCulture)))
                            FieldList &= ",Amount"
                            ValueList &= ",:Amount"
                        End If
                        If Transaction.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", Transaction.CurrencyRef_ListID))
                            FieldList &= ",CurrencyRef_ListID"
                            ValueList &= ",:CurrencyRef_ListID"
                        End If
                        If Transaction.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", Transaction.CurrencyRef_FullName))
                            FieldList &= ",CurrencyRef_FullName"
                            ValueList &= ",:CurrencyRef_FullName"
                        End If
                        If Transaction.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(Transaction.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            FieldList &= ",ExchangeRate"
                            ValueList &= ",:ExchangeRate"
                        End If
                        If Transaction.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(Transaction.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            FieldList &= ",AmountInHomeCurrency"
                            ValueList &= ",:AmountInHomeCurrency"
                        End If
                        If Transaction.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", Transaction.Memo))
                            FieldList &= ",Memo"
                            ValueList &= ",:Memo"
                        End If
                        ' Unlike the UPDATE, the INSERT never sets LSData, so a new row gets
                        ' whatever the table supplies for that column.
                        If Transaction.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", Transaction.UserData))
                            FieldList &= ",UserData"
                            ValueList &= ",:UserData"
                        End If

                        ' Example: TxnID "A1" and Amount "12.50" give "INSERT INTO transaction (
                        ' TxnID,Amount ) VALUES ( :TxnID,:Amount )". If every value is empty, both
                        ' lists stay empty and the statement names no columns; the database then
                        ' rejects it and the Catch logs it.
                        RowQuery &= FieldList.TrimStart(","c) & " ) VALUES ( " & ValueList.TrimStart(","c) & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = RowQuery
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' As with updates, this count rises only after a successful execute.
                    GlobalVariable.gRowsAdded += 1

                End If

            Catch ex As Exception
                ' The log line carries the TxnID and the SQL text with placeholders only, since
                ' values travel as parameters. The loop then continues with the next record.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" &
                                  Transaction.TxnID & ". " & RowQuery & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Parses _Response when one is given, otherwise the shared gResponse, and appends one
    ''' Transaction per TransactionRet to _transactionList. The list is only added to, so entries
    ''' from earlier calls stay in it.
    ''' </summary>
    Private Sub WalkTransactionQueryRs(ByVal _transactionList As List(Of Transaction), Optional _Response As String = "")

        Try

            ' Check to see if the user wants to abort operation
            If gCancel Then Exit Sub

            ' A new XmlDocument is used on each call. gResponseNode, however, is shared and keeps
            ' pointing into this document after the method returns.
            Dim gxmlDocument As New XmlDocument

            If _Response <> "" Then
                gxmlDocument.LoadXml(_Response)
            Else
                gxmlDocument.LoadXml(gResponse)
            End If

            ' Only the first TransactionQueryRs element is stored in gResponseNode. If there is
            ' none, nothing is added and the method ends quietly.
            Dim responseList As XmlNodeList = gxmlDocument.GetElementsByTagName("TransactionQueryRs")

            If responseList.Count > 0 Then
                gResponseNode = responseList.Item(0)

                ' gStatusCode is read from shared state, not from this XML, so the caller must set
                ' it for this response beforehand. A negative code stops before any record is
                ' read, and a value Convert.ToInt32 cannot parse throws into the Catch.
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub ' nothing to process
                End If

                ' The leading // makes XPath search the whole document from its root, not just
                ' below gResponseNode. TransactionRet elements anywhere in the response are
                ' therefore collected.
                Dim TransactionRetList As XmlNodeList = gResponseNode.SelectNodes("//TransactionRet")
                Dim x As Integer
                For x = 0 To TransactionRetList.Count - 1
                    ' A cancel in mid-loop leaves the list holding the records walked so far.
                    If gCancel Then Exit Sub
                    Dim TransactionRetNode As XmlNode = TransactionRetList.Item(x)
                    WalkTransactionRet(TransactionRetNode, _transactionList)
                Next
            End If

        Catch ex As Exception
            ' Malformed XML rejected by LoadXml also lands here. The error is logged and the list
            ' keeps whatever was already added.
            glog.LogEntry(gError, "Error Parsing Transaction Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkTransactionQueryRs", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the direct children of one TransactionRet into a new Transaction as raw strings,
    ''' without parsing, so date and number formats are checked only later in OraclePopulate. The
    ''' record is appended only after every field is read, so an exception leaves the list unchanged
    ''' for this node. UserData is not assigned here.
    ''' </summary>
    Private Sub WalkTransactionRet(ByVal TransactionRet As System.Xml.XmlNode,
                                      ByVal _transactionList As List(Of Transaction))
        Try

            ' Check to see if the user wants to abort operation
            If gCancel Then Exit Sub

            If TransactionRet Is Nothing Then
                Exit Sub
            End If

            Dim _transaction As New Transaction
            With _transaction
                ' Paths starting with ./ match only direct children. When an element is absent,
                ' its property is not assigned at all.
                If Not TransactionRet.SelectSingleNode("./TxnID") Is Nothing Then
                    .TxnID = TransactionRet.SelectSingleNode("./TxnID").InnerText
                End If
                If Not TransactionRet.SelectSingleNode("./TxnType") Is Nothing Then
                    .TxnType = TransactionRet.SelectSingleNode("./TxnType").InnerText
                End If
                If Not TransactionRet.SelectSingleNode("./TxnLineID") Is Nothing Then
                    .TxnLineID = TransactionRet.SelectSingleNode("./TxnLineID").InnerText
                End If
                If Not TransactionRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    .TimeCreated = TransactionRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If Not TransactionRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = TransactionRet.SelectSingleNode("./TimeModified").InnerText
                End If

                ' Reference fields are read only when their parent element exists. ListID and
                ' FullName are taken independently, so one may be filled without the other.
                If Not TransactionRet.SelectSingleNode("./EntityRef") Is Nothing Then
                    If Not TransactionRet.SelectSingleNode("./EntityRef/ListID") Is Nothing Then
                        .EntityRef_ListID = TransactionRet.SelectSingleNode("./EntityRef/ListID").InnerText
                    End If
                    If Not TransactionRet.SelectSingleNode("./EntityRef/FullName") Is Nothing Then
                        .EntityRef_FullName = TransactionRet.SelectSingleNode("./EntityRef/FullName").InnerText
                    End If
                End If

                If Not TransactionRet.SelectSingleNode("./AccountRef") Is Nothing Then
                    If Not TransactionRet.SelectSingleNode("./AccountRef/ListID") Is Nothing Then
                        .AccountRef_ListID = TransactionRet.SelectSingleNode("./AccountRef/ListID").InnerText
                    End If
                    If Not TransactionRet.SelectSingleNode("./AccountRef/FullName") Is Nothing Then
                        .AccountRef_FullName = TransactionRet.SelectSingleNode("./AccountRef/FullName").InnerText
                    End If
                End If

                If Not TransactionRet.SelectSingleNode("./TxnDate") Is Nothing Then
                    .TxnDate = TransactionRet.SelectSingleNode("./TxnDate").InnerText
                End If
                If Not TransactionRet.SelectSingleNode("./RefNumber") Is Nothing Then
                    .RefNumber = TransactionRet.SelectSingleNode("./RefNumber").InnerText
                End If

                ' Amounts stay text here; the conversion to decimal and any failure from it happen
                ' in OraclePopulate.
                If Not TransactionRet.SelectSingleNode("./Amount") Is Nothing Then
                    .Amount = TransactionRet.SelectSingleNode("./Amount").InnerText
                End If

                If Not TransactionRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
                    If Not TransactionRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then
                        .CurrencyRef_ListID = TransactionRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    End If
                    If Not TransactionRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then
                        .CurrencyRef_FullName = TransactionRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                    End If
                End If

                If Not TransactionRet.SelectSingleNode("./ExchangeRate") Is Nothing Then
                    .ExchangeRate = TransactionRet.SelectSingleNode("./ExchangeRate").InnerText
                End If
                If Not TransactionRet.SelectSingleNode("./AmountInHomeCurrency") Is Nothing Then
                    .AmountInHomeCurrency = TransactionRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                End If
                If Not TransactionRet.SelectSingleNode("./Memo") Is Nothing Then
                    .Memo = TransactionRet.SelectSingleNode("./Memo").InnerText
                End If


            End With

            ' Reached only when nothing above threw, so each TransactionRet adds at most one
            ' Transaction.
            _transactionList.Add(_transaction)

        Catch ex As Exception
            ' Only the exception message is logged, without the TxnID, so the failing node cannot
            ' be identified from this entry.
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkTransactionRet", ex.Message)
        End Try

    End Sub

    'Declare a status update.

    ' Declare a count update.

    'Declare a Cancel update.

    Public Delegate Sub CancelEventEventHandler()
    ''' <summary>
    ''' Nothing in this file raises an event with this signature. Failures here go to glog and
    ''' NewError instead.
    ''' </summary>
    Public Delegate Sub ErrorEventEventHandler(ByVal _Message As String)
    ''' <summary>
    ''' Matches RecordEvent as OraclePopulate raises it: records sent so far (gRecordSent) and the
    ''' expected total (gtotalRecord).
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Matches StatusEvent, which OraclePopulate raises once per record with a message naming
    ''' TableNameQB.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)


End Class
