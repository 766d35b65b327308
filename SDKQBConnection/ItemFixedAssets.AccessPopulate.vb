' Writes a batch of fixed-asset items into the Access database through OleDb in two passes. The
' first pass upserts each record into itemfixedasset: a COUNT on ListID picks either an UPDATE
' that sets only the non-empty properties or an INSERT that lists only them, raising progress
' events and bumping gRowsUpdated or gRowsAdded. The second pass rebuilds each record's row in the
' items table from a few of the same properties. Both passes share the class-level command and
' connection fields, check gCancel before each record, log failures per record and carry on.
Imports System.Data.OleDb
Imports EDI.Constant
Partial Public Class ItemFixedAssets
    ''' <summary>
    ''' oConnAccess must already be open, because ExecuteScalar and ExecuteNonQuery throw on a
    ''' closed connection. Every property arrives as a string. An empty string, or Nothing, which VB
    ''' compares equal to "", means the column is left out of the statement. Only gCancel ends the
    ''' run early, and it also skips the whole items pass.
    ''' </summary>
    Private Sub AccessPopulate(_itemFixedAssetList As List(Of ItemFixedAsset))
        ' sql1 holds the statement being built and is declared outside the loop so the Catch
        ' blocks can log whatever text had been assembled when the error occurred. sSQL and sSQL1
        ' hold the column list and the matching placeholder list for each INSERT.
        Dim sSQL1 As String = ""
        Dim sql1 As String = ""
        Dim sqlCheck As String = ""
        Dim sSQL As String = ""
        ' Declared outside the loop, so its value carries over from one record to the next; it
        ' changes only when the existence check below runs.
        Dim gUpdateCount As Object = 0
        For Each sINF In _itemFixedAssetList
            Try
                ' Checked before any work on the record, so a cancel leaves earlier records
                ' written and this one untouched; Exit Sub also skips the items pass entirely.
                If gCancel Then RaiseEvent CancelEvent() : Exit Sub
                ' Counted before the write, so gRecordSent includes records that later fail. The
                ' progress event below reports it against gtotalRecord.
                gRecordSent += 1
                sql1 = ""
                RaiseEvent StatusEvent("Sending to database: ItemFixedAsset")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)


                ' The existence check runs only when user data fields are supported, no append
                ' mode is set, or a refresh is in progress. When it is skipped, gUpdateCount keeps
                ' the value from the previous record, which is 0 until a check has run, and a 0
                ' sends the record down the INSERT path.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    sqlCheck = "SELECT COUNT(*) FROM itemfixedasset WHERE ListID = @ListID"
                    ' commandAccess is a class-level field shared by both passes; each use creates
                    ' a new command and disposes it after executing.
                    commandAccess = New OleDbCommand(sqlCheck, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", sINF.ListID)
                    ' COUNT(*) comes back boxed as Object, and the late-bound comparison below
                    ' reads it directly; a count of 1 or more selects the UPDATE path.
                    gUpdateCount = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If
                If gUpdateCount > 0 Then
                    ' The SET list is built from the non-empty properties only, so a blank field
                    ' leaves the stored column as it is rather than clearing it.
                    sql1 = "UPDATE itemfixedasset Set "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' TimeCreated is the one assignment written without a leading comma. When
                        ' it is empty, the first assignment that follows starts with a comma, and
                        ' the Replace after LSData removes it. Convert.ToDateTime parses with the
                        ' current culture and throws on text it cannot read, which sends the
                        ' record to the Catch.
                        If sINF.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(sINF.TimeCreated)) : sql1 = sql1 & "TimeCreated=@TimeCreated"
                        If sINF.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(sINF.TimeModified)) : sql1 = sql1 & ",TimeModified=@TimeModified"
                        If sINF.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", sINF.EditSequence) : sql1 = sql1 & ",EditSequence=@EditSequence"
                        If sINF.Name <> "" Then .Parameters.AddWithValue("@Name", sINF.Name) : sql1 = sql1 & ",Name=@Name"
                        If sINF.BarCodeValue <> "" Then .Parameters.AddWithValue("@BarCodeValue", sINF.BarCodeValue) : sql1 = sql1 & ",BarCodeValue=@BarCodeValue"
                        ' Convert.ToBoolean accepts only true or false text, in any letter case,
                        ' and throws on anything else, such as 1 or yes.
                        If sINF.AssignEvenIfUsed <> "" Then .Parameters.AddWithValue("@AssignEvenIfUsed", Convert.ToBoolean(sINF.AssignEvenIfUsed)) : sql1 = sql1 & ",AssignEvenIfUsed=@AssignEvenIfUsed"
                        If sINF.AllowOverride <> "" Then .Parameters.AddWithValue("@AllowOverride", Convert.ToBoolean(sINF.AllowOverride)) : sql1 = sql1 & ",AllowOverride=@AllowOverride"
                        If sINF.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(sINF.IsActive)) : sql1 = sql1 & ",IsActive=@IsActive"
                        If sINF.AcquiredAs <> "" Then .Parameters.AddWithValue("@AcquiredAs", sINF.AcquiredAs) : sql1 = sql1 & ",AcquiredAs=@AcquiredAs"
                        If sINF.PurchaseDesc <> "" Then .Parameters.AddWithValue("@PurchaseDesc", sINF.PurchaseDesc) : sql1 = sql1 & ",PurchaseDesc=@PurchaseDesc"
                        If sINF.ClassRef_ListID <> "" Then .Parameters.AddWithValue("@ClassRef_ListID", sINF.ClassRef_ListID) : sql1 = sql1 & ",ClassRef_ListID=@ClassRef_ListID"
                        If sINF.ClassRef_FullName <> "" Then .Parameters.AddWithValue("@ClassRef_FullName", sINF.ClassRef_FullName) : sql1 = sql1 & ",ClassRef_FullName=@ClassRef_FullName"
                        If sINF.PurchaseDate <> "" Then .Parameters.AddWithValue("@PurchaseDate", Convert.ToDateTime(sINF.PurchaseDate)) : sql1 = sql1 & ",PurchaseDate=@PurchaseDate"
                        ' Convert.ToDecimal parses with the invariant culture, so a period is the
                        ' decimal separator on any machine. Unparsable text throws.
                        If sINF.PurchaseCost <> "" Then .Parameters.AddWithValue("@PurchaseCost", Convert.ToDecimal(sINF.PurchaseCost, Globalization.CultureInfo.InvariantCulture)) : sql1 = sql1 & ",PurchaseCost=@PurchaseCost"
                        If sINF.VendorOrPayeeName <> "" Then .Parameters.AddWithValue("@VendorOrPayeeName", sINF.VendorOrPayeeName) : sql1 = sql1 & ",VendorOrPayeeName=@VendorOrPayeeName"
                        If sINF.AssetAccountRef_ListID <> "" Then .Parameters.AddWithValue("@AssetAccountRef_ListID", sINF.AssetAccountRef_ListID) : sql1 = sql1 & ",AssetAccountRef_ListID=@AssetAccountRef_ListID"
                        If sINF.AssetAccountRef_FullName <> "" Then .Parameters.AddWithValue("@AssetAccountRef_FullName", sINF.AssetAccountRef_FullName) : sql1 = sql1 & ",AssetAccountRef_FullName=@AssetAccountRef_FullName"

                        ' The sales fields follow the purchase fields' pattern: text is passed as
                        ' is, the date goes through Convert.ToDateTime, and amounts use
                        ' invariant-culture Convert.ToDecimal.
                        If sINF.FixedAssetSalesInfo_SalesDesc <> "" Then .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesDesc", sINF.FixedAssetSalesInfo_SalesDesc) : sql1 = sql1 & ",FixedAssetSalesInfo_SalesDesc=@FixedAssetSalesInfo_SalesDesc"
                        If sINF.FixedAssetSalesInfo_SalesDate <> "" Then .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesDate", Convert.ToDateTime(sINF.FixedAssetSalesInfo_SalesDate)) : sql1 = sql1 & ",FixedAssetSalesInfo_SalesDate=@FixedAssetSalesInfo_SalesDate"
                        If sINF.FixedAssetSalesInfo_SalesPrice <> "" Then .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesPrice", Convert.ToDecimal(sINF.FixedAssetSalesInfo_SalesPrice, Globalization.CultureInfo.InvariantCulture)) : sql1 = sql1 & ",FixedAssetSalesInfo_SalesPrice=@FixedAssetSalesInfo_SalesPrice"
                        If sINF.FixedAssetSalesInfo_SalesExpense <> "" Then .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesExpense", Convert.ToDecimal(sINF.FixedAssetSalesInfo_SalesExpense, Globalization.CultureInfo.InvariantCulture)) : sql1 = sql1 & ",FixedAssetSalesInfo_SalesExpense=@FixedAssetSalesInfo_SalesExpense"

                        If sINF.AssetDesc <> "" Then .Parameters.AddWithValue("@AssetDesc", sINF.AssetDesc) : sql1 = sql1 & ",AssetDesc=@AssetDesc"
                        If sINF.Location <> "" Then .Parameters.AddWithValue("@Location", sINF.Location) : sql1 = sql1 & ",Location=@Location"
                        If sINF.PONumber <> "" Then .Parameters.AddWithValue("@PONumber", sINF.PONumber) : sql1 = sql1 & ",PONumber=@PONumber"
                        If sINF.SerialNumber <> "" Then .Parameters.AddWithValue("@SerialNumber", sINF.SerialNumber) : sql1 = sql1 & ",SerialNumber=@SerialNumber"
                        If sINF.WarrantyExpDate <> "" Then .Parameters.AddWithValue("@WarrantyExpDate", Convert.ToDateTime(sINF.WarrantyExpDate)) : sql1 = sql1 & ",WarrantyExpDate=@WarrantyExpDate"
                        If sINF.Notes <> "" Then .Parameters.AddWithValue("@Notes", sINF.Notes) : sql1 = sql1 & ",Notes=@Notes"
                        If sINF.AssetNumber <> "" Then .Parameters.AddWithValue("@AssetNumber", sINF.AssetNumber) : sql1 = sql1 & ",AssetNumber=@AssetNumber"
                        If sINF.CostBasis <> "" Then .Parameters.AddWithValue("@CostBasis", Convert.ToDecimal(sINF.CostBasis, Globalization.CultureInfo.InvariantCulture)) : sql1 = sql1 & ",CostBasis=@CostBasis"
                        If sINF.YearEndAccumulatedDepreciation <> "" Then .Parameters.AddWithValue("@YearEndAccumulatedDepreciation", Convert.ToDecimal(sINF.YearEndAccumulatedDepreciation, Globalization.CultureInfo.InvariantCulture)) : sql1 = sql1 & ",YearEndAccumulatedDepreciation=@YearEndAccumulatedDepreciation"
                        If sINF.YearEndBookValue <> "" Then .Parameters.AddWithValue("@YearEndBookValue", Convert.ToDecimal(sINF.YearEndBookValue, Globalization.CultureInfo.InvariantCulture)) : sql1 = sql1 & ",YearEndBookValue=@YearEndBookValue"

                        If sINF.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", sINF.ExternalGUID) : sql1 = sql1 & ",ExternalGUID=@ExternalGUID"
                        ' The fifteen custom fields are passed through as text with no conversion.
                        If sINF.CustomField1 <> "" Then .Parameters.AddWithValue("@CustomField1", sINF.CustomField1) : sql1 = sql1 & ",CustomField1=@CustomField1"
                        If sINF.CustomField2 <> "" Then .Parameters.AddWithValue("@CustomField2", sINF.CustomField2) : sql1 = sql1 & ",CustomField2=@CustomField2"
                        If sINF.CustomField3 <> "" Then .Parameters.AddWithValue("@CustomField3", sINF.CustomField3) : sql1 = sql1 & ",CustomField3=@CustomField3"
                        If sINF.CustomField4 <> "" Then .Parameters.AddWithValue("@CustomField4", sINF.CustomField4) : sql1 = sql1 & ",CustomField4=@CustomField4"
                        If sINF.CustomField5 <> "" Then .Parameters.AddWithValue("@CustomField5", sINF.CustomField5) : sql1 = sql1 & ",CustomField5=@CustomField5"
                        If sINF.CustomField6 <> "" Then .Parameters.AddWithValue("@CustomField6", sINF.CustomField6) : sql1 = sql1 & ",CustomField6=@CustomField6"
                        If sINF.CustomField7 <> "" Then .Parameters.AddWithValue("@CustomField7", sINF.CustomField7) : sql1 = sql1 & ",CustomField7=@CustomField7"
                        If sINF.CustomField8 <> "" Then .Parameters.AddWithValue("@CustomField8", sINF.CustomField8) : sql1 = sql1 & ",CustomField8=@CustomField8"
                        If sINF.CustomField9 <> "" Then .Parameters.AddWithValue("@CustomField9", sINF.CustomField9) : sql1 = sql1 & ",CustomField9=@CustomField9"
                        If sINF.CustomField10 <> "" Then .Parameters.AddWithValue("@CustomField10", sINF.CustomField10) : sql1 = sql1 & ",CustomField10=@CustomField10"
                        If sINF.CustomField11 <> "" Then .Parameters.AddWithValue("@CustomField11", sINF.CustomField11) : sql1 = sql1 & ",CustomField11=@CustomField11"
                        If sINF.CustomField12 <> "" Then .Parameters.AddWithValue("@CustomField12", sINF.CustomField12) : sql1 = sql1 & ",CustomField12=@CustomField12"
                        If sINF.CustomField13 <> "" Then .Parameters.AddWithValue("@CustomField13", sINF.CustomField13) : sql1 = sql1 & ",CustomField13=@CustomField13"
                        If sINF.CustomField14 <> "" Then .Parameters.AddWithValue("@CustomField14", sINF.CustomField14) : sql1 = sql1 & ",CustomField14=@CustomField14"
                        If sINF.CustomField15 <> "" Then .Parameters.AddWithValue("@CustomField15", sINF.CustomField15) : sql1 = sql1 & ",CustomField15=@CustomField15"

                        ' LSData is reset to an empty string on every update and is never listed
                        ' on insert. Because it is appended unconditionally, the SET list always
                        ' has at least one assignment, even when every property is empty.
                        .Parameters.AddWithValue("@LSData", "")
                        sql1 = sql1 & ",LSData=@LSData"
                        ' Removes the stray comma left when TimeCreated was empty. For example, if
                        ' only Name is set, the text 'UPDATE itemfixedasset Set
                        ' ,Name=@Name,LSData=@LSData' becomes 'Set Name=@Name,LSData=@LSData'. The
                        ' Replace runs after LSData is appended, so the all-empty case 'Set
                        ' ,LSData=@LSData' is corrected too.
                        sql1 = sql1.Replace("UPDATE itemfixedasset Set ,", "UPDATE itemfixedasset Set ")


                        ' UserData is added after the comma fix-up. Its leading comma can never
                        ' come first, because LSData always precedes it.
                        If sINF.UserData <> "" Then .Parameters.AddWithValue("@UserData", sINF.UserData) : sql1 = sql1 & ",UserData=@UserData"

                        ' The OleDb provider binds parameters by position, not by name. Parameters
                        ' must therefore be added in the same order as their placeholders appear
                        ' in sql1, and ListID is added last because the WHERE clause comes last.
                        ' If() substitutes an empty string when ListID is Nothing.
                        .Parameters.AddWithValue("@ListID", If(sINF.ListID, "")) : sql1 = sql1 & " WHERE ListID=@ListID"


                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    ' gRowsUpdated is incremented only after ExecuteNonQuery returns, so a
                    ' statement that throws is not counted.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else

                    sSQL = ""
                    sSQL1 = ""
                    ' The column list and the VALUES list grow in step, one name and one
                    ' placeholder per non-empty property. Both stay in the same order as the
                    ' parameters, which positional binding requires.
                    sql1 = "INSERT INTO itemfixedasset ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' ListID is the only entry without a leading comma. If it is empty, every
                        ' entry starts with a comma, and the TrimStart below removes it. Columns
                        ' left out of the list receive whatever default the table defines.
                        If sINF.ListID <> "" Then .Parameters.AddWithValue("@ListID", sINF.ListID) : sSQL = sSQL & "ListID" : sSQL1 = sSQL1 & "@ListID"
                        If sINF.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(sINF.TimeCreated)) : sSQL = sSQL & ",TimeCreated" : sSQL1 = sSQL1 & ",@TimeCreated"
                        If sINF.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(sINF.TimeModified)) : sSQL = sSQL & ",TimeModified" : sSQL1 = sSQL1 & ",@TimeModified"
                        If sINF.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", sINF.EditSequence) : sSQL = sSQL & ",EditSequence" : sSQL1 = sSQL1 & ",@EditSequence"
                        If sINF.Name <> "" Then .Parameters.AddWithValue("@Name", sINF.Name) : sSQL = sSQL & ",Name" : sSQL1 = sSQL1 & ",@Name"
                        If sINF.BarCodeValue <> "" Then .Parameters.AddWithValue("@BarCodeValue", sINF.BarCodeValue) : sSQL = sSQL & ",BarCodeValue" : sSQL1 = sSQL1 & ",@BarCodeValue"
                        ' The same conversions as in the UPDATE path apply here. A value that
                        ' cannot be converted throws before the statement text is finished.
                        If sINF.AssignEvenIfUsed <> "" Then .Parameters.AddWithValue("@AssignEvenIfUsed", Convert.ToBoolean(sINF.AssignEvenIfUsed)) : sSQL = sSQL & ",AssignEvenIfUsed" : sSQL1 = sSQL1 & ",@AssignEvenIfUsed"
                        If sINF.AllowOverride <> "" Then .Parameters.AddWithValue("@AllowOverride", Convert.ToBoolean(sINF.AllowOverride)) : sSQL = sSQL & ",AllowOverride" : sSQL1 = sSQL1 & ",@AllowOverride"
                        If sINF.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(sINF.IsActive)) : sSQL = sSQL & ",IsActive" : sSQL1 = sSQL1 & ",@IsActive"
                        If sINF.AcquiredAs <> "" Then .Parameters.AddWithValue("@AcquiredAs", sINF.AcquiredAs) : sSQL = sSQL & ",AcquiredAs" : sSQL1 = sSQL1 & ",@AcquiredAs"
                        If sINF.PurchaseDesc <> "" Then .Parameters.AddWithValue("@PurchaseDesc", sINF.PurchaseDesc) : sSQL = sSQL & ",PurchaseDesc" : sSQL1 = sSQL1 & ",@PurchaseDesc"
                        If sINF.ClassRef_ListID <> "" Then .Parameters.AddWithValue("@ClassRef_ListID", sINF.ClassRef_ListID) : sSQL = sSQL & ",ClassRef_ListID" : sSQL1 = sSQL1 & ",@ClassRef_ListID"
                        If sINF.ClassRef_FullName <> "" Then .Parameters.AddWithValue("@ClassRef_FullName", sINF.ClassRef_FullName) : sSQL = sSQL & ",ClassRef_FullName" : sSQL1 = sSQL1 & ",@ClassRef_FullName"
                        If sINF.PurchaseDate <> "" Then .Parameters.AddWithValue("@PurchaseDate", Convert.ToDateTime(sINF.PurchaseDate)) : sSQL = sSQL & ",PurchaseDate" : sSQL1 = sSQL1 & ",@PurchaseDate"
                        If sINF.PurchaseCost <> "" Then .Parameters.AddWithValue("@PurchaseCost", Convert.ToDecimal(sINF.PurchaseCost, Globalization.CultureInfo.InvariantCulture)) : sSQL = sSQL & ",PurchaseCost" : sSQL1 = sSQL1 & ",@PurchaseCost"
                        If sINF.VendorOrPayeeName <> "" Then .Parameters.AddWithValue("@VendorOrPayeeName", sINF.VendorOrPayeeName) : sSQL = sSQL & ",VendorOrPayeeName" : sSQL1 = sSQL1 & ",@VendorOrPayeeName"
                        If sINF.AssetAccountRef_ListID <> "" Then .Parameters.AddWithValue("@AssetAccountRef_ListID", sINF.AssetAccountRef_ListID) : sSQL = sSQL & ",AssetAccountRef_ListID" : sSQL1 = sSQL1 & ",@AssetAccountRef_ListID"
                        If sINF.AssetAccountRef_FullName <> "" Then .Parameters.AddWithValue("@AssetAccountRef_FullName", sINF.AssetAccountRef_FullName) : sSQL = sSQL & ",AssetAccountRef_FullName" : sSQL1 = sSQL1 & ",@AssetAccountRef_FullName"

                        If sINF.FixedAssetSalesInfo_SalesDesc <> "" Then .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesDesc", sINF.FixedAssetSalesInfo_SalesDesc) : sSQL = sSQL & ",FixedAssetSalesInfo_SalesDesc" : sSQL1 = sSQL1 & ",@FixedAssetSalesInfo_SalesDesc"
                        If sINF.FixedAssetSalesInfo_SalesDate <> "" Then .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesDate", Convert.ToDateTime(sINF.FixedAssetSalesInfo_SalesDate)) : sSQL = sSQL & ",FixedAssetSalesInfo_SalesDate" : sSQL1 = sSQL1 & ",@FixedAssetSalesInfo_SalesDate"
                        If sINF.FixedAssetSalesInfo_SalesPrice <> "" Then .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesPrice", Convert.ToDecimal(sINF.FixedAssetSalesInfo_SalesPrice, Globalization.CultureInfo.InvariantCulture)) : sSQL = sSQL & ",FixedAssetSalesInfo_SalesPrice" : sSQL1 = sSQL1 & ",@FixedAssetSalesInfo_SalesPrice"
                        If sINF.FixedAssetSalesInfo_SalesExpense <> "" Then .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesExpense", Convert.ToDecimal(sINF.FixedAssetSalesInfo_SalesExpense, Globalization.CultureInfo.InvariantCulture)) : sSQL = sSQL & ",FixedAssetSalesInfo_SalesExpense" : sSQL1 = sSQL1 & ",@FixedAssetSalesInfo_SalesExpense"

                        If sINF.AssetDesc <> "" Then .Parameters.AddWithValue("@AssetDesc", sINF.AssetDesc) : sSQL = sSQL & ",AssetDesc" : sSQL1 = sSQL1 & ",@AssetDesc"
                        If sINF.Location <> "" Then .Parameters.AddWithValue("@Location", sINF.Location) : sSQL = sSQL & ",Location" : sSQL1 = sSQL1 & ",@Location"
                        If sINF.PONumber <> "" Then .Parameters.AddWithValue("@PONumber", sINF.PONumber) : sSQL = sSQL & ",PONumber" : sSQL1 = sSQL1 & ",@PONumber"
                        If sINF.SerialNumber <> "" Then .Parameters.AddWithValue("@SerialNumber", sINF.SerialNumber) : sSQL = sSQL & ",SerialNumber" : sSQL1 = sSQL1 & ",@SerialNumber"
                        If sINF.WarrantyExpDate <> "" Then .Parameters.AddWithValue("@WarrantyExpDate", Convert.ToDateTime(sINF.WarrantyExpDate)) : sSQL = sSQL & ",WarrantyExpDate" : sSQL1 = sSQL1 & ",@WarrantyExpDate"
                        If sINF.Notes <> "" Then .Parameters.AddWithValue("@Notes", sINF.Notes) : sSQL = sSQL & ",Notes" : sSQL1 = sSQL1 & ",@Notes"
                        If sINF.AssetNumber <> "" Then .Parameters.AddWithValue("@AssetNumber", sINF.AssetNumber) : sSQL = sSQL & ",AssetNumber" : sSQL1 = sSQL1 & ",@AssetNumber"
                        If sINF.CostBasis <> "" Then .Parameters.AddWithValue("@CostBasis", Convert.ToDecimal(sINF.CostBasis, Globalization.CultureInfo.InvariantCulture)) : sSQL = sSQL & ",CostBasis" : sSQL1 = sSQL1 & ",@CostBasis"
                        If sINF.YearEndAccumulatedDepreciation <> "" Then .Parameters.AddWithValue("@YearEndAccumulatedDepreciation", Convert.ToDecimal(sINF.YearEndAccumulatedDepreciation, Globalization.CultureInfo.InvariantCulture)) : sSQL = sSQL & ",YearEndAccumulatedDepreciation" : sSQL1 = sSQL1 & ",@YearEndAccumulatedDepreciation"
                        If sINF.YearEndBookValue <> "" Then .Parameters.AddWithValue("@YearEndBookValue", Convert.ToDecimal(sINF.YearEndBookValue, Globalization.CultureInfo.InvariantCulture)) : sSQL = sSQL & ",YearEndBookValue" : sSQL1 = sSQL1 & ",@YearEndBookValue"
                        If sINF.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", sINF.ExternalGUID) : sSQL = sSQL & ",ExternalGUID" : sSQL1 = sSQL1 & ",@ExternalGUID"
                        If sINF.CustomField1 <> "" Then .Parameters.AddWithValue("@CustomField1", sINF.CustomField1) : sSQL = sSQL & ",CustomField1" : sSQL1 = sSQL1 & ",@CustomField1"
                        If sINF.CustomField2 <> "" Then .Parameters.AddWithValue("@CustomField2", sINF.CustomField2) : sSQL = sSQL & ",CustomField2" : sSQL1 = sSQL1 & ",@CustomField2"
                        If sINF.CustomField3 <> "" Then .Parameters.AddWithValue("@CustomField3", sINF.CustomField3) : sSQL = sSQL & ",CustomField3" : sSQL1 = sSQL1 & ",@CustomField3"
                        If sINF.CustomField4 <> "" Then .Parameters.AddWithValue("@CustomField4", sINF.CustomField4) : sSQL = sSQL & ",CustomField4" : sSQL1 = sSQL1 & ",@CustomField4"
                        If sINF.CustomField5 <> "" Then .Parameters.AddWithValue("@CustomField5", sINF.CustomField5) : sSQL = sSQL & ",CustomField5" : sSQL1 = sSQL1 & ",@CustomField5"
                        If sINF.CustomField6 <> "" Then .Parameters.AddWithValue("@CustomField6", sINF.CustomField6) : sSQL = sSQL & ",CustomField6" : sSQL1 = sSQL1 & ",@CustomField6"
                        If sINF.CustomField7 <> "" Then .Parameters.AddWithValue("@CustomField7", sINF.CustomField7) : sSQL = sSQL & ",CustomField7" : sSQL1 = sSQL1 & ",@CustomField7"
                        If sINF.CustomField8 <> "" Then .Parameters.AddWithValue("@CustomField8", sINF.CustomField8) : sSQL = sSQL & ",CustomField8" : sSQL1 = sSQL1 & ",@CustomField8"
                        If sINF.CustomField9 <> "" Then .Parameters.AddWithValue("@CustomField9", sINF.CustomField9) : sSQL = sSQL & ",CustomField9" : sSQL1 = sSQL1 & ",@CustomField9"
                        If sINF.CustomField10 <> "" Then .Parameters.AddWithValue("@CustomField10", sINF.CustomField10) : sSQL = sSQL & ",CustomField10" : sSQL1 = sSQL1 & ",@CustomField10"
                        If sINF.CustomField11 <> "" Then .Parameters.AddWithValue("@CustomField11", sINF.CustomField11) : sSQL = sSQL & ",CustomField11" : sSQL1 = sSQL1 & ",@CustomField11"
                        If sINF.CustomField12 <> "" Then .Parameters.AddWithValue("@CustomField12", sINF.CustomField12) : sSQL = sSQL & ",CustomField12" : sSQL1 = sSQL1 & ",@CustomField12"
                        If sINF.CustomField13 <> "" Then .Parameters.AddWithValue("@CustomField13", sINF.CustomField13) : sSQL = sSQL & ",CustomField13" : sSQL1 = sSQL1 & ",@CustomField13"
                        If sINF.CustomField14 <> "" Then .Parameters.AddWithValue("@CustomField14", sINF.CustomField14) : sSQL = sSQL & ",CustomField14" : sSQL1 = sSQL1 & ",@CustomField14"
                        If sINF.CustomField15 <> "" Then .Parameters.AddWithValue("@CustomField15", sINF.CustomField15) : sSQL = sSQL & ",CustomField15" : sSQL1 = sSQL1 & ",@CustomField15"

                        ' Unlike the UPDATE path, the INSERT never sets LSData.
                        If sINF.UserData <> "" Then .Parameters.AddWithValue("@UserData", sINF.UserData) : sSQL = sSQL & ",UserData" : sSQL1 = sSQL1 & ",@UserData"

                        ' Worked example: with ListID empty and Name and IsActive set, sSQL is
                        ' ',Name,IsActive' and sSQL1 is ',@Name,@IsActive'. After TrimStart the
                        ' statement is 'INSERT INTO itemfixedasset ( Name,IsActive ) VALUES (
                        ' @Name,@IsActive )'. Until this line runs, sql1 holds only 'INSERT INTO
                        ' itemfixedasset ( ', which is what the Catch logs if a conversion fails
                        ' earlier.
                        sql1 = sql1 & sSQL.TrimStart(","c) & " ) VALUES ( " & sSQL1.TrimStart(","c) & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after the INSERT returns without an exception.
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' Disposes the command even when the failure came before its own Dispose call. The
                ' Catch does not rethrow, so the loop moves on to the next record instead of
                ' ending the batch.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log text carries the ListID and the SQL assembled so far, followed by the
                ' exception message, so a failure can be matched to its record and statement.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & sINF.ListID & ". " & sql1 & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try
        Next

        ' The second pass runs only after every record has been tried in the first pass, and it
        ' walks the whole list again, including records that failed there.
        For Each sINF In _itemFixedAssetList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                ' Here the status message is raised before the cancel check, so it may appear just
                ' before the run stops.
                If gCancel Then RaiseEvent CancelEvent() : Exit Sub
                ' DeleteListRecordFromDB is called with the items table and this ListID before the
                ' INSERT. No existence check is made in this pass, so the row is always inserted
                ' afresh rather than updated.
                DeleteListRecordFromDB("items", sINF.ListID, False)


                sSQL = ""
                sSQL1 = ""
                sql1 = "INSERT INTO items ( "
                commandAccess = New OleDbCommand
                With commandAccess
                    .Parameters.Clear()

                    ' Only a handful of properties reach the items table. As in the first pass,
                    ' ListID has no leading comma, and the TrimStart below handles an empty
                    ' ListID.
                    If sINF.ListID <> "" Then .Parameters.AddWithValue("@ListID", sINF.ListID) : sSQL = sSQL & "ListID" : sSQL1 = sSQL1 & "@ListID"
                    ' The asset's Name is stored in the items table's FullName column.
                    If sINF.Name <> "" Then .Parameters.AddWithValue("@FullName", sINF.Name) : sSQL = sSQL & ",FullName" : sSQL1 = sSQL1 & ",@FullName"
                    ' Added unconditionally, so every items row carries TableNameDB. The column
                    ' list also always has at least this entry, even when every other property is
                    ' empty.
                    .Parameters.AddWithValue("@TableName", TableNameDB) : sSQL = sSQL & ",TableName" : sSQL1 = sSQL1 & ",@TableName"
                    If sINF.BarCodeValue <> "" Then .Parameters.AddWithValue("@BarCodeValue", sINF.BarCodeValue) : sSQL = sSQL & ",BarCodeValue" : sSQL1 = sSQL1 & ",@BarCodeValue"

                    If sINF.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", sINF.ExternalGUID) : sSQL = sSQL & ",ExternalGUID" : sSQL1 = sSQL1 & ",@ExternalGUID"

                    ' With only ListID and Name set, the statement is 'INSERT INTO items (
                    ' ListID,FullName,TableName ) VALUES ( @ListID,@FullName,@TableName )', which
                    ' matches the order in which the three parameters were added.
                    sql1 = sql1 & sSQL.TrimStart(","c) & " ) VALUES ( " & sSQL1.TrimStart(","c) & " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = sql1
                End With
                ' No counter is incremented here, so gRowsAdded and gRowsUpdated reflect only the
                ' itemfixedasset pass.
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            Catch ex As Exception
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' Failures are logged and recorded as in the first pass, and the loop continues
                ' with the next record.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & sINF.ListID & ". " & sql1 & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next


    End Sub

End Class
