' Copies a list of sales-tax items into an Access database through OleDb in two passes. The first
' pass upserts each record into the table named by TableNameDB: it updates the row when one with
' the same ListID exists and inserts one otherwise. The second pass deletes and re-inserts each
' record's summary row in the shared items table. Both passes build their SQL one column at a
' time, skip blank fields, and share the commandAccess field, the gCancel flag and the progress
' and row counters with the rest of the class. A record that fails is logged and reported through
' NewError, and the loop moves on to the next record.
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data
Imports SDKDatabase.clsDatabase

Partial Public Class ItemSalesTaxes

    ''' <summary>
    ''' Every command runs on oConnAccess, so it must be open before this is called. OleDb binds
    ''' parameters by position, not by name, so each AddWithValue call below is made in the same
    ''' order as its placeholder appears in the SQL text. Reordering one without the other writes
    ''' values into the wrong columns.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _itemSalesTaxList As List(Of ItemSalesTax))
        Dim sSQL As String = ""
        Dim sqlStmt As String = ""
        Dim sqlFields As String = ""
        Dim sqlValues As String = ""
        ' Holds the COUNT(*) result as an Object. It is declared outside the loop, so when the
        ' existence check below is skipped it keeps the value from the last check that ran,
        ' starting at 0.
        Dim exist As Object = 0
        'add records to Access DB
        For Each so As ItemSalesTax In _itemSalesTaxList
            Try
                ' Checked once per record, so a cancel takes effect between records. Exit Sub also
                ' skips the whole items pass below.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Counted before the write, so records that later fail are still included in
                ' gRecordSent.
                gRecordSent += 1
                sqlStmt = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup runs only in these modes. Otherwise the branch below is
                ' chosen by whatever exist already holds.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    sSQL = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(sSQL, oConnAccess)
                    ' If maps a Nothing ListID to an empty string, so the parameter always has a
                    ' value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(so.ListID, ""))
                    exist = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If
                If exist > 0 Then
                    sqlStmt = "UPDATE " & TableNameDB & " Set "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' In VB a Nothing string compares equal to "", so null and empty fields
                        ' are both left out and their columns keep their stored values.
                        ' TimeCreated is the only clause written without a leading comma; the
                        ' Replace below handles the case where it is absent.
                        If so.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws, and the Catch skips the record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(so.TimeCreated))
                            sqlStmt &= "TimeCreated=@TimeCreated"
                        End If
                        If so.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(so.TimeModified))
                            sqlStmt &= ",TimeModified=@TimeModified"
                        End If
                        If so.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", so.EditSequence)
                            sqlStmt &= ",EditSequence=@EditSequence"
                        End If
                        If so.Name <> "" Then
                            .Parameters.AddWithValue("@Name", so.Name)
                            sqlStmt &= ",Name=@Name"
                        End If
                        If so.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", so.BarCodeValue)
                            sqlStmt &= ",BarCodeValue=@BarCodeValue"
                        End If
                        If so.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case.
                            ' Other text, such as "1", throws and the record is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(so.IsActive))
                            sqlStmt &= ",IsActive=@IsActive"
                        End If
                        If so.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", so.ClassRef_ListID)
                            sqlStmt &= ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If so.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", so.ClassRef_FullName)
                            sqlStmt &= ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If so.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", so.ItemDesc)
                            sqlStmt &= ",ItemDesc=@ItemDesc"
                        End If
                        If so.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.AddWithValue("@IsUsedOnPurchaseTransaction", Convert.ToBoolean(so.IsUsedOnPurchaseTransaction))
                            sqlStmt &= ",IsUsedOnPurchaseTransaction=@IsUsedOnPurchaseTransaction"
                        End If
                        If so.TaxRate <> "" Then
                            ' Convert.ToDecimal parses with the invariant culture. Text it cannot
                            ' read throws, and the record is skipped.
                            .Parameters.AddWithValue("@TaxRate", Convert.ToDecimal(so.TaxRate, Globalization.CultureInfo.InvariantCulture))
                            sqlStmt &= ",TaxRate=@TaxRate"
                        End If
                        If so.TaxVendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", so.TaxVendorRef_ListID)
                            sqlStmt &= ",TaxVendorRef_ListID=@TaxVendorRef_ListID"
                        End If
                        If so.TaxVendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", so.TaxVendorRef_FullName)
                            sqlStmt &= ",TaxVendorRef_FullName=@TaxVendorRef_FullName"
                        End If
                        If so.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", so.SalesTaxReturnLineRef_ListID)
                            sqlStmt &= ",SalesTaxReturnLineRef_ListID=@SalesTaxReturnLineRef_ListID"
                        End If
                        If so.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", so.SalesTaxReturnLineRef_FullName)
                            sqlStmt &= ",SalesTaxReturnLineRef_FullName=@SalesTaxReturnLineRef_FullName"
                        End If
                        If so.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", so.ExternalGUID)
                            sqlStmt &= ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is written on every update, so the column is blanked each time.
                        ' It also keeps the SET list from ever being empty, even when every
                        ' optional field is blank.
                        .Parameters.AddWithValue("@LSData", "")
                        sqlStmt &= ",LSData=@LSData"
                        ' When TimeCreated is blank, the first clause starts with a comma: "UPDATE
                        ' t Set ,TimeModified=@TimeModified" becomes "UPDATE t Set
                        ' TimeModified=@TimeModified". UserData is appended after this step, but
                        ' LSData always comes before it, so it can never be first.
                        sqlStmt = sqlStmt.Replace("Set ,", "Set ")
                        If so.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", so.UserData)
                            sqlStmt &= ",UserData=@UserData"
                        End If

                        ' @ListID is added last because its placeholder is the last one in the
                        ' statement, in the WHERE clause.
                        .Parameters.AddWithValue("@ListID", If(so.ListID, ""))
                        sqlStmt &= " WHERE ListID=@ListID"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlStmt
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after ExecuteNonQuery returns without throwing. The number of
                    ' rows it reports as affected is not checked.
                    gRowsUpdated += 1
                Else
                    ' Both lists are reset because these variables are shared by every record in
                    ' the loop.
                    sqlFields = ""
                    sqlValues = ""
                    sqlStmt = "INSERT INTO " & TableNameDB & " ( "

                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID is written without a leading comma. When it is blank, the first
                        ' field added starts with a comma, and the TrimStart calls below remove
                        ' it.
                        If so.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", so.ListID)
                            sqlFields &= "ListID"
                            sqlValues &= "@ListID"
                        End If
                        If so.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(so.TimeCreated))
                            sqlFields &= ",TimeCreated"
                            sqlValues &= ",@TimeCreated"
                        End If
                        If so.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(so.TimeModified))
                            sqlFields &= ",TimeModified"
                            sqlValues &= ",@TimeModified"
                        End If
                        If so.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", so.EditSequence)
                            sqlFields &= ",EditSequence"
                            sqlValues &= ",@EditSequence"
                        End If
                        If so.Name <> "" Then
                            .Parameters.AddWithValue("@Name", so.Name)
                            sqlFields &= ",Name"
                            sqlValues &= ",@Name"
                        End If
                        If so.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", so.BarCodeValue)
                            sqlFields &= ",BarCodeValue"
                            sqlValues &= ",@BarCodeValue"
                        End If
                        If so.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(so.IsActive))
                            sqlFields &= ",IsActive"
                            sqlValues &= ",@IsActive"
                        End If
                        If so.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", so.ClassRef_ListID)
                            sqlFields &= ",ClassRef_ListID"
                            sqlValues &= ",@ClassRef_ListID"
                        End If
                        If so.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", so.ClassRef_FullName)
                            sqlFields &= ",ClassRef_FullName"
                            sqlValues &= ",@ClassRef_FullName"
                        End If
                        If so.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", so.ItemDesc)
                            sqlFields &= ",ItemDesc"
                            sqlValues &= ",@ItemDesc"
                        End If
                        If so.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.AddWithValue("@IsUsedOnPurchaseTransaction", Convert.ToBoolean(so.IsUsedOnPurchaseTransaction))
                            sqlFields &= ",IsUsedOnPurchaseTransaction"
                            sqlValues &= ",@IsUsedOnPurchaseTransaction"
                        End If
                        If so.TaxRate <> "" Then
                            .Parameters.AddWithValue("@TaxRate", Convert.ToDecimal(so.TaxRate, Globalization.CultureInfo.InvariantCulture))
                            sqlFields &= ",TaxRate"
                            sqlValues &= ",@TaxRate"
                        End If
                        If so.TaxVendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", so.TaxVendorRef_ListID)
                            sqlFields &= ",TaxVendorRef_ListID"
                            sqlValues &= ",@TaxVendorRef_ListID"
                        End If
                        If so.TaxVendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", so.TaxVendorRef_FullName)
                            sqlFields &= ",TaxVendorRef_FullName"
                            sqlValues &= ",@TaxVendorRef_FullName"
                        End If
                        If so.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", so.SalesTaxReturnLineRef_ListID)
                            sqlFields &= ",SalesTaxReturnLineRef_ListID"
                            sqlValues &= ",@SalesTaxReturnLineRef_ListID"
                        End If
                        If so.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", so.SalesTaxReturnLineRef_FullName)
                            sqlFields &= ",SalesTaxReturnLineRef_FullName"
                            sqlValues &= ",@SalesTaxReturnLineRef_FullName"
                        End If
                        If so.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", so.ExternalGUID)
                            sqlFields &= ",ExternalGUID"
                            sqlValues &= ",@ExternalGUID"
                        End If

                        If so.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", so.UserData)
                            sqlFields &= ",UserData"
                            sqlValues &= ",@UserData"
                        End If
                        ' Example: with only Name and TaxRate set, sqlFields is ",Name,TaxRate"
                        ' and the statement becomes "INSERT INTO t ( Name,TaxRate ) VALUES (
                        ' @Name,@TaxRate )". Unlike the update, the insert does not write LSData.
                        sqlStmt &= sqlFields.TrimStart(","c) & " ) VALUES ( " & sqlValues.TrimStart(","c) & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlStmt
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' Disposes the command if one was created before the failure. The log entry
                ' includes the SQL built so far, and the loop continues with the next record.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & so.ListID & ". " & sqlStmt & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try

        Next
        'add records to items table
        For Each so As ItemSalesTax In _itemSalesTaxList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                ' Cancel is checked again for each record in this pass.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Removes any existing items row for this ListID, so the insert below replaces it
                ' instead of adding a duplicate. This runs for every record in the list, including
                ' records whose first-pass write failed.
                DeleteListRecordFromDB("items", so.ListID, False)

                sqlFields = ""
                sqlValues = ""
                ' The field and value lists are rebuilt from scratch for each record.
                sqlStmt = "INSERT INTO items ( "

                commandAccess = New OleDbCommand
                With commandAccess
                    .Parameters.Clear()
                    If so.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", so.ListID)
                        sqlFields &= "ListID"
                        sqlValues &= "@ListID"
                    End If

                    If so.Name <> "" Then
                        ' The record's Name is stored in the items table's FullName column.
                        .Parameters.AddWithValue("@FullName", so.Name)
                        sqlFields &= ",FullName"
                        sqlValues &= ",@FullName"
                    End If
                    ' TableName is always written, tagging the row with the table that holds the
                    ' full record. Because it is always present, the column list is never empty.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sqlFields &= ",TableName"
                    sqlValues &= ",@TableName"

                    If so.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", so.BarCodeValue)
                        sqlFields &= ",BarCodeValue"
                        sqlValues &= ",@BarCodeValue"
                    End If

                    If so.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", so.ExternalGUID)
                        sqlFields &= ",ExternalGUID"
                        sqlValues &= ",@ExternalGUID"
                    End If

                    ' Example: with only ListID and TableName set, the statement is "INSERT INTO
                    ' items ( ListID,TableName ) VALUES ( @ListID,@TableName )".
                    sqlStmt &= sqlFields.TrimStart(","c) & " ) VALUES ( " & sqlValues.TrimStart(","c) & " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = sqlStmt
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()

            Catch ex As Exception
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' A failure here skips only this record's items row. Its row from the first pass
                ' stays as written, and since the delete above may already have run, the record
                ' can be left with no items row.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & so.ListID & ". " & sqlStmt & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub
End Class
