' Writes a list of fixed-asset item records into a MySQL database in two passes over the same
' list; every field arrives as a string, and an empty string means no value. The first pass counts
' itemfixedasset rows with the record's ListID and then builds a parameterized UPDATE or INSERT
' that names only the non-empty fields, converting dates, booleans and amounts just before they
' are bound. The second pass calls DeleteListRecordFromDB for the items table and inserts a
' smaller items row with the same ListID, the name, the TableNameDB value, the bar code and
' ExternalGUID. Both passes use the connection oConnMySQL and the command field commandMySQL, and
' each record runs in its own Try, so a failure is logged through glog and NewError before the
' loop moves on. The global gCancel flag is polled once per record and ends the whole method when
' set.
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client

Partial Public Class ItemFixedAssets

#Region "MySQL Server"

#Region "Populate ItemFixedAsset Table"

    ''' <summary>
    ''' Expects oConnMySQL to be open already, since every command is attached to it with no check
    ''' of its state, and reads gSupportUserDataField, gAppendData and mRefreshing as they stand at
    ''' the time of the call. The counters gRecordSent, gRowsUpdated and gRowsAdded are only
    ''' increased here and nothing in this method resets them. An empty list runs neither loop body,
    ''' raises no events and writes nothing.
    ''' </summary>
    Private Sub MySQLServerPopulate(_itemFixedAssetList As List(Of ItemFixedAsset))
        Dim selectSqlstm As String = ""
        ' Holds the statement for the current record, and the Catch logs it. After a failure it
        ' therefore shows how far the build got; for example, an UPDATE text stops before its
        ' WHERE clause when a conversion threw midway through the blocks.
        Dim DSqlstm As String = ""
        ' sqlstm gathers the INSERT column list and sqlstmValue the matching parameter names. Each
        ' block appends to both in the same order, so the Nth column lines up with the Nth
        ' placeholder, and both are emptied before each INSERT is built.
        Dim sqlstm As String = ""
        Dim sqlstmValue As String = ""
        ' Holds the COUNT(*) result from the existence check. It is declared outside the loop and
        ' assigned only inside the check, so when the check is skipped the update-or-insert choice
        ' follows the count left by the previous record, or the starting 0 if no check has run
        ' yet.
        Dim iCommand As Object = 0

        ' First pass: writes each record to itemfixedasset one at a time in list order, each with
        ' its own statement and no state shared between records apart from the global counters and
        ' iCommand.
        For Each itemFixedAsset As ItemFixedAsset In _itemFixedAssetList
            ' The Try covers everything for one record, from the count query to the write. A
            ' database error or a failed conversion therefore abandons only that record, and the
            ' loop continues with the next one.
            Try
                ' Cancellation is polled before any work on a record, so a record already being
                ' written finishes first. Return leaves the method, which also skips the second
                ' pass, so no items rows are written for this batch after a cancel here.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' gRecordSent counts records attempted, not records written: it rises before the
                ' write and stays raised if the record then fails. Paired with gtotalRecord in
                ' RecordEvent, the third record of 40 reports 3 of 40 when the count started at 0.
                gRecordSent += 1
                ' Cleared for each record so that a failure in the count query logs an empty
                ' statement instead of the previous record's text.
                DSqlstm = ""
                ' Both events fire for every record before its write, so listeners see progress
                ' even for records that go on to fail; the status text is the same for every
                ' record.
                RaiseEvent StatusEvent("Sending to database: ItemFixedAsset")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only when user data fields are supported, no append
                ' mode is set or a refresh is writing.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    'Check if the record already exists in the database.
                    selectSqlstm = "SELECT COUNT(*) FROM itemfixedasset WHERE ListID = @ListID"
                    ' The count is keyed on ListID alone, which makes ListID the identity of an
                    ' itemfixedasset row both for this decision and for the WHERE clause of the
                    ' UPDATE.
                    commandMySQL = New MySqlCommand(selectSqlstm, oConnMySQL)
                    ' ListID is bound here with no empty check, unlike the INSERT path, which
                    ' leaves an empty ListID out of the column list.
                    commandMySQL.Parameters.AddWithValue("@ListID", itemFixedAsset.ListID)
                    ' For COUNT(*) the MySQL connector returns a 64-bit integer. Stored in the
                    ' Object iCommand, it is compared with 0 below through late binding.
                    iCommand = commandMySQL.ExecuteScalar()
                    ' Disposed at once because commandMySQL is a shared field that is reassigned
                    ' to the write command just below.
                    commandMySQL.Dispose()
                End If
                'If the record already exists, update the record otherwise insert the record.

                If iCommand > 0 Then
                    'The ListID already exist in the database, so we are doing an update instread of an insert.
                    DSqlstm = "UPDATE itemfixedasset Set "
                    ' Any count above zero, including two or more rows sharing the ListID, takes
                    ' this update path, and the UPDATE then changes every row that has that
                    ' ListID. A new command is created for each statement, and its connection,
                    ' type and text are set only after all parameters are added, because the text
                    ' is not final until then.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' Each block in this branch adds a SET assignment only when its string is
                        ' non-empty, so an empty field leaves the stored column as it was instead
                        ' of clearing it. Each placeholder name matches its parameter name exactly
                        ' so that MySqlCommand can bind it.
                        If itemFixedAsset.TimeCreated <> "" Then
                            'TimeCreated
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemFixedAsset.TimeCreated))
                            ' TimeCreated is the one assignment appended without a leading comma,
                            ' since it is the first that can follow Set. Convert.ToDateTime reads
                            ' the text with the machine's current culture, so the same
                            ' day-and-month text can parse differently under other regional
                            ' settings. Text it cannot read throws FormatException, which the
                            ' Catch below handles.
                            DSqlstm = DSqlstm & "TimeCreated=@TimeCreated"
                        End If
                        If itemFixedAsset.TimeModified <> "" Then
                            'TimeModified
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemFixedAsset.TimeModified))
                            ' From here on each assignment starts with a comma. When TimeCreated
                            ' was empty, this leaves Set followed directly by a comma, which the
                            ' Replace after LSData removes.
                            DSqlstm = DSqlstm & ",TimeModified=@TimeModified"
                        End If
                        If itemFixedAsset.EditSequence <> "" Then
                            'EditSequence
                            .Parameters.AddWithValue("@EditSequence", itemFixedAsset.EditSequence)
                            DSqlstm = DSqlstm & ",EditSequence=@EditSequence"
                        End If
                        If itemFixedAsset.Name <> "" Then
                            'Name
                            .Parameters.AddWithValue("@Name", itemFixedAsset.Name)
                            DSqlstm = DSqlstm & ",Name=@Name"
                        End If
                        If itemFixedAsset.BarCodeValue <> "" Then
                            'BarCodeValue
                            .Parameters.AddWithValue("@BarCodeValue", itemFixedAsset.BarCodeValue)
                            DSqlstm = DSqlstm & ",BarCodeValue=@BarCodeValue"
                        End If
                        If itemFixedAsset.AssignEvenIfUsed <> "" Then
                            'AssignEvenIfUsed
                            .Parameters.AddWithValue("@AssignEvenIfUsed", Convert.ToBoolean(itemFixedAsset.AssignEvenIfUsed))
                            ' Convert.ToBoolean accepts only the words True or False, in any
                            ' letter case and with surrounding spaces. Text such as 1 or yes
                            ' throws FormatException, so the whole record is skipped rather than
                            ' written with that column missing.
                            DSqlstm = DSqlstm & ",AssignEvenIfUsed=@AssignEvenIfUsed"
                        End If
                        If itemFixedAsset.AllowOverride <> "" Then
                            'AllowOverride
                            .Parameters.AddWithValue("@AllowOverride", Convert.ToBoolean(itemFixedAsset.AllowOverride))
                            DSqlstm = DSqlstm & ",AllowOverride=@AllowOverride"
                        End If
                        If itemFixedAsset.IsActive <> "" Then
                            'IsActive
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemFixedAsset.IsActive))
                            DSqlstm = DSqlstm & ",IsActive=@IsActive"
                        End If
                        If itemFixedAsset.AcquiredAs <> "" Then
                            'AcquiredAs
                            .Parameters.AddWithValue("@AcquiredAs", itemFixedAsset.AcquiredAs)
                            DSqlstm = DSqlstm & ",AcquiredAs=@AcquiredAs"
                        End If
                        If itemFixedAsset.PurchaseDesc <> "" Then
                            'PurchaseDesc
                            .Parameters.AddWithValue("@PurchaseDesc", itemFixedAsset.PurchaseDesc)
                            DSqlstm = DSqlstm & ",PurchaseDesc=@PurchaseDesc"
                        End If
                        If itemFixedAsset.ClassRef_ListID <> "" Then
                            'ClassRef_ListID
                            .Parameters.AddWithValue("@ClassRef_ListID", itemFixedAsset.ClassRef_ListID)
                            ' ClassRef_ListID and ClassRef_FullName are checked separately, so one
                            ' can be written without the other; the same holds for the
                            ' AssetAccountRef pair below.
                            DSqlstm = DSqlstm & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If itemFixedAsset.ClassRef_FullName <> "" Then
                            'ClassRef_FullName
                            .Parameters.AddWithValue("@ClassRef_FullName", itemFixedAsset.ClassRef_FullName)
                            DSqlstm = DSqlstm & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If itemFixedAsset.PurchaseDate <> "" Then
                            'PurchaseDate
                            .Parameters.AddWithValue("@PurchaseDate", Convert.ToDateTime(itemFixedAsset.PurchaseDate))
                            ' PurchaseDate uses the same culture-dependent Convert.ToDateTime as
                            ' TimeCreated, as do the sales date and warranty expiry date below.
                            DSqlstm = DSqlstm & ",PurchaseDate=@PurchaseDate"
                        End If
                        ' Convert.ToDecimal uses the invariant culture, so "1,234.50" becomes
                        ' 1234.50 whatever the machine's regional settings.
                        If itemFixedAsset.PurchaseCost <> "" Then
                            'PurchaseCost
                            .Parameters.AddWithValue("@PurchaseCost", Convert.ToDecimal(itemFixedAsset.PurchaseCost, Globalization.CultureInfo.InvariantCulture))
                            ' Text that is not a number, such as abc, throws FormatException
                            ' before the command runs, so nothing is written for this record in
                            ' that case.
                            DSqlstm = DSqlstm & ",PurchaseCost=@PurchaseCost"
                        End If
                        If itemFixedAsset.VendorOrPayeeName <> "" Then
                            'VendorOrPayeeName
                            .Parameters.AddWithValue("@VendorOrPayeeName", itemFixedAsset.VendorOrPayeeName)
                            DSqlstm = DSqlstm & ",VendorOrPayeeName=@VendorOrPayeeName"
                        End If
                        If itemFixedAsset.AssetAccountRef_ListID <> "" Then
                            'AssetAccountRef_ListID
                            .Parameters.AddWithValue("@AssetAccountRef_ListID", itemFixedAsset.AssetAccountRef_ListID)
                            DSqlstm = DSqlstm & ",AssetAccountRef_ListID=@AssetAccountRef_ListID"
                        End If
                        If itemFixedAsset.AssetAccountRef_FullName <> "" Then
                            'AssetAccountRef_FullName
                            .Parameters.AddWithValue("@AssetAccountRef_FullName", itemFixedAsset.AssetAccountRef_FullName)
                            DSqlstm = DSqlstm & ",AssetAccountRef_FullName=@AssetAccountRef_FullName"
                        End If
                        If itemFixedAsset.FixedAssetSalesInfo_SalesDesc <> "" Then
                            'FixedAssetSalesInfo_SalesDesc
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesDesc", itemFixedAsset.FixedAssetSalesInfo_SalesDesc)
                            DSqlstm = DSqlstm & ",FixedAssetSalesInfo_SalesDesc=@FixedAssetSalesInfo_SalesDesc"
                        End If
                        If itemFixedAsset.FixedAssetSalesInfo_SalesDate <> "" Then
                            'FixedAssetSalesInfo_SalesDate
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesDate", Convert.ToDateTime(itemFixedAsset.FixedAssetSalesInfo_SalesDate))
                            DSqlstm = DSqlstm & ",FixedAssetSalesInfo_SalesDate=@FixedAssetSalesInfo_SalesDate"
                        End If
                        If itemFixedAsset.FixedAssetSalesInfo_SalesPrice <> "" Then
                            'FixedAssetSalesInfo_SalesPrice
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesPrice", Convert.ToDecimal(itemFixedAsset.FixedAssetSalesInfo_SalesPrice, Globalization.CultureInfo.InvariantCulture))
                            ' SalesPrice and SalesExpense, like PurchaseCost, are bound as
                            ' Decimal, so their decimal digits are kept exactly instead of passing
                            ' through a floating-point type.
                            DSqlstm = DSqlstm & ",FixedAssetSalesInfo_SalesPrice=@FixedAssetSalesInfo_SalesPrice"
                        End If
                        If itemFixedAsset.FixedAssetSalesInfo_SalesExpense <> "" Then
                            'FixedAssetSalesInfo_SalesExpense
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesExpense", Convert.ToDecimal(itemFixedAsset.FixedAssetSalesInfo_SalesExpense, Globalization.CultureInfo.InvariantCulture))
                            DSqlstm = DSqlstm & ",FixedAssetSalesInfo_SalesExpense=@FixedAssetSalesInfo_SalesExpense"
                        End If
                        If itemFixedAsset.AssetDesc <> "" Then
                            'AssetDesc
                            .Parameters.AddWithValue("@AssetDesc", itemFixedAsset.AssetDesc)
                            DSqlstm = DSqlstm & ",AssetDesc=@AssetDesc"
                        End If
                        If itemFixedAsset.Location <> "" Then
                            'Location
                            .Parameters.AddWithValue("@Location", itemFixedAsset.Location)
                            DSqlstm = DSqlstm & ",Location=@Location"
                        End If
                        If itemFixedAsset.PONumber <> "" Then
                            'PONumber
                            .Parameters.AddWithValue("@PONumber", itemFixedAsset.PONumber)
                            DSqlstm = DSqlstm & ",PONumber=@PONumber"
                        End If
                        If itemFixedAsset.SerialNumber <> "" Then
                            'SerialNumber
                            .Parameters.AddWithValue("@SerialNumber", itemFixedAsset.SerialNumber)
                            DSqlstm = DSqlstm & ",SerialNumber=@SerialNumber"
                        End If
                        If itemFixedAsset.WarrantyExpDate <> "" Then
                            'WarrantyExpDate
                            .Parameters.AddWithValue("@WarrantyExpDate", Convert.ToDateTime(itemFixedAsset.WarrantyExpDate))
                            DSqlstm = DSqlstm & ",WarrantyExpDate=@WarrantyExpDate"
                        End If
                        If itemFixedAsset.Notes <> "" Then
                            'Notes
                            .Parameters.AddWithValue("@Notes", itemFixedAsset.Notes)
                            DSqlstm = DSqlstm & ",Notes=@Notes"
                        End If
                        If itemFixedAsset.AssetNumber <> "" Then
                            'AssetNumber
                            .Parameters.AddWithValue("@AssetNumber", itemFixedAsset.AssetNumber)
                            DSqlstm = DSqlstm & ",AssetNumber=@AssetNumber"
                        End If
                        If itemFixedAsset.CostBasis <> "" Then
                            'CostBasis
                            .Parameters.AddWithValue("@CostBasis", Convert.ToDecimal(itemFixedAsset.CostBasis, Globalization.CultureInfo.InvariantCulture))
                            ' CostBasis, YearEndAccumulatedDepreciation and YearEndBookValue are
                            ' converted the same way. Each is written independently, so a stored
                            ' book value is not recomputed here from cost and depreciation.
                            DSqlstm = DSqlstm & ",CostBasis=@CostBasis"
                        End If
                        If itemFixedAsset.YearEndAccumulatedDepreciation <> "" Then
                            'YearEndAccumulatedDepreciation
                            .Parameters.AddWithValue("@YearEndAccumulatedDepreciation", Convert.ToDecimal(itemFixedAsset.YearEndAccumulatedDepreciation, Globalization.CultureInfo.InvariantCulture))
                            DSqlstm = DSqlstm & ",YearEndAccumulatedDepreciation=@YearEndAccumulatedDepreciation"
                        End If
                        If itemFixedAsset.YearEndBookValue <> "" Then
                            'YearEndBookValue
                            .Parameters.AddWithValue("@YearEndBookValue", Convert.ToDecimal(itemFixedAsset.YearEndBookValue, Globalization.CultureInfo.InvariantCulture))
                            DSqlstm = DSqlstm & ",YearEndBookValue=@YearEndBookValue"
                        End If
                        If itemFixedAsset.ExternalGUID <> "" Then
                            'ExternalGUID
                            .Parameters.AddWithValue("@ExternalGUID", itemFixedAsset.ExternalGUID)
                            ' ExternalGUID is stored as plain text with no format check; the
                            ' second pass writes the same value into the items row.
                            DSqlstm = DSqlstm & ",ExternalGUID=@ExternalGUID"
                        End If
                        If itemFixedAsset.CustomField1 <> "" Then
                            'CustomField1
                            .Parameters.AddWithValue("@CustomField1", itemFixedAsset.CustomField1)
                            ' All fifteen custom fields follow the same non-empty rule and are
                            ' bound as plain strings.
                            DSqlstm = DSqlstm & ",CustomField1=@CustomField1"
                        End If
                        If itemFixedAsset.CustomField2 <> "" Then
                            'CustomField2
                            .Parameters.AddWithValue("@CustomField2", itemFixedAsset.CustomField2)
                            DSqlstm = DSqlstm & ",CustomField2=@CustomField2"
                        End If
                        If itemFixedAsset.CustomField3 <> "" Then
                            'CustomField3
                            .Parameters.AddWithValue("@CustomField3", itemFixedAsset.CustomField3)
                            DSqlstm = DSqlstm & ",CustomField3=@CustomField3"
                        End If
                        If itemFixedAsset.CustomField4 <> "" Then
                            'CustomField4
                            .Parameters.AddWithValue("@CustomField4", itemFixedAsset.CustomField4)
                            DSqlstm = DSqlstm & ",CustomField4=@CustomField4"
                        End If
                        If itemFixedAsset.CustomField5 <> "" Then
                            'CustomField5
                            .Parameters.AddWithValue("@CustomField5", itemFixedAsset.CustomField5)
                            DSqlstm = DSqlstm & ",CustomField5=@CustomField5"
                        End If
                        If itemFixedAsset.CustomField6 <> "" Then
                            'CustomField6
                            .Parameters.AddWithValue("@CustomField6", itemFixedAsset.CustomField6)
                            DSqlstm = DSqlstm & ",CustomField6=@CustomField6"
                        End If
                        If itemFixedAsset.CustomField7 <> "" Then
                            'CustomField7
                            .Parameters.AddWithValue("@CustomField7", itemFixedAsset.CustomField7)
                            DSqlstm = DSqlstm & ",CustomField7=@CustomField7"
                        End If
                        If itemFixedAsset.CustomField8 <> "" Then
                            'CustomField8
                            .Parameters.AddWithValue("@CustomField8", itemFixedAsset.CustomField8)
                            DSqlstm = DSqlstm & ",CustomField8=@CustomField8"
                        End If
                        If itemFixedAsset.CustomField9 <> "" Then
                            'CustomField9
                            .Parameters.AddWithValue("@CustomField9", itemFixedAsset.CustomField9)
                            DSqlstm = DSqlstm & ",CustomField9=@CustomField9"
                        End If
                        If itemFixedAsset.CustomField10 <> "" Then
                            'CustomField10
                            .Parameters.AddWithValue("@CustomField10", itemFixedAsset.CustomField10)
                            DSqlstm = DSqlstm & ",CustomField10=@CustomField10"
                        End If
                        If itemFixedAsset.CustomField11 <> "" Then
                            'CustomField11
                            .Parameters.AddWithValue("@CustomField11", itemFixedAsset.CustomField11)
                            DSqlstm = DSqlstm & ",CustomField11=@CustomField11"
                        End If
                        If itemFixedAsset.CustomField12 <> "" Then
                            'CustomField12
                            .Parameters.AddWithValue("@CustomField12", itemFixedAsset.CustomField12)
                            DSqlstm = DSqlstm & ",CustomField12=@CustomField12"
                        End If
                        If itemFixedAsset.CustomField13 <> "" Then
                            'CustomField13
                            .Parameters.AddWithValue("@CustomField13", itemFixedAsset.CustomField13)
                            DSqlstm = DSqlstm & ",CustomField13=@CustomField13"
                        End If
                        If itemFixedAsset.CustomField14 <> "" Then
                            'CustomField14
                            .Parameters.AddWithValue("@CustomField14", itemFixedAsset.CustomField14)
                            DSqlstm = DSqlstm & ",CustomField14=@CustomField14"
                        End If
                        If itemFixedAsset.CustomField15 <> "" Then
                            'CustomField15
                            .Parameters.AddWithValue("@CustomField15", itemFixedAsset.CustomField15)
                            DSqlstm = DSqlstm & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is set to an empty string on every update, whatever the record
                        ' holds. Because this assignment is always present, the SET list is never
                        ' empty, even for a record whose other fields are all empty.
                        .Parameters.AddWithValue("@LSData", "")
                        DSqlstm = DSqlstm & ",LSData=@LSData"
                        ' Removes the comma that follows Set when TimeCreated was empty. For
                        ' example, with only Name filled in, the text UPDATE itemfixedasset Set
                        ' ,Name=@Name,LSData=@LSData becomes Set Name=@Name,LSData=@LSData. When
                        ' TimeCreated was present, no such pattern exists and the text is left
                        ' unchanged.
                        DSqlstm = DSqlstm.Replace("UPDATE itemfixedasset Set ,", "UPDATE itemfixedasset Set ")
                        If itemFixedAsset.UserData <> "" Then
                            'UserData
                            .Parameters.AddWithValue("@UserData", itemFixedAsset.UserData)
                            ' UserData is appended after the Replace. This works because LSData
                            ' always precedes it, so the leading comma here always separates two
                            ' assignments.
                            DSqlstm = DSqlstm & ",UserData=@UserData"
                        End If

                        ' The ListID parameter also keys the WHERE clause, so the statement
                        ' targets the row the count query found.
                        'ListID
                        .Parameters.AddWithValue("@ListID", If(itemFixedAsset.ListID, ""))
                        ' The WHERE clause reuses @ListID. The If operator before it turns a
                        ' Nothing ListID into an empty string, so the parameter still has a value
                        ' to bind.
                        DSqlstm = DSqlstm & " WHERE ListID=@ListID"

                        ' The connection is attached only now, after the text is complete; no Open
                        ' call is made here, so oConnMySQL must already be open.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = DSqlstm
                    End With

                    ' The rows-affected count returned by ExecuteNonQuery is not read, so the
                    ' update is counted the same whether it matched one row, several rows or none.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' gRowsUpdated rises only after the statement ran without throwing; a failed
                    ' update adds nothing.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    ' Both lists are emptied so that columns from the previous record's insert do
                    ' not carry over.
                    sqlstm = ""
                    sqlstmValue = ""
                    ' The text opens the column list here; the columns and the VALUES list are
                    ' added in one step once all blocks have run.
                    DSqlstm = "INSERT INTO itemfixedasset ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL

                        .Parameters.Clear()
                        ' ListID is the only insert column appended without a leading comma. When
                        ' it is empty, the record is inserted with no ListID, and the leading
                        ' comma left by the next column is trimmed when the statement is
                        ' assembled.
                        If itemFixedAsset.ListID <> "" Then
                            'ListID
                            .Parameters.AddWithValue("@ListID", itemFixedAsset.ListID)
                            sqlstm = sqlstm & "ListID"
                            sqlstmValue = sqlstmValue & "@ListID"
                        End If
                        ' Unlike the update path, TimeCreated here carries a leading comma,
                        ' because ListID is the first insert column.
                        If itemFixedAsset.TimeCreated <> "" Then
                            'TimeCreated
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemFixedAsset.TimeCreated))
                            ' Empty fields are left out of the column list altogether, so the
                            ' table definition decides what those columns hold in the new row.
                            sqlstm = sqlstm & ",TimeCreated"
                            sqlstmValue = sqlstmValue & ",@TimeCreated"
                        End If
                        If itemFixedAsset.TimeModified <> "" Then
                            'TimeModified
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemFixedAsset.TimeModified))
                            sqlstm = sqlstm & ",TimeModified"
                            sqlstmValue = sqlstmValue & ",@TimeModified"
                        End If
                        If itemFixedAsset.EditSequence <> "" Then
                            'EditSequence
                            .Parameters.AddWithValue("@EditSequence", itemFixedAsset.EditSequence)
                            sqlstm = sqlstm & ",EditSequence"
                            sqlstmValue = sqlstmValue & ",@EditSequence"
                        End If
                        If itemFixedAsset.Name <> "" Then
                            'Name
                            .Parameters.AddWithValue("@Name", itemFixedAsset.Name)
                            sqlstm = sqlstm & ",Name"
                            sqlstmValue = sqlstmValue & ",@Name"
                        End If
                        If itemFixedAsset.BarCodeValue <> "" Then
                            'BarCodeValue
                            .Parameters.AddWithValue("@BarCodeValue", itemFixedAsset.BarCodeValue)
                            sqlstm = sqlstm & ",BarCodeValue"
                            sqlstmValue = sqlstmValue & ",@BarCodeValue"
                        End If
                        If itemFixedAsset.AssignEvenIfUsed <> "" Then
                            'AssignEvenIfUsed
                            .Parameters.AddWithValue("@AssignEvenIfUsed", Convert.ToBoolean(itemFixedAsset.AssignEvenIfUsed))
                            sqlstm = sqlstm & ",AssignEvenIfUsed"
                            ' Booleans, dates and amounts are converted with the same rules as in
                            ' the update path, so a value that fails there fails here too.
                            sqlstmValue = sqlstmValue & ",@AssignEvenIfUsed"
                        End If
                        If itemFixedAsset.AllowOverride <> "" Then
                            'AllowOverride
                            .Parameters.AddWithValue("@AllowOverride", Convert.ToBoolean(itemFixedAsset.AllowOverride))
                            sqlstm = sqlstm & ",AllowOverride"
                            sqlstmValue = sqlstmValue & ",@AllowOverride"
                        End If
                        If itemFixedAsset.IsActive <> "" Then
                            'IsActive
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(itemFixedAsset.IsActive))
                            sqlstm = sqlstm & ",IsActive"
                            sqlstmValue = sqlstmValue & ",@IsActive"
                        End If
                        If itemFixedAsset.AcquiredAs <> "" Then
                            'AcquiredAs
                            .Parameters.AddWithValue("@AcquiredAs", itemFixedAsset.AcquiredAs)
                            sqlstm = sqlstm & ",AcquiredAs"
                            sqlstmValue = sqlstmValue & ",@AcquiredAs"
                        End If
                        If itemFixedAsset.PurchaseDesc <> "" Then
                            'PurchaseDesc
                            .Parameters.AddWithValue("@PurchaseDesc", itemFixedAsset.PurchaseDesc)
                            sqlstm = sqlstm & ",PurchaseDesc"
                            sqlstmValue = sqlstmValue & ",@PurchaseDesc"
                        End If
                        If itemFixedAsset.ClassRef_ListID <> "" Then
                            'ClassRef_ListID
                            .Parameters.AddWithValue("@ClassRef_ListID", itemFixedAsset.ClassRef_ListID)
                            sqlstm = sqlstm & ",ClassRef_ListID"
                            ' Each column and its placeholder are appended in the same block,
                            ' which keeps the two lists aligned. Adding a field means adding to
                            ' both strings together.
                            sqlstmValue = sqlstmValue & ",@ClassRef_ListID"
                        End If
                        If itemFixedAsset.ClassRef_FullName <> "" Then
                            'ClassRef_FullName
                            .Parameters.AddWithValue("@ClassRef_FullName", itemFixedAsset.ClassRef_FullName)
                            sqlstm = sqlstm & ",ClassRef_FullName"
                            sqlstmValue = sqlstmValue & ",@ClassRef_FullName"
                        End If
                        If itemFixedAsset.PurchaseDate <> "" Then
                            'PurchaseDate
                            .Parameters.AddWithValue("@PurchaseDate", Convert.ToDateTime(itemFixedAsset.PurchaseDate))
                            sqlstm = sqlstm & ",PurchaseDate"
                            sqlstmValue = sqlstmValue & ",@PurchaseDate"
                        End If
                        If itemFixedAsset.PurchaseCost <> "" Then
                            'PurchaseCost
                            .Parameters.AddWithValue("@PurchaseCost", Convert.ToDecimal(itemFixedAsset.PurchaseCost, Globalization.CultureInfo.InvariantCulture))
                            sqlstm = sqlstm & ",PurchaseCost"
                            sqlstmValue = sqlstmValue & ",@PurchaseCost"
                        End If
                        If itemFixedAsset.VendorOrPayeeName <> "" Then
                            'VendorOrPayeeName
                            .Parameters.AddWithValue("@VendorOrPayeeName", itemFixedAsset.VendorOrPayeeName)
                            sqlstm = sqlstm & ",VendorOrPayeeName"
                            sqlstmValue = sqlstmValue & ",@VendorOrPayeeName"
                        End If
                        If itemFixedAsset.AssetAccountRef_ListID <> "" Then
                            'AssetAccountRef_ListID
                            .Parameters.AddWithValue("@AssetAccountRef_ListID", itemFixedAsset.AssetAccountRef_ListID)
                            sqlstm = sqlstm & ",AssetAccountRef_ListID"
                            sqlstmValue = sqlstmValue & ",@AssetAccountRef_ListID"
                        End If
                        If itemFixedAsset.AssetAccountRef_FullName <> "" Then
                            'AssetAccountRef_FullName
                            .Parameters.AddWithValue("@AssetAccountRef_FullName", itemFixedAsset.AssetAccountRef_FullName)
                            sqlstm = sqlstm & ",AssetAccountRef_FullName"
                            sqlstmValue = sqlstmValue & ",@AssetAccountRef_FullName"
                        End If
                        If itemFixedAsset.FixedAssetSalesInfo_SalesDesc <> "" Then
                            'FixedAssetSalesInfo_SalesDesc
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesDesc", itemFixedAsset.FixedAssetSalesInfo_SalesDesc)
                            sqlstm = sqlstm & ",FixedAssetSalesInfo_SalesDesc"
                            sqlstmValue = sqlstmValue & ",@FixedAssetSalesInfo_SalesDesc"
                        End If
                        If itemFixedAsset.FixedAssetSalesInfo_SalesDate <> "" Then
                            'FixedAssetSalesInfo_SalesDate
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesDate", Convert.ToDateTime(itemFixedAsset.FixedAssetSalesInfo_SalesDate))
                            sqlstm = sqlstm & ",FixedAssetSalesInfo_SalesDate"
                            sqlstmValue = sqlstmValue & ",@FixedAssetSalesInfo_SalesDate"
                        End If
                        If itemFixedAsset.FixedAssetSalesInfo_SalesPrice <> "" Then
                            'FixedAssetSalesInfo_SalesPrice
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesPrice", Convert.ToDecimal(itemFixedAsset.FixedAssetSalesInfo_SalesPrice, Globalization.CultureInfo.InvariantCulture))
                            sqlstm = sqlstm & ",FixedAssetSalesInfo_SalesPrice"
                            sqlstmValue = sqlstmValue & ",@FixedAssetSalesInfo_SalesPrice"
                        End If
                        If itemFixedAsset.FixedAssetSalesInfo_SalesExpense <> "" Then
                            'FixedAssetSalesInfo_SalesExpense
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesExpense", Convert.ToDecimal(itemFixedAsset.FixedAssetSalesInfo_SalesExpense, Globalization.CultureInfo.InvariantCulture))
                            sqlstm = sqlstm & ",FixedAssetSalesInfo_SalesExpense"
                            sqlstmValue = sqlstmValue & ",@FixedAssetSalesInfo_SalesExpense"
                        End If
                        If itemFixedAsset.AssetDesc <> "" Then
                            'AssetDesc
                            .Parameters.AddWithValue("@AssetDesc", itemFixedAsset.AssetDesc)
                            sqlstm = sqlstm & ",AssetDesc"
                            sqlstmValue = sqlstmValue & ",@AssetDesc"
                        End If
                        If itemFixedAsset.Location <> "" Then
                            'Location
                            .Parameters.AddWithValue("@Location", itemFixedAsset.Location)
                            sqlstm = sqlstm & ",Location"
                            sqlstmValue = sqlstmValue & ",@Location"
                        End If
                        If itemFixedAsset.PONumber <> "" Then
                            'PONumber
                            .Parameters.AddWithValue("@PONumber", itemFixedAsset.PONumber)
                            sqlstm = sqlstm & ",PONumber"
                            sqlstmValue = sqlstmValue & ",@PONumber"
                        End If
                        If itemFixedAsset.SerialNumber <> "" Then
                            'SerialNumber
                            .Parameters.AddWithValue("@SerialNumber", itemFixedAsset.SerialNumber)
                            sqlstm = sqlstm & ",SerialNumber"
                            sqlstmValue = sqlstmValue & ",@SerialNumber"
                        End If
                        If itemFixedAsset.WarrantyExpDate <> "" Then
                            'WarrantyExpDate
                            .Parameters.AddWithValue("@WarrantyExpDate", Convert.ToDateTime(itemFixedAsset.WarrantyExpDate))
                            sqlstm = sqlstm & ",WarrantyExpDate"
                            sqlstmValue = sqlstmValue & ",@WarrantyExpDate"
                        End If
                        If itemFixedAsset.Notes <> "" Then
                            'Notes
                            .Parameters.AddWithValue("@Notes", itemFixedAsset.Notes)
                            sqlstm = sqlstm & ",Notes"
                            sqlstmValue = sqlstmValue & ",@Notes"
                        End If
                        If itemFixedAsset.AssetNumber <> "" Then
                            'AssetNumber
                            .Parameters.AddWithValue("@AssetNumber", itemFixedAsset.AssetNumber)
                            sqlstm = sqlstm & ",AssetNumber"
                            sqlstmValue = sqlstmValue & ",@AssetNumber"
                        End If
                        If itemFixedAsset.CostBasis <> "" Then
                            'CostBasis
                            .Parameters.AddWithValue("@CostBasis", Convert.ToDecimal(itemFixedAsset.CostBasis, Globalization.CultureInfo.InvariantCulture))
                            sqlstm = sqlstm & ",CostBasis"
                            sqlstmValue = sqlstmValue & ",@CostBasis"
                        End If
                        If itemFixedAsset.YearEndAccumulatedDepreciation <> "" Then
                            'YearEndAccumulatedDepreciation
                            .Parameters.AddWithValue("@YearEndAccumulatedDepreciation", Convert.ToDecimal(itemFixedAsset.YearEndAccumulatedDepreciation, Globalization.CultureInfo.InvariantCulture))
                            sqlstm = sqlstm & ",YearEndAccumulatedDepreciation"
                            sqlstmValue = sqlstmValue & ",@YearEndAccumulatedDepreciation"
                        End If
                        If itemFixedAsset.YearEndBookValue <> "" Then
                            'YearEndBookValue
                            .Parameters.AddWithValue("@YearEndBookValue", Convert.ToDecimal(itemFixedAsset.YearEndBookValue, Globalization.CultureInfo.InvariantCulture))
                            sqlstm = sqlstm & ",YearEndBookValue"
                            sqlstmValue = sqlstmValue & ",@YearEndBookValue"
                        End If
                        If itemFixedAsset.ExternalGUID <> "" Then
                            'ExternalGUID
                            .Parameters.AddWithValue("@ExternalGUID", itemFixedAsset.ExternalGUID)
                            sqlstm = sqlstm & ",ExternalGUID"
                            ' The same ExternalGUID text is written again to the items table in
                            ' the second pass.
                            sqlstmValue = sqlstmValue & ",@ExternalGUID"
                        End If
                        If itemFixedAsset.CustomField1 <> "" Then
                            'CustomField1
                            .Parameters.AddWithValue("@CustomField1", itemFixedAsset.CustomField1)
                            sqlstm = sqlstm & ",CustomField1"
                            ' Custom fields one to fifteen are optional plain-text columns handled
                            ' exactly as in the update path.
                            sqlstmValue = sqlstmValue & ",@CustomField1"
                        End If
                        If itemFixedAsset.CustomField2 <> "" Then
                            'CustomField2
                            .Parameters.AddWithValue("@CustomField2", itemFixedAsset.CustomField2)
                            sqlstm = sqlstm & ",CustomField2"
                            sqlstmValue = sqlstmValue & ",@CustomField2"
                        End If
                        If itemFixedAsset.CustomField3 <> "" Then
                            'CustomField3
                            .Parameters.AddWithValue("@CustomField3", itemFixedAsset.CustomField3)
                            sqlstm = sqlstm & ",CustomField3"
                            sqlstmValue = sqlstmValue & ",@CustomField3"
                        End If
                        If itemFixedAsset.CustomField4 <> "" Then
                            'CustomField4
                            .Parameters.AddWithValue("@CustomField4", itemFixedAsset.CustomField4)
                            sqlstm = sqlstm & ",CustomField4"
                            sqlstmValue = sqlstmValue & ",@CustomField4"
                        End If
                        If itemFixedAsset.CustomField5 <> "" Then
                            'CustomField5
                            .Parameters.AddWithValue("@CustomField5", itemFixedAsset.CustomField5)
                            sqlstm = sqlstm & ",CustomField5"
                            sqlstmValue = sqlstmValue & ",@CustomField5"
                        End If
                        If itemFixedAsset.CustomField6 <> "" Then
                            'CustomField6
                            .Parameters.AddWithValue("@CustomField6", itemFixedAsset.CustomField6)
                            sqlstm = sqlstm & ",CustomField6"
                            sqlstmValue = sqlstmValue & ",@CustomField6"
                        End If
                        If itemFixedAsset.CustomField7 <> "" Then
                            'CustomField7
                            .Parameters.AddWithValue("@CustomField7", itemFixedAsset.CustomField7)
                            sqlstm = sqlstm & ",CustomField7"
                            sqlstmValue = sqlstmValue & ",@CustomField7"
                        End If
                        If itemFixedAsset.CustomField8 <> "" Then
                            'CustomField8
                            .Parameters.AddWithValue("@CustomField8", itemFixedAsset.CustomField8)
                            sqlstm = sqlstm & ",CustomField8"
                            sqlstmValue = sqlstmValue & ",@CustomField8"
                        End If
                        If itemFixedAsset.CustomField9 <> "" Then
                            'CustomField9
                            .Parameters.AddWithValue("@CustomField9", itemFixedAsset.CustomField9)
                            sqlstm = sqlstm & ",CustomField9"
                            sqlstmValue = sqlstmValue & ",@CustomField9"
                        End If
                        If itemFixedAsset.CustomField10 <> "" Then
                            'CustomField10
                            .Parameters.AddWithValue("@CustomField10", itemFixedAsset.CustomField10)
                            sqlstm = sqlstm & ",CustomField10"
                            sqlstmValue = sqlstmValue & ",@CustomField10"
                        End If
                        If itemFixedAsset.CustomField11 <> "" Then
                            'CustomField11
                            .Parameters.AddWithValue("@CustomField11", itemFixedAsset.CustomField11)
                            sqlstm = sqlstm & ",CustomField11"
                            sqlstmValue = sqlstmValue & ",@CustomField11"
                        End If
                        If itemFixedAsset.CustomField12 <> "" Then
                            'CustomField12
                            .Parameters.AddWithValue("@CustomField12", itemFixedAsset.CustomField12)
                            sqlstm = sqlstm & ",CustomField12"
                            sqlstmValue = sqlstmValue & ",@CustomField12"
                        End If
                        If itemFixedAsset.CustomField13 <> "" Then
                            'CustomField13
                            .Parameters.AddWithValue("@CustomField13", itemFixedAsset.CustomField13)
                            sqlstm = sqlstm & ",CustomField13"
                            sqlstmValue = sqlstmValue & ",@CustomField13"
                        End If
                        If itemFixedAsset.CustomField14 <> "" Then
                            'CustomField14
                            .Parameters.AddWithValue("@CustomField14", itemFixedAsset.CustomField14)
                            sqlstm = sqlstm & ",CustomField14"
                            sqlstmValue = sqlstmValue & ",@CustomField14"
                        End If
                        If itemFixedAsset.CustomField15 <> "" Then
                            'CustomField15
                            .Parameters.AddWithValue("@CustomField15", itemFixedAsset.CustomField15)
                            sqlstm = sqlstm & ",CustomField15"
                            sqlstmValue = sqlstmValue & ",@CustomField15"
                        End If
                        If itemFixedAsset.UserData <> "" Then
                            'UserData
                            .Parameters.AddWithValue("@UserData", itemFixedAsset.UserData)
                            sqlstm = sqlstm & ",UserData"
                            ' UserData is the last insert column. No LSData column appears in the
                            ' insert, whereas every update sets LSData to an empty string, so a
                            ' new row's LSData is whatever the table definition gives it.
                            sqlstmValue = sqlstmValue & ",@UserData"
                        End If
                        ' Assembles the statement. For example, ListID empty, Name Truck and
                        ' IsActive true give sqlstm ,Name,IsActive and sqlstmValue
                        ' ,@Name,@IsActive. TrimStart drops the leading comma from each, producing
                        ' INSERT INTO itemfixedasset ( Name,IsActive ) VALUES ( @Name,@IsActive ).
                        DSqlstm = DSqlstm & sqlstm.TrimStart(","c) & " ) VALUES ( " & sqlstmValue.TrimStart(","c) & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = DSqlstm
                    End With
                    ' A database error thrown here skips the counter below and goes straight to
                    ' the Catch.
                    commandMySQL.ExecuteNonQuery()

                    commandMySQL.Dispose()
                    ' gRowsAdded counts itemfixedasset inserts only; the items rows written in the
                    ' second pass add nothing to it.
                    GlobalVariable.gRowsAdded += 1
                End If
            Catch ex As Exception
                ' Releases whichever command was current when the error occurred, the count query
                ' or the write, since both are held in the commandMySQL field.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The log entry carries the ListID, the statement text built so far and the
                ' exception message. Values travel as parameters, so the logged text shows
                ' placeholders such as @Name rather than the record's data.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & itemFixedAsset.ListID & ". " & DSqlstm & " " & ex.Message, gMyName, False)

                ' The error is also reported through NewError under TableNameQB, and the loop then
                ' carries on with the next record.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next

        ' Second pass: starts only after every record has been through the first pass, and goes
        ' over the whole list again. This includes records whose itemfixedasset write failed,
        ' since failures are not tracked between the passes.
        For Each itemFixedAsset As ItemFixedAsset In _itemFixedAssetList
            Try
                ' The status text changes to Item for this pass. RecordEvent and gRecordSent are
                ' not touched here, so the progress count stays where the first pass left it.
                RaiseEvent StatusEvent("Sending to database: Item")
                ' Cancellation is polled again for each record, so a cancel during this pass
                ' leaves the items rows of records already handled and skips the rest.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' Called with the items table and this record's ListID before the insert is built.
                ' If this call throws, the Catch below handles it and the insert is skipped for
                ' this record.
                DeleteListRecordFromDB("items", itemFixedAsset.ListID, False)
                'Populate the records in items table
                sqlstm = ""
                sqlstmValue = ""
                ' Builds the items insert with the same comma-and-trim scheme as the
                ' itemfixedasset insert above, but from only five possible columns.
                DSqlstm = "INSERT INTO items ( "
                commandMySQL = New MySqlCommand
                With commandMySQL
                    .Parameters.Clear()
                    ' The items row uses the same ListID as the itemfixedasset row. The columns
                    ' below are appended with leading commas; without ListID the leading comma is
                    ' trimmed when the statement is put together.
                    If itemFixedAsset.ListID <> "" Then
                        'ListID
                        .Parameters.AddWithValue("@ListID", itemFixedAsset.ListID)
                        ' ListID again comes first without a comma and is left out when it is
                        ' empty.
                        sqlstm = sqlstm & "ListID"
                        sqlstmValue = sqlstmValue & "@ListID"
                    End If
                    If itemFixedAsset.Name <> "" Then
                        'FullName
                        .Parameters.AddWithValue("@FullName", itemFixedAsset.Name)
                        ' The record's Name is written to the items column FullName under the
                        ' parameter @FullName.
                        sqlstm = sqlstm & ",FullName"
                        sqlstmValue = sqlstmValue & ",@FullName"
                    End If
                    'TableName
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    ' TableName is added for every record with the TableNameDB value, so the
                    ' column list is never empty. For example, with ListID and Name both empty,
                    ' sqlstm is ,TableName, and the trim turns it into TableName.
                    sqlstm = sqlstm & ",TableName"
                    sqlstmValue = sqlstmValue & ",@TableName"
                    If itemFixedAsset.BarCodeValue <> "" Then
                        'BarCodeValue
                        .Parameters.AddWithValue("@BarCodeValue", itemFixedAsset.BarCodeValue)
                        ' BarCodeValue and ExternalGUID below are copied only when non-empty,
                        ' repeating the values already sent to itemfixedasset.
                        sqlstm = sqlstm & ",BarCodeValue"
                        sqlstmValue = sqlstmValue & ",@BarCodeValue"
                    End If
                    If itemFixedAsset.ExternalGUID <> "" Then
                        'ExternalGUID
                        .Parameters.AddWithValue("@ExternalGUID", itemFixedAsset.ExternalGUID)
                        sqlstm = sqlstm & ",ExternalGUID"
                        sqlstmValue = sqlstmValue & ",@ExternalGUID"
                    End If
                    ' Assembled the same way as the first-pass insert; TrimStart removes the comma
                    ' left when ListID was empty.
                    DSqlstm = DSqlstm & sqlstm.TrimStart(","c) & " ) VALUES ( " & sqlstmValue.TrimStart(","c) & " )"
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = DSqlstm
                End With
                ' Rows inserted here are not added to gRowsAdded or any other counter in this
                ' method.
                commandMySQL.ExecuteNonQuery()

                commandMySQL.Dispose()
            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' Uses the same wording as the first pass's error entry, with the ListID
                ' identifying the record.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & itemFixedAsset.ListID & ". " & DSqlstm & " " & ex.Message, gMyName, False)

                ' Reported through NewError as in the first pass, after which the loop moves to
                ' the next record.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

#End Region

#End Region

End Class
