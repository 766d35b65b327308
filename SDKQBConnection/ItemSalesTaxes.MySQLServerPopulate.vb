' Copies a list of item sales tax records into a MySQL database in two passes over the same list.
' The first pass upserts each record into the table named by TableNameDB. A COUNT by ListID
' chooses between an UPDATE and an INSERT, and both statements are built only from the record's
' non-empty string fields. The second pass writes one row per record into the items table, tagged
' with TableNameDB, after removing any existing row for that ListID. Both passes share the class's
' commandMySQL and oConnMySQL, which must already be open, check gCancel before each record, and
' log a failing record before moving on to the next.
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class ItemSalesTaxes

    '***********************************************
    '*
    '*   MySQL Server Population
    '*
    '***********************************************
    Private Sub MySQLServerPopulate(ByVal _itemSalesTaxList As List(Of ItemSalesTax))

        Dim querystringCount As String = ""
        Dim querystring As String = ""
        Dim querystringInsert1 As String = ""
        Dim querystringInsert2 As String = ""
        ' gID holds the COUNT result and is declared once outside the loop, so it changes only
        ' when the count query runs. When the condition below is false, it keeps 0, or whatever an
        ' earlier record's count left in it, and that value alone picks update or insert.
        Dim gID As Object = 0
        For Each itemSalesTax In _itemSalesTaxList
            Try
                ' Cancelling here leaves the whole sub, so the items pass below is skipped as
                ' well. Each earlier statement ran on its own, so records already written stay in
                ' the database.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The counter goes up before the write is tried, so the progress event reports
                ' attempted records, failures included.
                gRecordSent += 1
                ' Clearing querystring means a failure in the count query is logged with an empty
                ' statement, because the count uses querystringCount instead.
                querystring = ""
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Look for existing record if not sending as log or updating just this item
                If gSupportUserDataField Or (gAppendData = "") Or mRefreshing Then
                    ' Only the ListID value is passed as a parameter; the table name is joined
                    ' into the text directly.
                    querystringCount = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(querystringCount, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", itemSalesTax.ListID)
                    ' ExecuteScalar returns the count as an Object, so the comparison with 0 below
                    ' relies on late binding.
                    gID = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If
                ' A count of 1 or more takes the update branch, and 0 takes the insert branch. For
                ' example, a ListID already stored once gives 1, so its columns are overwritten
                ' instead of a second row being added.
                If gID > 0 Then
                    'Update
                    querystring = "UPDATE " & TableNameDB & " Set "
                    ' Each field is added only when its string is non-empty, so an empty field
                    ' leaves the stored column as it is instead of blanking it.
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        ' Every later assignment adds a leading comma, which is removed once the
                        ' SET list is built when TimeCreated is absent.
                        If itemSalesTax.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws, and the Catch below skips this record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSalesTax.TimeCreated))
                            querystring = querystring & "TimeCreated=@TimeCreated"
                        End If
                        If itemSalesTax.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSalesTax.TimeModified))
                            querystring = querystring & ",TimeModified=@TimeModified"
                        End If
                        If itemSalesTax.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemSalesTax.EditSequence)
                            querystring = querystring & ",EditSequence=@EditSequence"
                        End If
                        If itemSalesTax.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemSalesTax.Name)
                            querystring = querystring & ",Name=@Name"
                        End If
                        If itemSalesTax.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemSalesTax.BarCodeValue)
                            querystring = querystring & ",BarCodeValue=@BarCodeValue"
                        End If
                        If itemSalesTax.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case. Any
                            ' other text throws, and the record is skipped by the Catch.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemSalesTax.IsActive))
                            querystring = querystring & ",IsActive=@IsActive"
                        End If
                        If itemSalesTax.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", itemSalesTax.ClassRef_ListID)
                            querystring = querystring & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If itemSalesTax.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", itemSalesTax.ClassRef_FullName)
                            querystring = querystring & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If itemSalesTax.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemSalesTax.ItemDesc)
                            querystring = querystring & ",ItemDesc=@ItemDesc"
                        End If
                        If itemSalesTax.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.AddWithValue("@IsUsedOnPurchaseTransaction", Convert.ToBoolean(itemSalesTax.IsUsedOnPurchaseTransaction))
                            querystring = querystring & ",IsUsedOnPurchaseTransaction=@IsUsedOnPurchaseTransaction"
                        End If
                        If itemSalesTax.TaxRate <> "" Then
                            ' The invariant culture makes "8.25" read as 8.25 whatever the
                            ' machine's locale, so a comma decimal separator is not expected here.
                            .Parameters.AddWithValue("@TaxRate", Convert.ToDecimal(itemSalesTax.TaxRate, Globalization.CultureInfo.InvariantCulture))
                            querystring = querystring & ",TaxRate=@TaxRate"
                        End If
                        If itemSalesTax.TaxVendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", itemSalesTax.TaxVendorRef_ListID)
                            querystring = querystring & ",TaxVendorRef_ListID=@TaxVendorRef_ListID"
                        End If
                        If itemSalesTax.TaxVendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", itemSalesTax.TaxVendorRef_FullName)
                            querystring = querystring & ",TaxVendorRef_FullName=@TaxVendorRef_FullName"
                        End If
                        If itemSalesTax.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", itemSalesTax.SalesTaxReturnLineRef_ListID)
                            querystring = querystring & ",SalesTaxReturnLineRef_ListID=@SalesTaxReturnLineRef_ListID"
                        End If
                        If itemSalesTax.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", itemSalesTax.SalesTaxReturnLineRef_FullName)
                            querystring = querystring & ",SalesTaxReturnLineRef_FullName=@SalesTaxReturnLineRef_FullName"
                        End If
                        If itemSalesTax.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemSalesTax.ExternalGUID)
                            querystring = querystring & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is always written as an empty string. That also guarantees the
                        ' SET list has at least one assignment even when every optional field is
                        ' empty.
                        .Parameters.AddWithValue("@LSData", "")
                        querystring = querystring & ",LSData=@LSData"
                        ' For example, with TimeCreated empty and Name "State", the text "Set
                        ' ,Name=@Name,LSData=@LSData" becomes "Set Name=@Name,LSData=@LSData". The
                        ' replace runs before UserData is added, which is safe because UserData
                        ' always follows LSData and needs its comma.
                        querystring = querystring.Replace("Set ,", "Set ")
                        If itemSalesTax.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemSalesTax.UserData)
                            querystring = querystring & ",UserData=@UserData"
                        End If
                        ' A Nothing ListID becomes an empty string. ListID only selects the row
                        ' and is never part of the SET list.
                        .Parameters.AddWithValue("@ListID", If(itemSalesTax.ListID, ""))
                        querystring = querystring & " WHERE ListID=@ListID"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = querystring
                    End With
                    ' The counter is raised only after the statement succeeds, because a throw
                    ' jumps straight to the Catch.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Insert
                    querystringInsert1 = ""
                    querystringInsert2 = ""
                    ' Unlike the update, the insert column list never includes LSData.
                    querystring = "INSERT INTO " & TableNameDB & " ( "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        ' ListID goes first with no leading comma, and every later column adds
                        ' one. Without ListID the leading comma is trimmed when the statement is
                        ' put together.
                        If itemSalesTax.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", itemSalesTax.ListID)
                            querystringInsert1 = querystringInsert1 & "ListID"
                            querystringInsert2 = querystringInsert2 & "@ListID"
                        End If
                        If itemSalesTax.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemSalesTax.TimeCreated))
                            querystringInsert1 = querystringInsert1 & ",TimeCreated"
                            querystringInsert2 = querystringInsert2 & ",@TimeCreated"
                        End If
                        If itemSalesTax.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemSalesTax.TimeModified))
                            querystringInsert1 = querystringInsert1 & ",TimeModified"
                            querystringInsert2 = querystringInsert2 & ",@TimeModified"
                        End If
                        If itemSalesTax.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itemSalesTax.EditSequence)
                            querystringInsert1 = querystringInsert1 & ",EditSequence"
                            querystringInsert2 = querystringInsert2 & ",@EditSequence"
                        End If
                        If itemSalesTax.Name <> "" Then
                            .Parameters.AddWithValue("@Name", itemSalesTax.Name)
                            querystringInsert1 = querystringInsert1 & ",Name"
                            querystringInsert2 = querystringInsert2 & ",@Name"
                        End If
                        If itemSalesTax.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", itemSalesTax.BarCodeValue)
                            querystringInsert1 = querystringInsert1 & ",BarCodeValue"
                            querystringInsert2 = querystringInsert2 & ",@BarCodeValue"
                        End If
                        If itemSalesTax.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemSalesTax.IsActive))
                            querystringInsert1 = querystringInsert1 & ",IsActive"
                            querystringInsert2 = querystringInsert2 & ",@IsActive"
                        End If
                        If itemSalesTax.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", itemSalesTax.ClassRef_ListID)
                            querystringInsert1 = querystringInsert1 & ",ClassRef_ListID"
                            querystringInsert2 = querystringInsert2 & ",@ClassRef_ListID"
                        End If
                        If itemSalesTax.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", itemSalesTax.ClassRef_FullName)
                            querystringInsert1 = querystringInsert1 & ",ClassRef_FullName"
                            querystringInsert2 = querystringInsert2 & ",@ClassRef_FullName"
                        End If
                        If itemSalesTax.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", itemSalesTax.ItemDesc)
                            querystringInsert1 = querystringInsert1 & ",ItemDesc"
                            querystringInsert2 = querystringInsert2 & ",@ItemDesc"
                        End If
                        If itemSalesTax.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.AddWithValue("@IsUsedOnPurchaseTransaction", Convert.ToBoolean(itemSalesTax.IsUsedOnPurchaseTransaction))
                            querystringInsert1 = querystringInsert1 & ",IsUsedOnPurchaseTransaction"
                            querystringInsert2 = querystringInsert2 & ",@IsUsedOnPurchaseTransaction"
                        End If
                        If itemSalesTax.TaxRate <> "" Then
                            .Parameters.AddWithValue("@TaxRate", Convert.ToDecimal(itemSalesTax.TaxRate, Globalization.CultureInfo.InvariantCulture))
                            querystringInsert1 = querystringInsert1 & ",TaxRate"
                            querystringInsert2 = querystringInsert2 & ",@TaxRate"
                        End If
                        If itemSalesTax.TaxVendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", itemSalesTax.TaxVendorRef_ListID)
                            querystringInsert1 = querystringInsert1 & ",TaxVendorRef_ListID"
                            querystringInsert2 = querystringInsert2 & ",@TaxVendorRef_ListID"
                        End If
                        If itemSalesTax.TaxVendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", itemSalesTax.TaxVendorRef_FullName)
                            querystringInsert1 = querystringInsert1 & ",TaxVendorRef_FullName"
                            querystringInsert2 = querystringInsert2 & ",@TaxVendorRef_FullName"
                        End If
                        If itemSalesTax.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", itemSalesTax.SalesTaxReturnLineRef_ListID)
                            querystringInsert1 = querystringInsert1 & ",SalesTaxReturnLineRef_ListID"
                            querystringInsert2 = querystringInsert2 & ",@SalesTaxReturnLineRef_ListID"
                        End If
                        If itemSalesTax.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", itemSalesTax.SalesTaxReturnLineRef_FullName)
                            querystringInsert1 = querystringInsert1 & ",SalesTaxReturnLineRef_FullName"
                            querystringInsert2 = querystringInsert2 & ",@SalesTaxReturnLineRef_FullName"
                        End If
                        If itemSalesTax.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itemSalesTax.ExternalGUID)
                            querystringInsert1 = querystringInsert1 & ",ExternalGUID"
                            querystringInsert2 = querystringInsert2 & ",@ExternalGUID"
                        End If
                        If itemSalesTax.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itemSalesTax.UserData)
                            querystringInsert1 = querystringInsert1 & ",UserData"
                            querystringInsert2 = querystringInsert2 & ",@UserData"
                        End If
                        ' TrimStart removes the leading comma left when ListID is empty. For
                        ' example, with no ListID and only Name "County", ",Name" and ",@Name"
                        ' become "Name" and "@Name". Both lists come from the same If blocks, so
                        ' columns and parameters always line up in the same order.
                        querystring = querystring & querystringInsert1.TrimStart(","c) & " ) VALUES ( " & querystringInsert2.TrimStart(","c) & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = querystring
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The command built for this record is disposed before logging. The logged
                ' querystring is whatever had been built when the failure happened, which can be
                ' only part of a statement.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & itemSalesTax.ListID & ". " & querystring & " " & ex.Message, gMyName, False)
                ' The error is recorded against TableNameQB, and the loop goes on to the next
                ' record, so one bad record does not stop the rest.
                NewError(TableNameQB, "Populating MySQL sever db", ex.Message, "", Nothing)
            End Try
        Next
        ' This second pass walks the full list again, including records whose first-pass write
        ' failed. It raises no RecordEvent and does not touch gRecordSent.
        For Each item In _itemSalesTaxList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                ' The status event is raised before this check, so a cancel still shows the items
                ' status once.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    ' Exit For ends only this pass, and the sub then returns.
                    Exit For
                End If
                ''Delete List record if exists
                DeleteListRecordFromDB("items", item.ListID, False)
                ' The insert always follows the delete with no count check, unlike the first pass,
                ' so each ListID is written fresh every time.
                querystringInsert1 = ""
                querystringInsert2 = ""

                querystring = "INSERT INTO items ( "
                commandMySQL = New MySqlCommand()
                With commandMySQL
                    .Parameters.Clear()
                    If item.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", item.ListID)
                        querystringInsert1 = querystringInsert1 & "ListID"
                        querystringInsert2 = querystringInsert2 & "@ListID"
                    End If
                    If item.Name <> "" Then
                        ' The record's Name is stored in the items table's FullName column.
                        .Parameters.AddWithValue("@FullName", item.Name)
                        querystringInsert1 = querystringInsert1 & ",FullName"
                        querystringInsert2 = querystringInsert2 & ",@FullName"
                    End If

                    ' TableName is always written, so the column list is never empty. Its value is
                    ' the same TableNameDB the first pass wrote to.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    querystringInsert1 = querystringInsert1 & ",TableName"
                    querystringInsert2 = querystringInsert2 & ",@TableName"


                    If item.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", item.BarCodeValue)
                        querystringInsert1 = querystringInsert1 & ",BarCodeValue"
                        querystringInsert2 = querystringInsert2 & ",@BarCodeValue"
                    End If
                    If item.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                        querystringInsert1 = querystringInsert1 & ",ExternalGUID"
                        querystringInsert2 = querystringInsert2 & ",@ExternalGUID"
                    End If
                    ' With ListID empty, ",FullName,TableName" trims to "FullName,TableName", and
                    ' the value list trims in step with it.
                    querystring = querystring & querystringInsert1.TrimStart(","c) & " ) VALUES ( " & querystringInsert2.TrimStart(","c) & " )"

                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = querystring
                End With
                ' No row counter is raised here, so gRowsAdded and gRowsUpdated reflect the first
                ' pass only.
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()

            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The ListID in the message identifies which items row failed. The statement text
                ' shows which optional columns had been included.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & item.ListID & ". " & querystring & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
End Class
