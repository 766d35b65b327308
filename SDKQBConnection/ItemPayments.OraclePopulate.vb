' Turns ItemPayment responses into records and writes them to an Oracle database.
' WalkItemPaymentQueryRs loads an XML response, picks the query, add or modify response element,
' and hands each ItemPaymentRet node with the list to WalkItemPaymentRet. OraclePopulate takes
' such a list and makes two passes over it. The first pass updates or inserts one itempayment row
' per record, keyed by ListID, and the second writes a row per record into the items table. Both
' methods check the shared gCancel flag between records, and OraclePopulate reuses the class-level
' commandOracle on the open oConnOracle, logging each failed record and moving on.
#Region "Imports"

Imports System
Imports System.Xml
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.Data
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

#End Region

Partial Public Class ItemPayments


#Region "Oracle"

    ''' <summary>
    ''' Writes each record in the list to Oracle, raising StatusEvent and RecordEvent to report
    ''' gRecordSent against gtotalRecord. Every SQL string is assembled at run time from the
    ''' non-empty fields only, and values are bound as parameters rather than pasted into the text.
    ''' A failure on one record is logged and reported through NewError, and the loop goes on to the
    ''' next record.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _itemPaymentList As List(Of ItemPayment))
        Dim selectCMD As String = ""
        Dim insertCMD As String = ""
        Dim fieldCMD As String = ""
        Dim valueCMD As String = ""
        ' Result of the COUNT query, declared outside the loop. When the query is skipped for a
        ' record, it holds 0 on the first record, or else the count from the last record that ran
        ' the query.
        Dim returnCount As Object = 0

        ' First pass: each record becomes one UPDATE or one INSERT on itempayment, with its own
        ' command and its own Try block.
        For Each ip As ItemPayment In _itemPaymentList
            ' populate payment record
            Try
                ' Cancellation is checked at the top of each record, so rows already written stay
                ' written. The method raises CancelEvent and returns before the items pass runs.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted before any database work, so a record that later fails still advances
                ' the progress number.
                gRecordSent += 1
                ' Reset for each record, so the error log below never shows SQL left from an
                ' earlier record when the count query itself fails.
                insertCMD = "" 'clean it out
                RaiseEvent StatusEvent("Sending to database: ItemPayment")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The count query only runs when gSupportUserDataField is True, gAppendData is
                ' empty or a refresh is writing.
                If (gSupportUserDataField = True) Or (gAppendData = "") Or mRefreshing Then
                    ' The count binds ListID as :ListID instead of concatenating it, so quotes
                    ' inside a ListID need no escaping.
                    selectCMD = "SELECT COUNT(*) FROM itempayment" & " WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(selectCMD, oConnOracle)
                    ' ODP.NET binds parameters by position unless BindByName is set. Each command
                    ' in this file therefore adds its parameters in the same order as their
                    ' placeholders appear in the SQL text.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", ip.ListID))
                    returnCount = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                ' A count above zero means a row with this ListID exists, so the record becomes an
                ' UPDATE; otherwise it becomes an INSERT. gRowsUpdated or gRowsAdded is
                ' incremented only after the statement executes without throwing.
                If returnCount > 0 Then ' record already exist just upadate
                    insertCMD = "UPDATE itempayment Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        ' Blank strings are treated as absent, so a blank field is left out of the
                        ' SET list and the stored value stays as it was. LSData below is the one
                        ' column written regardless.
                        .Parameters.Clear()

                        If ip.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the text with the current culture. Text it
                            ' cannot parse throws, which sends the whole record to the Catch block
                            ' and skips it.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(ip.TimeCreated)))
                            ' Only this first clause has no leading comma; every later clause
                            ' starts with one. The Replace after the list removes the stray comma
                            ' when TimeCreated was blank.
                            insertCMD += "TimeCreated=:TimeCreated"
                        End If
                        If ip.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(ip.TimeModified)))
                            insertCMD += ",TimeModified=:TimeModified"
                        End If
                        If ip.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", ip.EditSequence))
                            insertCMD += ",EditSequence=:EditSequence"
                        End If
                        If ip.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", ip.Name))
                            insertCMD += ",Name=:Name"
                        End If
                        If ip.BarCodeValue <> "" Then
                            .Parameters.Add(New OracleParameter("BarCodeValue", ip.BarCodeValue))
                            insertCMD += ",BarCodeValue=:BarCodeValue"
                        End If
                        If ip.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", ip.IsActive))
                            insertCMD += ",IsActive=:IsActive"
                        End If
                        If ip.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", ip.ClassRef_ListID))
                            insertCMD += ",ClassRef_ListID=:ClassRef_ListID"
                        End If
                        If ip.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", ip.ClassRef_FullName))
                            insertCMD += ",ClassRef_FullName=:ClassRef_FullName"
                        End If
                        If ip.ItemDesc <> "" Then
                            .Parameters.Add(New OracleParameter("ItemDesc", ip.ItemDesc))
                            insertCMD += ",ItemDesc=:ItemDesc"
                        End If
                        If ip.DepositToAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("DepositToAccountRef_ListID", ip.DepositToAccountRef_ListID))
                            insertCMD += ",DepositToAccountRef_ListID=:DepositToAccountRef_ListID"
                        End If
                        If ip.DepositToAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("DepositToAccountRef_FullName", ip.DepositToAccountRef_FullName))
                            insertCMD += ",DepositToAccountRef_FullName=:DepositToAccountRef_FullName"
                        End If
                        If ip.PaymentMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PaymentMethodRef_ListID", ip.PaymentMethodRef_ListID))
                            insertCMD += ",PaymentMethodRef_ListID=:PaymentMethodRef_ListID"
                        End If
                        If ip.PaymentMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PaymentMethodRef_FullName", ip.PaymentMethodRef_FullName))
                            insertCMD += ",PaymentMethodRef_FullName=:PaymentMethodRef_FullName"
                        End If
                        If ip.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", ip.ExternalGUID))
                            insertCMD += ",ExternalGUID=:ExternalGUID"
                        End If


                        If ip.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField1", ip.CustomField1))
                            insertCMD += ",CustomField1=:CustomField1"
                        End If
                        If ip.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", ip.CustomField2))
                            insertCMD += ",CustomField2=:CustomField2"
                        End If
                        If ip.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", ip.CustomField3))
                            insertCMD += ",CustomField3=:CustomField3"
                        End If
                        If ip.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", ip.CustomField4))
                            insertCMD += ",CustomField4=:CustomField4"
                        End If
                        If ip.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", ip.CustomField5))
                            insertCMD += ",CustomField5=:CustomField5"
                        End If
                        If ip.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", ip.CustomField6))
                            insertCMD += ",CustomField6=:CustomField6"
                        End If
                        If ip.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", ip.CustomField7))
                            insertCMD += ",CustomField7=:CustomField7"
                        End If
                        If ip.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", ip.CustomField8))
                            insertCMD += ",CustomField8=:CustomField8"
                        End If
                        If ip.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", ip.CustomField9))
                            insertCMD += ",CustomField9=:CustomField9"
                        End If
                        If ip.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", ip.CustomField10))
                            insertCMD += ",CustomField10=:CustomField10"
                        End If
                        If ip.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", ip.CustomField11))
                            insertCMD += ",CustomField11=:CustomField11"
                        End If
                        If ip.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", ip.CustomField12))
                            insertCMD += ",CustomField12=:CustomField12"
                        End If
                        If ip.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", ip.CustomField13))
                            insertCMD += ",CustomField13=:CustomField13"
                        End If
                        If ip.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", ip.CustomField14))
                            insertCMD += ",CustomField14=:CustomField14"
                        End If
                        If ip.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", ip.CustomField15))
                            insertCMD += ",CustomField15=:CustomField15"
                        End If
                        ' LSData is always written as an empty string. Every UPDATE therefore
                        ' clears that column, and the SET list is never empty even when every
                        ' optional field is blank.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        insertCMD += ",LSData=:LSData"
                        If ip.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", ip.UserData))
                            insertCMD += ",UserData=:UserData"
                        End If

                        ' Added last because its placeholder sits in the WHERE clause, after all
                        ' SET placeholders. If(ip.ListID, "") binds an empty string when ListID is
                        ' Nothing.
                        .Parameters.Add(New OracleParameter("ListID", If(ip.ListID, "")))
                        insertCMD += " WHERE ListID=:ListID"
                        ' Worked case: with TimeCreated blank and only Name set, the text is
                        ' "UPDATE itempayment Set ,Name=:Name,LSData=:LSData WHERE
                        ' ListID=:ListID". This Replace turns "Set ," into "Set ". With every
                        ' field blank it gives "Set LSData=:LSData".
                        insertCMD = insertCMD.Replace("Set ,", "Set ")

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = insertCMD
                    End With
                    ' Runs on oConnOracle as it stands; this method never opens or closes the
                    ' connection.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    ' Counted once ExecuteNonQuery returns, whether or not the WHERE clause
                    ' matched a row.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    fieldCMD = ""
                    valueCMD = ""
                    ' INSERT path: column names and placeholders are built in two parallel
                    ' strings, so the Nth column lines up with the Nth placeholder and the Nth
                    ' parameter added.
                    insertCMD = "INSERT INTO itempayment ( "

                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        ' ListID is the only field added without a leading comma. If it is blank,
                        ' the next field starts with a comma that TrimStart removes when the
                        ' statement is assembled.
                        If ip.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", ip.ListID))
                            fieldCMD += "ListID"
                            valueCMD += ":ListID"
                        End If
                        If ip.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(ip.TimeCreated)))
                            fieldCMD += ",TimeCreated"
                            valueCMD += ",:TimeCreated"
                        End If
                        If ip.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(ip.TimeModified)))
                            fieldCMD += ",TimeModified"
                            valueCMD += ",:TimeModified"
                        End If
                        If ip.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", ip.EditSequence))
                            fieldCMD += ",EditSequence"
                            valueCMD += ",:EditSequence"
                        End If
                        If ip.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", ip.Name))
                            fieldCMD += ",Name"
                            valueCMD += ",:Name"
                        End If
                        If ip.BarCodeValue <> "" Then
                            .Parameters.Add(New OracleParameter("BarCodeValue", ip.BarCodeValue))
                            fieldCMD += ",BarCodeValue"
                            valueCMD += ",:BarCodeValue"
                        End If
                        If ip.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", ip.IsActive))
                            fieldCMD += ",IsActive"
                            valueCMD += ",:IsActive"
                        End If
                        If ip.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", ip.ClassRef_ListID))
                            fieldCMD += ",ClassRef_ListID"
                            valueCMD += ",:ClassRef_ListID"
                        End If
                        If ip.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", ip.ClassRef_FullName))
                            fieldCMD += ",ClassRef_FullName"
                            valueCMD += ",:ClassRef_FullName"
                        End If
                        If ip.ItemDesc <> "" Then
                            .Parameters.Add(New OracleParameter("ItemDesc", ip.ItemDesc))
                            fieldCMD += ",ItemDesc"
                            valueCMD += ",:ItemDesc"
                        End If
                        If ip.DepositToAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("DepositToAccountRef_ListID", ip.DepositToAccountRef_ListID))
                            fieldCMD += ",DepositToAccountRef_ListID"
                            valueCMD += ",:DepositToAccountRef_ListID"
                        End If
                        If ip.DepositToAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("DepositToAccountRef_FullName", ip.DepositToAccountRef_FullName))
                            fieldCMD += ",DepositToAccountRef_FullName"
                            valueCMD += ",:DepositToAccountRef_FullName"
                        End If
                        If ip.PaymentMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PaymentMethodRef_ListID", ip.PaymentMethodRef_ListID))
                            fieldCMD += ",PaymentMethodRef_ListID"
                            valueCMD += ",:PaymentMethodRef_ListID"
                        End If
                        If ip.PaymentMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PaymentMethodRef_FullName", ip.PaymentMethodRef_FullName))
                            fieldCMD += ",PaymentMethodRef_FullName"
                            valueCMD += ",:PaymentMethodRef_FullName"
                        End If
                        If ip.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", ip.ExternalGUID))
                            fieldCMD += ",ExternalGUID"
                            valueCMD += ",:ExternalGUID"
                        End If

                        If ip.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField1", ip.CustomField1))
                            fieldCMD += ",CustomField1"
                            valueCMD += ",:CustomField1"
                        End If
                        If ip.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", ip.CustomField2))
                            fieldCMD += ",CustomField2"
                            valueCMD += ",:CustomField2"
                        End If
                        If ip.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", ip.CustomField3))
                            fieldCMD += ",CustomField3"
                            valueCMD += ",:CustomField3"
                        End If
                        If ip.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", ip.CustomField4))
                            fieldCMD += ",CustomField4"
                            valueCMD += ",:CustomField4"
                        End If
                        If ip.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", ip.CustomField5))
                            fieldCMD += ",CustomField5"
                            valueCMD += ",:CustomField5"
                        End If
                        If ip.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", ip.CustomField6))
                            fieldCMD += ",CustomField6"
                            valueCMD += ",:CustomField6"
                        End If
                        If ip.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", ip.CustomField7))
                            fieldCMD += ",CustomField7"
                            valueCMD += ",:CustomField7"
                        End If
                        If ip.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", ip.CustomField8))
                            fieldCMD += ",CustomField8"
                            valueCMD += ",:CustomField8"
                        End If
                        If ip.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", ip.CustomField9))
                            fieldCMD += ",CustomField9"
                            valueCMD += ",:CustomField9"
                        End If
                        If ip.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", ip.CustomField10))
                            fieldCMD += ",CustomField10"
                            valueCMD += ",:CustomField10"
                        End If
                        If ip.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", ip.CustomField11))
                            fieldCMD += ",CustomField11"
                            valueCMD += ",:CustomField11"
                        End If
                        If ip.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", ip.CustomField12))
                            fieldCMD += ",CustomField12"
                            valueCMD += ",:CustomField12"
                        End If
                        If ip.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", ip.CustomField13))
                            fieldCMD += ",CustomField13"
                            valueCMD += ",:CustomField13"
                        End If
                        If ip.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", ip.CustomField14))
                            fieldCMD += ",CustomField14"
                            valueCMD += ",:CustomField14"
                        End If
                        If ip.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", ip.CustomField15))
                            fieldCMD += ",CustomField15"
                            valueCMD += ",:CustomField15"
                        End If

                        ' Unlike the UPDATE path, LSData is not included in the column list for a
                        ' new row.
                        If ip.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", ip.UserData))
                            fieldCMD += ",UserData"
                            valueCMD += ",:UserData"
                        End If

                        ' Example: ListID "L1" and Name "N" give fieldCMD "ListID,Name" and
                        ' valueCMD ":ListID,:Name". The text becomes "INSERT INTO itempayment (
                        ' ListID,Name ) VALUES ( :ListID,:Name )". TrimStart changes something
                        ' only when ListID was blank.
                        insertCMD += fieldCMD.TrimStart(","c) & " ) VALUES ( " & valueCMD.TrimStart(","c) & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = insertCMD
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsAdded += 1

                End If

            Catch ex As Exception
                ' When a statement throws, the Dispose inside the Try is skipped, so the command
                ' created for this record is released here.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' The log line carries the ListID and whatever SQL text had been built when the
                ' error hit. That text is empty if the failure came from the COUNT query.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & ip.ListID & ". " & insertCMD & " " & ex.Message, gMyName, False)
                ' The exception is not rethrown, so the For Each continues with the next record.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
            End Try
        Next

        ' use the name and listid fields to build items table
        For Each ip As ItemPayment In _itemPaymentList
            ' try insert new record
            Try
                ' Second pass over the same list. It starts only after every record has been
                ' through the itempayment pass, and a cancel here stops it midway.
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Runs DeleteListRecordFromDB on items for this ListID before inserting, because
                ' the insert below does no existence check of its own.
                DeleteListRecordFromDB("items", ip.ListID, False)
                fieldCMD = ""
                valueCMD = ""
                insertCMD = "INSERT INTO items ( "
                commandOracle = New OracleCommand()
                With commandOracle
                    .Parameters.Clear()
                    ' Same assembly pattern as the itempayment INSERT: parallel column and
                    ' placeholder strings, with parameters added in placeholder order.
                    If ip.ListID <> "" Then
                        .Parameters.Add(New OracleParameter("ListID", ip.ListID))
                        fieldCMD += "ListID"
                        valueCMD += ":ListID"
                    End If


                    ' The record's Name is stored in the items table's FullName column.
                    If ip.Name <> "" Then
                        .Parameters.Add(New OracleParameter("FullName", ip.Name))
                        fieldCMD += ",FullName"
                        valueCMD += ",:FullName"
                    End If

                    ' TableNameDB is always written. Even a record with blank ListID and Name
                    ' gives a valid list, since ",TableName" is trimmed to "TableName".
                    .Parameters.Add(New OracleParameter("TableName", TableNameDB))
                    fieldCMD += ",TableName"
                    valueCMD += ",:TableName"

                    If ip.BarCodeValue <> "" Then
                        .Parameters.Add(New OracleParameter("BarCodeValue", ip.BarCodeValue))
                        fieldCMD += ",BarCodeValue"
                        valueCMD += ",:BarCodeValue"
                    End If
                    If ip.ExternalGUID <> "" Then
                        .Parameters.Add(New OracleParameter("ExternalGUID", ip.ExternalGUID))
                        fieldCMD += ",ExternalGUID"
                        valueCMD += ",:ExternalGUID"
                    End If

                    insertCMD += fieldCMD.TrimStart(","c) & " ) VALUES ( " & valueCMD.TrimStart(","c) & " )"

                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = insertCMD
                End With
                ' A new command is created, executed and disposed for each record, just as in the
                ' first pass.
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
            Catch ex As Exception

                ' Failures in this pass follow the same pattern: dispose the command, log the
                ' ListID and SQL text, report through NewError, and continue with the next record.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & ip.ListID & ". " & insertCMD & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Parses an ItemPayment response and passes every ItemPaymentRet node to WalkItemPaymentRet
    ''' together with the list. The optional arguments choose the XML source and which response
    ''' element to look for. With none given, it reads gResponse and looks for ItemPaymentQueryRs.
    ''' </summary>
    Private Sub WalkItemPaymentQueryRs(ByVal _itemPaymentList As List(Of ItemPayment), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)

        Try
            ' Returns without raising CancelEvent, unlike OraclePopulate.
            If gCancel = True Then Exit Sub
            Dim doc As New XmlDocument

            ' A non-empty _Response takes precedence; an empty string falls back to the shared
            ' gResponse text. Malformed XML throws and is logged below.
            If _Response <> "" Then
                doc.LoadXml(_Response)
            Else
                doc.LoadXml(gResponse)
            End If
            Dim responseList As XmlNodeList
            ' _AddRs is tested first, so passing both flags as True searches for ItemPaymentAddRs.
            If _AddRs = True Then responseList = doc.GetElementsByTagName("ItemPaymentAddRs") Else If _ModRs = True Then responseList = doc.GetElementsByTagName("ItemPaymentModRs") Else responseList = doc.GetElementsByTagName("ItemPaymentQueryRs")


            ' When no matching element exists, nothing is parsed and no error is logged.
            If responseList.Count > 0 Then
                ' Only the first matching element is used, and it is stored in the shared
                ' gResponseNode rather than in a local.
                gResponseNode = responseList.Item(0)
                ' gStatusCode is shared state set outside this method. A negative code skips the
                ' records, and text that Convert.ToInt32 cannot parse throws into the Catch block.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The XPath starts with //, which searches from the document root. It returns
                    ' every ItemPaymentRet in the document, not only those inside gResponseNode.
                    Dim rList As XmlNodeList = gResponseNode.SelectNodes("//ItemPaymentRet")
                    Dim r As Integer
                    For r = 0 To rList.Count - 1
                        ' Cancel is checked before each node, so whatever WalkItemPaymentRet did
                        ' for earlier nodes is kept.
                        If gCancel = True Then Exit Sub
                        Dim rNode As XmlNode = rList.Item(r)
                        Call WalkItemPaymentRet(rNode, _itemPaymentList)
                    Next
                End If
            End If
        Catch ex As Exception
            ' An exception anywhere in the walk, including one from WalkItemPaymentRet, stops it
            ' for the remaining nodes. The exception is logged, reported through NewError and not
            ' rethrown.
            glog.LogEntry(gError, "Error Parsing ItemPayment Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemPaymentQueryRs", ex.Message, "", Nothing)
        End Try


    End Sub

End Class
