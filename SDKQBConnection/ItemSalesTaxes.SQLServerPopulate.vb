' Copies a list of sales-tax items into a SQL Server table and then mirrors each one as a summary
' row in the shared "items" table. The first pass decides per item between UPDATE and INSERT from
' a row count on ListID, then builds a parameterised statement that holds only the fields with
' non-empty text. The second pass deletes the item's "items" row and inserts it again. Both passes
' use the shared commandSQL and oConnSQL, which is never opened here and so must already be open.
' Both passes check gCancel and raise progress events, and a failure on one item is logged and
' does not stop the loop.
Imports EDI.Constant
Imports System.Data.SqlClient
Imports DataAccessControl.DataAccess
Imports Enumerations

Partial Public Class ItemSalesTaxes

#Region "Delegates "



#End Region

#Region "Variables"

#Region "Database"


#End Region


#End Region

#Region "Methods"

#Region "Database Population"

    ''' <summary>
    ''' SQL SERVER DATABASE POPULATION
    ''' </summary>
    ''' <param name="_itemSalesTaxList"></param>
    ''' <remarks></remarks>
    Private Sub SQLServerPopulate(ByVal _itemSalesTaxList As List(Of ItemSalesTax))

        ' Holds the existence-check query. lSQLCommand holds the statement that is executed, and
        ' the catch block logs it with the error.
        Dim lSQLCmd As String = ""

        Dim lSqlCmdColName As String = ""
        Dim lSQLCommand As String = ""
        Dim lSqlCmdColValue As String = ""
        ' Declared as Object because ExecuteScalar returns a boxed value, so the later "> 0" test
        ' is resolved late-bound. It is not reset per item, which is why the skipped-check case
        ' described below reuses the previous result.
        Dim lCount As Object = 0


        ' First pass: each item becomes one UPDATE or one INSERT on TableNameDB. The Try sits
        ' inside the loop, so a conversion or SQL error on one item is logged and the loop moves
        ' on to the next item.
        For Each lObjItemSalesTax As ItemSalesTax In _itemSalesTaxList
            Try
                ' The cancel flag is checked before each item. Exit Sub also skips the whole
                ' second pass, so items written so far get no matching "items" row.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent grows once per item of this pass only, and it is sent with
                ' gtotalRecord as the progress pair. The second pass does not advance it.
                gRecordSent = gRecordSent + 1
                lSQLCommand = ""

                RaiseEvent StatusEvent("Sending to database: ItemSalesTax")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only when gSupportUserDataField is set, gAppendData
                ' is empty or a refresh is writing. When it is skipped, lCount keeps the previous item's result, or 0
                ' before any check. If it is skipped for every item, each item is inserted.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' Only the table name is concatenated into the query. The ListID goes in as a
                    ' parameter.
                    lSQLCmd = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(lSQLCmd, oConnSQL)
                    ' A ListID of Nothing is sent as an empty string so the parameter still
                    ' carries a value. With Nothing as its value, SqlClient treats the parameter
                    ' as not supplied.
                    commandSQL.Parameters.AddWithValue("@ListID", If(lObjItemSalesTax.ListID, ""))
                    ' COUNT(*) comes back as a boxed Integer. Any value of 1 or more selects the
                    ' UPDATE branch.
                    lCount = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If


                ' An UPDATE leaves untouched every column whose source text is empty, so the
                ' stored values are kept. An INSERT simply omits those columns.
                If lCount > 0 Then    'Update data
                    ' Each later assignment is appended with a leading comma. The first one
                    ' present therefore produces "Set ,", which the Replace below removes.
                    lSQLCommand = "UPDATE " & TableNameDB & " Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated and TimeModified go through Convert.ToDateTime with the
                        ' current culture. Text that does not parse throws, the item is skipped
                        ' and the error is logged.
                        If lObjItemSalesTax.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lObjItemSalesTax.TimeCreated))
                            lSQLCommand = lSQLCommand & "TimeCreated=@TimeCreated"
                        End If

                        ' Starting from here, every assignment begins with a comma whether or not
                        ' an earlier field was present. Example: with TimeCreated empty and
                        ' TimeModified set, the text becomes "Set ,TimeModified=@TimeModified".
                        If lObjItemSalesTax.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lObjItemSalesTax.TimeModified))
                            lSQLCommand = lSQLCommand & ",TimeModified=@TimeModified"
                        End If

                        If lObjItemSalesTax.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lObjItemSalesTax.EditSequence)
                            lSQLCommand = lSQLCommand & ",EditSequence=@EditSequence"
                        End If

                        If lObjItemSalesTax.Name <> "" Then
                            .Parameters.AddWithValue("@Name", lObjItemSalesTax.Name)
                            lSQLCommand = lSQLCommand & ",Name=@Name"
                        End If

                        If lObjItemSalesTax.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", lObjItemSalesTax.BarCodeValue)
                            lSQLCommand = lSQLCommand & ",BarCodeValue=@BarCodeValue"
                        End If

                        ' Convert.ToBoolean accepts "True" or "False" in any letter case. Other
                        ' text throws and sends the item to the catch block.
                        If lObjItemSalesTax.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(lObjItemSalesTax.IsActive))
                            lSQLCommand = lSQLCommand & ",IsActive=@IsActive"
                        End If

                        If lObjItemSalesTax.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", lObjItemSalesTax.ClassRef_ListID)
                            lSQLCommand = lSQLCommand & ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If lObjItemSalesTax.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", lObjItemSalesTax.ClassRef_FullName)
                            lSQLCommand = lSQLCommand & ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        If lObjItemSalesTax.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", lObjItemSalesTax.ItemDesc)
                            lSQLCommand = lSQLCommand & ",ItemDesc=@ItemDesc"
                        End If

                        If lObjItemSalesTax.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.AddWithValue("@IsUsedOnPurchaseTransaction", Convert.ToBoolean(lObjItemSalesTax.IsUsedOnPurchaseTransaction))
                            lSQLCommand = lSQLCommand & ",IsUsedOnPurchaseTransaction=@IsUsedOnPurchaseTransaction"
                        End If

                        ' The invariant culture makes "8.25" parse as 8.25 whatever the machine's
                        ' locale is, because the decimal separator is always a dot.
                        If lObjItemSalesTax.TaxRate <> "" Then
                            .Parameters.AddWithValue("@TaxRate", Convert.ToDecimal(lObjItemSalesTax.TaxRate, Globalization.CultureInfo.InvariantCulture))
                            lSQLCommand = lSQLCommand & ",TaxRate=@TaxRate"
                        End If

                        If lObjItemSalesTax.TaxVendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", lObjItemSalesTax.TaxVendorRef_ListID)
                            lSQLCommand = lSQLCommand & ",TaxVendorRef_ListID=@TaxVendorRef_ListID"
                        End If

                        If lObjItemSalesTax.TaxVendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", lObjItemSalesTax.TaxVendorRef_FullName)
                            lSQLCommand = lSQLCommand & ",TaxVendorRef_FullName=@TaxVendorRef_FullName"
                        End If


                        If lObjItemSalesTax.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", lObjItemSalesTax.SalesTaxReturnLineRef_ListID)
                            lSQLCommand = lSQLCommand & ",SalesTaxReturnLineRef_ListID=@SalesTaxReturnLineRef_ListID"
                        End If


                        If lObjItemSalesTax.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", lObjItemSalesTax.SalesTaxReturnLineRef_FullName)
                            lSQLCommand = lSQLCommand & ",SalesTaxReturnLineRef_FullName=@SalesTaxReturnLineRef_FullName"
                        End If

                        If lObjItemSalesTax.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lObjItemSalesTax.ExternalGUID)
                            lSQLCommand = lSQLCommand & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' LSData is always part of the UPDATE and is always set to an empty
                        ' string. This also guarantees that the SET list is never empty, even when
                        ' every optional field is blank.
                        .Parameters.AddWithValue("@LSData", "")
                        lSQLCommand = lSQLCommand & ",LSData=@LSData"
                        ' The leading comma can only appear directly after "Set ". Example: with
                        ' every optional field empty, "Set ,LSData=@LSData" becomes "Set
                        ' LSData=@LSData". The Replace runs before UserData is appended.
                        lSQLCommand = lSQLCommand.Replace("Set ,", "Set ")

                        ' UserData comes after the comma fix-up, so it always follows LSData with
                        ' a single comma.
                        If lObjItemSalesTax.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lObjItemSalesTax.UserData)
                            lSQLCommand = lSQLCommand & ",UserData=@UserData"
                        End If


                        ' The WHERE key uses the same Nothing-to-empty fallback as the existence
                        ' check, so the row that was counted is the row that gets updated.
                        .Parameters.AddWithValue("@ListID", If(lObjItemSalesTax.ListID, ""))
                        lSQLCommand = lSQLCommand & " WHERE ListID=@ListID"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = lSQLCommand
                    End With
                    ' gRowsUpdated is incremented only after ExecuteNonQuery returns. A failed
                    ' statement jumps to the catch block and is not counted.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsUpdated += 1

                Else
                    'Insert Data
                    lSqlCmdColName = ""
                    lSqlCmdColValue = ""
                    ' The column names and the parameter placeholders are built side by side, so
                    ' their order always matches in the final column list and VALUES list.
                    lSQLCommand = "INSERT INTO " & TableNameDB & " ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' In VB, a ListID of Nothing also equals "", so a missing ListID leaves
                        ' the column out of the INSERT instead of sending a null parameter.
                        If lObjItemSalesTax.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", lObjItemSalesTax.ListID)
                            lSqlCmdColName += "ListID"
                            lSqlCmdColValue += "@ListID"
                        End If

                        ' Every column after ListID starts with a comma. When ListID is absent,
                        ' both lists start with a comma, which the TrimStart below removes.
                        If lObjItemSalesTax.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lObjItemSalesTax.TimeCreated))
                            lSqlCmdColName = lSqlCmdColName & ",TimeCreated"
                            lSqlCmdColValue = lSqlCmdColValue & ",@TimeCreated"
                        End If

                        If lObjItemSalesTax.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lObjItemSalesTax.TimeModified))
                            lSqlCmdColName = lSqlCmdColName & ",TimeModified"
                            lSqlCmdColValue = lSqlCmdColValue & ",@TimeModified"
                        End If

                        If lObjItemSalesTax.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", lObjItemSalesTax.EditSequence)
                            lSqlCmdColName = lSqlCmdColName & ",EditSequence"
                            lSqlCmdColValue = lSqlCmdColValue & ",@EditSequence"
                        End If

                        If lObjItemSalesTax.Name <> "" Then
                            .Parameters.AddWithValue("@Name", lObjItemSalesTax.Name)
                            lSqlCmdColName = lSqlCmdColName & ",Name"
                            lSqlCmdColValue = lSqlCmdColValue & ",@Name"
                        End If

                        If lObjItemSalesTax.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", lObjItemSalesTax.BarCodeValue)
                            lSqlCmdColName = lSqlCmdColName & ",BarCodeValue"
                            lSqlCmdColValue = lSqlCmdColValue & ",@BarCodeValue"
                        End If

                        If lObjItemSalesTax.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(lObjItemSalesTax.IsActive))
                            lSqlCmdColName = lSqlCmdColName & ",IsActive"
                            lSqlCmdColValue = lSqlCmdColValue & ",@IsActive"
                        End If

                        If lObjItemSalesTax.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", lObjItemSalesTax.ClassRef_ListID)
                            lSqlCmdColName = lSqlCmdColName & ",ClassRef_ListID"
                            lSqlCmdColValue = lSqlCmdColValue & ",@ClassRef_ListID"
                        End If

                        If lObjItemSalesTax.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", lObjItemSalesTax.ClassRef_FullName)
                            lSqlCmdColName = lSqlCmdColName & ",ClassRef_FullName"
                            lSqlCmdColValue = lSqlCmdColValue & ",@ClassRef_FullName"
                        End If

                        If lObjItemSalesTax.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", lObjItemSalesTax.ItemDesc)
                            lSqlCmdColName = lSqlCmdColName & ",ItemDesc"
                            lSqlCmdColValue = lSqlCmdColValue & ",@ItemDesc"
                        End If

                        If lObjItemSalesTax.IsUsedOnPurchaseTransaction <> "" Then
                            .Parameters.AddWithValue("@IsUsedOnPurchaseTransaction", Convert.ToBoolean(lObjItemSalesTax.IsUsedOnPurchaseTransaction))
                            lSqlCmdColName = lSqlCmdColName & ",IsUsedOnPurchaseTransaction"
                            lSqlCmdColValue = lSqlCmdColValue & ",@IsUsedOnPurchaseTransaction"
                        End If

                        If lObjItemSalesTax.TaxRate <> "" Then
                            ' The tax rate is parsed the same way as in the UPDATE branch, so both
                            ' paths store the same decimal for the same text.
                            .Parameters.AddWithValue("@TaxRate", Convert.ToDecimal(lObjItemSalesTax.TaxRate, Globalization.CultureInfo.InvariantCulture))
                            lSqlCmdColName = lSqlCmdColName & ",TaxRate"
                            lSqlCmdColValue = lSqlCmdColValue & ",@TaxRate"
                        End If

                        If lObjItemSalesTax.TaxVendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_ListID", lObjItemSalesTax.TaxVendorRef_ListID)
                            lSqlCmdColName = lSqlCmdColName & ",TaxVendorRef_ListID"
                            lSqlCmdColValue = lSqlCmdColValue & ",@TaxVendorRef_ListID"
                        End If

                        If lObjItemSalesTax.TaxVendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxVendorRef_FullName", lObjItemSalesTax.TaxVendorRef_FullName)
                            lSqlCmdColName = lSqlCmdColName & ",TaxVendorRef_FullName"
                            lSqlCmdColValue = lSqlCmdColValue & ",@TaxVendorRef_FullName"
                        End If


                        If lObjItemSalesTax.SalesTaxReturnLineRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_ListID", lObjItemSalesTax.SalesTaxReturnLineRef_ListID)
                            lSqlCmdColName = lSqlCmdColName & ",SalesTaxReturnLineRef_ListID"
                            lSqlCmdColValue = lSqlCmdColValue & ",@SalesTaxReturnLineRef_ListID"
                        End If


                        If lObjItemSalesTax.SalesTaxReturnLineRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnLineRef_FullName", lObjItemSalesTax.SalesTaxReturnLineRef_FullName)
                            lSqlCmdColName = lSqlCmdColName & ",SalesTaxReturnLineRef_FullName"
                            lSqlCmdColValue = lSqlCmdColValue & ",@SalesTaxReturnLineRef_FullName"
                        End If


                        If lObjItemSalesTax.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", lObjItemSalesTax.ExternalGUID)
                            lSqlCmdColName = lSqlCmdColName & ",ExternalGUID"
                            lSqlCmdColValue = lSqlCmdColValue & ",@ExternalGUID"
                        End If

                        If lObjItemSalesTax.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lObjItemSalesTax.UserData)
                            lSqlCmdColName = lSqlCmdColName & ",UserData"
                            lSqlCmdColValue = lSqlCmdColValue & ",@UserData"
                        End If


                        ' Example: with ListID empty and only Name and TaxRate set, the names text
                        ' ",Name,TaxRate" becomes "Name,TaxRate" and the values text becomes
                        ' "@Name,@TaxRate". TrimStart removes only the leading commas.
                        lSQLCommand = lSQLCommand & lSqlCmdColName.TrimStart(","c) & " ) VALUES ( " & lSqlCmdColValue.TrimStart(","c) & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = lSQLCommand
                    End With
                    ' gRowsAdded counts successful inserts only. It is the counterpart of
                    ' gRowsUpdated in the other branch.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsAdded += 1
                End If


            Catch ex As Exception
                ' The failing command is disposed here because an exception skips the Dispose that
                ' follows ExecuteNonQuery.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The log entry holds the statement text with parameter names rather than values,
                ' plus the ListID. NewError records the same failure under TableNameQB.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & lObjItemSalesTax.ListID & ". " & lSQLCommand & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql sever db", ex.Message, "", Nothing)
            End Try
        Next

        ' Second pass: for each item, the existing "items" row is deleted through
        ' DeleteListRecordFromDB("items", ListID, False), and a new row is then inserted. This
        ' always refreshes the summary row whether the first pass updated or inserted the item,
        ' and even if the first pass failed for it.
        For Each lObjqbItem As ItemSalesTax In _itemSalesTaxList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")

                ' This pass does not change gRecordSent or the row counters, and it raises no
                ' RecordEvent.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Delete Existing data
                DeleteListRecordFromDB("items", lObjqbItem.ListID, False)

                'Insert Data

                lSqlCmdColName = ""
                lSqlCmdColValue = ""
                ' The target table here is the literal "items", not TableNameDB. TableNameDB is
                ' instead stored as a value in that table's TableName column.
                lSQLCommand = "INSERT INTO " & "items" & " ( "
                commandSQL = New SqlCommand


                With commandSQL
                    .Parameters.Clear()

                    If lObjqbItem.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", lObjqbItem.ListID)
                        lSqlCmdColName += "ListID"
                        lSqlCmdColValue += "@ListID"
                    End If

                    If lObjqbItem.Name <> "" Then
                        ' The item's Name goes into the FullName column of "items".
                        .Parameters.AddWithValue("@FullName", lObjqbItem.Name)
                        lSqlCmdColName = lSqlCmdColName & ",FullName"
                        lSqlCmdColValue = lSqlCmdColValue & ",@FullName"
                    End If

                    ' TableName is always added with no emptiness check. The INSERT therefore
                    ' always has at least this column, even when ListID and Name are both blank.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    lSqlCmdColName = lSqlCmdColName & ",TableName"
                    lSqlCmdColValue = lSqlCmdColValue & ",@TableName"

                    If lObjqbItem.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", lObjqbItem.BarCodeValue)
                        lSqlCmdColName = lSqlCmdColName & ",BarCodeValue"
                        lSqlCmdColValue = lSqlCmdColValue & ",@BarCodeValue"
                    End If


                    If lObjqbItem.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", lObjqbItem.ExternalGUID)
                        lSqlCmdColName = lSqlCmdColName & ",ExternalGUID"
                        lSqlCmdColValue = lSqlCmdColValue & ",@ExternalGUID"
                    End If

                    ' The same leading-comma trim as in the first pass applies. Example: with no
                    ' ListID, ",FullName,TableName" becomes "FullName,TableName".
                    lSQLCommand = lSQLCommand & lSqlCmdColName.TrimStart(","c) & " ) VALUES ( " & lSqlCmdColValue.TrimStart(","c) & " )"

                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = lSQLCommand
                End With
                ' The delete runs before this insert and is not wrapped with it in a transaction.
                ' If the insert fails, the item has no "items" row until a later run writes one.
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()


            Catch ex As Exception
                ' Failures are reported the same way as in the first pass. The loop then continues
                ' with the next item.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & lObjqbItem.ListID & ". " & lSQLCommand & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try

        Next

    End Sub




#End Region

#End Region

End Class
