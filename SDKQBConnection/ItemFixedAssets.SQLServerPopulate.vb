#Region "Imports"
Imports System.Data.SqlClient

Imports Oracle.ManagedDataAccess.Client
#End Region

Partial Public Class ItemFixedAssets


#Region "Database Functions"

    ''' <summary>
    ''' Upserts each fixed-asset record into itemfixedasset by ListID. It then writes a row for each
    ''' record into the shared items table. An empty list runs neither loop and raises no events.
    ''' </summary>
    Private Sub SQLServerPopulate(_itemFixedAssetList As List(Of ItemFixedAsset))

        ' Holds only the existence query text, which is rebuilt with the same words for each
        ' record that runs the check.
        Dim sSQLCountCmd As String = ""
        ' One variable serves every statement in both loops. The first loop clears it before the
        ' check, and each branch assigns it fresh before adding fields, so the first Catch logs
        ' text that belongs to the current record.
        Dim sSQLCmd As String = ""
        ' Column names for the INSERT statements. The list is cleared before each insert in both
        ' loops, so names from one record never carry into the next.
        Dim sSQLFieldList As String = ""
        ' Parameter placeholders for the same INSERT statements. They are kept in the same order
        ' as sSQLFieldList, so each placeholder lines up with its column.
        Dim sSQLValueList As String = ""
        ' Declared outside the loop, so a record that skips the count query below sees the value
        ' left by the previous record. Before any lookup has run, that value is 0.
        Dim iCount As Object = 0

        'Add records
        For Each oItemFixedAsset As ItemFixedAsset In _itemFixedAssetList

            ' The Try covers one record. A failure is logged, that record is skipped and the loop
            ' moves on. Rows already written stay written, because this method opens no
            ' transaction.
            Try

                'exit if cancel button pressed
                If gCancel = True Then
                    ' Cancel exits the whole Sub, so the items loop below is skipped as well.
                    ' Records processed before the cancel remain in the database.
                    RaiseEvent CancelEvent()
                    ' No command has been built for this record yet, so leaving the Try here
                    ' leaves nothing open for the current record.
                    Exit Sub
                End If

                ' Counted before any work, so a record that later fails still advances the
                ' progress count.
                gRecordSent += 1

                'check to see if primary key exists in database
                sSQLCmd = ""
                ' Raised once per record, before any database work, with the same text every time.
                RaiseEvent StatusEvent("Sending to database: ItemFixedAsset")
                ' The counter has just been incremented. With gRecordSent starting at 0 and
                ' gtotalRecord at 5, the first record reports 1 of 5 and the last reports 5 of 5.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only under this condition. Otherwise iCount keeps its
                ' last value and decides between update and insert.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' ListID is bound as the @ListID parameter, so its text is never spliced into
                    ' the SQL. The If around this line is checked for each record. If it is false
                    ' for every record, no count ever runs, iCount stays at 0, and every record
                    ' takes the INSERT branch.
                    sSQLCountCmd = "SELECT COUNT(*) FROM itemfixedasset WHERE ListID = @ListID"
                    ' oConnSQL must already be open, because SqlCommand does not open its
                    ' connection.
                    commandSQL = New SqlCommand(sSQLCountCmd, oConnSQL)
                    ' A Nothing value would leave the parameter without a value, and SqlClient
                    ' rejects that. A missing ListID is therefore sent as an empty string.
                    commandSQL.Parameters.AddWithValue("@ListID", If(oItemFixedAsset.ListID, ""))
                    ' COUNT(*) comes back as a boxed Integer, so iCount holds 0 or more after this
                    ' call.
                    iCount = commandSQL.ExecuteScalar
                    ' ExecuteScalar has already put its value into iCount, so the command can be
                    ' disposed before the branch chooses UPDATE or INSERT.
                    commandSQL.Dispose()
                End If


                ' iCount is Object, so this comparison is late bound and needs Option Strict Off.
                If iCount > 0 Then 'already exists, do update
                    'update existing record
                    sSQLCmd = "UPDATE itemfixedasset Set "
                    ' A fresh command for each record keeps parameters from one record out of the
                    ' next.
                    commandSQL = New SqlCommand
                    ' The With block adds each parameter together with its SET fragment and
                    ' assigns the connection and finished text only at the end.
                    With commandSQL
                        .Parameters.Clear()
                        ' In VB, a Nothing string compares equal to "", so a field that is Nothing
                        ' or empty is left out. On update, that column keeps its stored value, so
                        ' a field cleared at the source is not cleared here. This assignment
                        ' carries no comma, and every later one adds its own leading comma, so it
                        ' has to stay first.
                        If oItemFixedAsset.TimeCreated <> "" Then
                            ' Converting before AddWithValue makes the parameter a DateTime rather
                            ' than NVarChar text. Convert.ToDateTime parses with the current
                            ' culture. Text it cannot parse throws, which sends the record to the
                            ' Catch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oItemFixedAsset.TimeCreated))
                            ' When TimeCreated is empty, the SET list starts with the comma of
                            ' whichever field comes next. The Replace after LSData removes that
                            ' comma.
                            sSQLCmd = sSQLCmd & "TimeCreated=@TimeCreated"
                        End If
                        If oItemFixedAsset.TimeModified <> "" Then
                            ' TimeModified is parsed with the current culture, like TimeCreated.
                            ' The same day-and-month text can therefore give a different DateTime
                            ' on machines with different date-order settings.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oItemFixedAsset.TimeModified))
                            sSQLCmd = sSQLCmd & ",TimeModified=@TimeModified"
                        End If
                        If oItemFixedAsset.EditSequence <> "" Then
                            ' EditSequence is sent as text with no conversion, so it can fail only
                            ' when the statement runs, not while the statement is built.
                            .Parameters.AddWithValue("@EditSequence", oItemFixedAsset.EditSequence)
                            sSQLCmd = sSQLCmd & ",EditSequence=@EditSequence"
                        End If
                        If oItemFixedAsset.Name <> "" Then
                            ' Only Nothing and an empty string are skipped. A Name made of spaces
                            ' passes the check and is written as it is, because nothing here trims
                            ' values.
                            .Parameters.AddWithValue("@Name", oItemFixedAsset.Name)
                            sSQLCmd = sSQLCmd & ",Name=@Name"
                        End If

                        If oItemFixedAsset.BarCodeValue <> "" Then
                            ' BarCodeValue is written without conversion. The second loop also
                            ' copies it into the items row.
                            .Parameters.AddWithValue("@BarCodeValue", oItemFixedAsset.BarCodeValue)
                            sSQLCmd = sSQLCmd & ",BarCodeValue=@BarCodeValue"
                        End If
                        If oItemFixedAsset.AssignEvenIfUsed <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any case, with
                            ' surrounding spaces allowed. Text such as "1" or "yes" throws and the
                            ' record is skipped.
                            .Parameters.AddWithValue("@AssignEvenIfUsed", Convert.ToBoolean(oItemFixedAsset.AssignEvenIfUsed))
                            sSQLCmd = sSQLCmd & ",AssignEvenIfUsed=@AssignEvenIfUsed"
                        End If
                        If oItemFixedAsset.AllowOverride <> "" Then
                            ' As a Boolean parameter, AllowOverride reaches SQL Server as a bit,
                            ' with True sent as 1 and False as 0.
                            .Parameters.AddWithValue("@AllowOverride", Convert.ToBoolean(oItemFixedAsset.AllowOverride))
                            sSQLCmd = sSQLCmd & ",AllowOverride=@AllowOverride"
                        End If

                        If oItemFixedAsset.IsActive <> "" Then
                            ' IsActive follows the same Convert.ToBoolean rule. Text that is
                            ' neither True nor False stops the whole UPDATE for this record, not
                            ' just this column.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oItemFixedAsset.IsActive))
                            sSQLCmd = sSQLCmd & ",IsActive=@IsActive"
                        End If
                        If oItemFixedAsset.AcquiredAs <> "" Then
                            ' AcquiredAs is copied as text and is not checked against any set of
                            ' allowed values here.
                            .Parameters.AddWithValue("@AcquiredAs", oItemFixedAsset.AcquiredAs)
                            sSQLCmd = sSQLCmd & ",AcquiredAs=@AcquiredAs"
                        End If
                        If oItemFixedAsset.PurchaseDesc <> "" Then
                            .Parameters.AddWithValue("@PurchaseDesc", oItemFixedAsset.PurchaseDesc)
                            sSQLCmd = sSQLCmd & ",PurchaseDesc=@PurchaseDesc"
                        End If

                        If oItemFixedAsset.ClassRef_ListID <> "" Then
                            ' ClassRef_ListID and ClassRef_FullName are checked separately, so an
                            ' update can change one of the pair and leave the other as stored.
                            .Parameters.AddWithValue("@ClassRef_ListID", oItemFixedAsset.ClassRef_ListID)
                            sSQLCmd = sSQLCmd & ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If oItemFixedAsset.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oItemFixedAsset.ClassRef_FullName)
                            sSQLCmd = sSQLCmd & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If oItemFixedAsset.PurchaseDate <> "" Then
                            ' PurchaseDate uses the same DateTime conversion as TimeCreated. One
                            ' date that cannot be parsed aborts the record even when every other
                            ' field is valid.
                            .Parameters.AddWithValue("@PurchaseDate", Convert.ToDateTime(oItemFixedAsset.PurchaseDate))
                            sSQLCmd = sSQLCmd & ",PurchaseDate=@PurchaseDate"
                        End If
                        If oItemFixedAsset.PurchaseCost <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so "1,250.50" becomes
                            ' 1250.50 on any machine and is sent as a Decimal parameter.
                            .Parameters.AddWithValue("@PurchaseCost", Convert.ToDecimal(oItemFixedAsset.PurchaseCost, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",PurchaseCost=@PurchaseCost"
                        End If
                        If oItemFixedAsset.VendorOrPayeeName <> "" Then
                            .Parameters.AddWithValue("@VendorOrPayeeName", oItemFixedAsset.VendorOrPayeeName)
                            sSQLCmd = sSQLCmd & ",VendorOrPayeeName=@VendorOrPayeeName"
                        End If

                        If oItemFixedAsset.AssetAccountRef_ListID <> "" Then
                            ' AssetAccountRef_ListID and AssetAccountRef_FullName are written
                            ' independently, like the class reference pair.
                            .Parameters.AddWithValue("@AssetAccountRef_ListID", oItemFixedAsset.AssetAccountRef_ListID)
                            sSQLCmd = sSQLCmd & ",AssetAccountRef_ListID=@AssetAccountRef_ListID"
                        End If

                        If oItemFixedAsset.AssetAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AssetAccountRef_FullName", oItemFixedAsset.AssetAccountRef_FullName)
                            sSQLCmd = sSQLCmd & ",AssetAccountRef_FullName=@AssetAccountRef_FullName"
                        End If
                        If oItemFixedAsset.FixedAssetSalesInfo_SalesDesc <> "" Then
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesDesc", oItemFixedAsset.FixedAssetSalesInfo_SalesDesc)
                            sSQLCmd = sSQLCmd & ",FixedAssetSalesInfo_SalesDesc=@FixedAssetSalesInfo_SalesDesc"
                        End If
                        If oItemFixedAsset.FixedAssetSalesInfo_SalesDate <> "" Then
                            ' A parsed SalesDate below the range of the SQL Server datetime type
                            ' passes Convert.ToDateTime. It fails only when ExecuteNonQuery runs,
                            ' which also sends the record to the Catch.
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesDate", Convert.ToDateTime(oItemFixedAsset.FixedAssetSalesInfo_SalesDate))
                            sSQLCmd = sSQLCmd & ",FixedAssetSalesInfo_SalesDate=@FixedAssetSalesInfo_SalesDate"
                        End If
                        If oItemFixedAsset.FixedAssetSalesInfo_SalesPrice <> "" Then
                            ' NumberStyles.Number applies here, so a leading sign is accepted and
                            ' "-25.00" gives -25.00. A currency symbol or exponent form such as
                            ' "1E3" throws instead.
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesPrice", Convert.ToDecimal(oItemFixedAsset.FixedAssetSalesInfo_SalesPrice, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",FixedAssetSalesInfo_SalesPrice=@FixedAssetSalesInfo_SalesPrice"
                        End If
                        If oItemFixedAsset.FixedAssetSalesInfo_SalesExpense <> "" Then
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesExpense", Convert.ToDecimal(oItemFixedAsset.FixedAssetSalesInfo_SalesExpense, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",FixedAssetSalesInfo_SalesExpense=@FixedAssetSalesInfo_SalesExpense"
                        End If

                        ' AssetDesc, Location, PONumber, SerialNumber and Notes are plain text
                        ' fields. Each one updates its column only when the record has a value for
                        ' it.
                        If oItemFixedAsset.AssetDesc <> "" Then
                            .Parameters.AddWithValue("@AssetDesc", oItemFixedAsset.AssetDesc)
                            sSQLCmd = sSQLCmd & ",AssetDesc=@AssetDesc"
                        End If

                        If oItemFixedAsset.Location <> "" Then
                            .Parameters.AddWithValue("@Location", oItemFixedAsset.Location)
                            sSQLCmd = sSQLCmd & ",Location=@Location"
                        End If

                        If oItemFixedAsset.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", oItemFixedAsset.PONumber)
                            sSQLCmd = sSQLCmd & ",PONumber=@PONumber"
                        End If

                        If oItemFixedAsset.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", oItemFixedAsset.SerialNumber)
                            sSQLCmd = sSQLCmd & ",SerialNumber=@SerialNumber"
                        End If

                        If oItemFixedAsset.WarrantyExpDate <> "" Then
                            ' WarrantyExpDate uses the same current-culture DateTime parse as the
                            ' other date fields.
                            .Parameters.AddWithValue("@WarrantyExpDate", Convert.ToDateTime(oItemFixedAsset.WarrantyExpDate))
                            sSQLCmd = sSQLCmd & ",WarrantyExpDate=@WarrantyExpDate"
                        End If

                        If oItemFixedAsset.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", oItemFixedAsset.Notes)
                            sSQLCmd = sSQLCmd & ",Notes=@Notes"
                        End If

                        If oItemFixedAsset.AssetNumber <> "" Then
                            .Parameters.AddWithValue("@AssetNumber", oItemFixedAsset.AssetNumber)
                            sSQLCmd = sSQLCmd & ",AssetNumber=@AssetNumber"
                        End If

                        If oItemFixedAsset.CostBasis <> "" Then
                            ' CostBasis, YearEndAccumulatedDepreciation and YearEndBookValue are
                            ' each converted on their own. None of them is computed from the
                            ' others here.
                            .Parameters.AddWithValue("@CostBasis", Convert.ToDecimal(oItemFixedAsset.CostBasis, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",CostBasis=@CostBasis"
                        End If
                        If oItemFixedAsset.YearEndAccumulatedDepreciation <> "" Then
                            .Parameters.AddWithValue("@YearEndAccumulatedDepreciation", Convert.ToDecimal(oItemFixedAsset.YearEndAccumulatedDepreciation, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",YearEndAccumulatedDepreciation=@YearEndAccumulatedDepreciation"
                        End If
                        ' Text such as "0" is not empty, so it is written and sets the column to
                        ' zero. Only a missing or empty value keeps the stored one.
                        If oItemFixedAsset.YearEndBookValue <> "" Then
                            .Parameters.AddWithValue("@YearEndBookValue", Convert.ToDecimal(oItemFixedAsset.YearEndBookValue, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",YearEndBookValue=@YearEndBookValue"
                        End If
                        If oItemFixedAsset.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as text rather than parsed as a Guid here. The
                            ' second loop also writes it to the items row.
                            .Parameters.AddWithValue("@ExternalGUID", oItemFixedAsset.ExternalGUID)
                            sSQLCmd = sSQLCmd & ",ExternalGUID=@ExternalGUID"
                        End If


                        If oItemFixedAsset.CustomField1 <> "" Then
                            ' CustomField1 through CustomField15 are bound as text with no
                            ' conversion, so none of these blocks can throw while the statement is
                            ' being built.
                            .Parameters.AddWithValue("@CustomField1", oItemFixedAsset.CustomField1)
                            sSQLCmd = sSQLCmd & ",CustomField1=@CustomField1"
                        End If
                        If oItemFixedAsset.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oItemFixedAsset.CustomField2)
                            sSQLCmd = sSQLCmd & ",CustomField2=@CustomField2"
                        End If
                        If oItemFixedAsset.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oItemFixedAsset.CustomField3)
                            sSQLCmd = sSQLCmd & ",CustomField3=@CustomField3"
                        End If
                        If oItemFixedAsset.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oItemFixedAsset.CustomField4)
                            sSQLCmd = sSQLCmd & ",CustomField4=@CustomField4"
                        End If
                        If oItemFixedAsset.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oItemFixedAsset.CustomField5)
                            sSQLCmd = sSQLCmd & ",CustomField5=@CustomField5"
                        End If
                        If oItemFixedAsset.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oItemFixedAsset.CustomField6)
                            sSQLCmd = sSQLCmd & ",CustomField6=@CustomField6"
                        End If
                        If oItemFixedAsset.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oItemFixedAsset.CustomField7)
                            sSQLCmd = sSQLCmd & ",CustomField7=@CustomField7"
                        End If
                        If oItemFixedAsset.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oItemFixedAsset.CustomField8)
                            sSQLCmd = sSQLCmd & ",CustomField8=@CustomField8"
                        End If
                        If oItemFixedAsset.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oItemFixedAsset.CustomField9)
                            sSQLCmd = sSQLCmd & ",CustomField9=@CustomField9"
                        End If
                        If oItemFixedAsset.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oItemFixedAsset.CustomField10)
                            sSQLCmd = sSQLCmd & ",CustomField10=@CustomField10"
                        End If
                        If oItemFixedAsset.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oItemFixedAsset.CustomField11)
                            sSQLCmd = sSQLCmd & ",CustomField11=@CustomField11"
                        End If
                        If oItemFixedAsset.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oItemFixedAsset.CustomField12)
                            sSQLCmd = sSQLCmd & ",CustomField12=@CustomField12"
                        End If
                        If oItemFixedAsset.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oItemFixedAsset.CustomField13)
                            sSQLCmd = sSQLCmd & ",CustomField13=@CustomField13"
                        End If
                        If oItemFixedAsset.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oItemFixedAsset.CustomField14)
                            sSQLCmd = sSQLCmd & ",CustomField14=@CustomField14"
                        End If
                        If oItemFixedAsset.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oItemFixedAsset.CustomField15)
                            sSQLCmd = sSQLCmd & ",CustomField15=@CustomField15"
                        End If


                        ' LSData is set to an empty string on every update, whatever it held
                        ' before. The insert branch leaves this column out.
                        .Parameters.AddWithValue("@LSData", "")
                        sSQLCmd = sSQLCmd & ",LSData=@LSData"
                        ' This Replace matters only when TimeCreated was empty. With TimeCreated
                        ' empty and TimeModified set, the text reads "UPDATE itemfixedasset Set
                        ' ,TimeModified=@TimeModified,LSData=@LSData" and becomes "Set
                        ' TimeModified=...". Because LSData is always added, the SET list is never
                        ' empty. The match is case-sensitive and depends on "Set " being spelled
                        ' as it is above.
                        sSQLCmd = sSQLCmd.Replace("Set ,", "Set ")
                        ' UserData is written only when non-empty, so an existing value survives a
                        ' record that has none.
                        If oItemFixedAsset.UserData <> "" Then
                            ' UserData is appended after the Replace. Its leading comma always
                            ' follows LSData, so the Replace is not needed for it.
                            .Parameters.AddWithValue("@UserData", oItemFixedAsset.UserData)
                            sSQLCmd = sSQLCmd & ",UserData=@UserData"
                        End If

                        ' This uses the same Nothing-to-empty fallback as the count query, so the
                        ' WHERE matches on the same value that query counted.
                        .Parameters.AddWithValue("@ListID", If(oItemFixedAsset.ListID, ""))
                        ' The WHERE clause filters only on ListID. If several rows share that
                        ' ListID, every one of them receives the same SET values.
                        sSQLCmd = sSQLCmd & " WHERE ListID=@ListID"

                        ' The connection and text are assigned after all parameters are added.
                        ' Every @name in the text has a matching parameter, because each one is
                        ' added in the same If block.
                        .Connection = oConnSQL
                        ' CommandType.Text is already the default for a new SqlCommand. Setting it
                        ' marks the command text as plain SQL.
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd

                    End With

                    'execute query
                    commandSQL.ExecuteNonQuery()
                    ' The command is disposed here on success. On failure, the Catch disposes it
                    ' instead.
                    commandSQL.Dispose()

                    ' Incremented only after ExecuteNonQuery returns without an exception. The
                    ' number of rows it reports is not checked.
                    gRowsUpdated = gRowsUpdated + 1

                Else 'not exists, do insert

                    'create new record
                    sSQLFieldList = ""
                    sSQLValueList = ""
                    ' The field list and the value list grow in step, so the nth column always
                    ' pairs with the nth parameter. Any new field must append to both.
                    sSQLCmd = "INSERT INTO itemfixedasset ( "
                    ' A fresh command is built for the insert, so no parameter from the count
                    ' query or an earlier record is present.
                    commandSQL = New SqlCommand

                    With commandSQL
                        .Parameters.Clear()
                        ' ListID is added without a comma and every later field adds a leading
                        ' comma, so it has to stay first.
                        If oItemFixedAsset.ListID <> "" Then
                            ' Unlike the UPDATE, the insert takes ListID as given rather than
                            ' through the If fallback. A Nothing or empty ListID leaves the column
                            ' out of the insert.
                            .Parameters.AddWithValue("@ListID", oItemFixedAsset.ListID)
                            sSQLFieldList = sSQLFieldList & "ListID"
                            sSQLValueList = sSQLValueList & "@ListID"
                        End If
                        If oItemFixedAsset.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oItemFixedAsset.TimeCreated))
                            ' With ListID empty and TimeCreated set, the lists begin
                            ' ",TimeCreated" and ",@TimeCreated". The TrimStart in the final
                            ' assembly removes those leading commas.
                            sSQLFieldList = sSQLFieldList & ",TimeCreated"
                            sSQLValueList = sSQLValueList & ",@TimeCreated"
                        End If
                        If oItemFixedAsset.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oItemFixedAsset.TimeModified))
                            sSQLFieldList = sSQLFieldList & ",TimeModified"
                            sSQLValueList = sSQLValueList & ",@TimeModified"
                        End If
                        If oItemFixedAsset.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oItemFixedAsset.EditSequence)
                            sSQLFieldList = sSQLFieldList & ",EditSequence"
                            sSQLValueList = sSQLValueList & ",@EditSequence"
                        End If
                        If oItemFixedAsset.Name <> "" Then
                            ' Name goes to the itemfixedasset Name column here. In the second loop
                            ' it also fills the items FullName column.
                            .Parameters.AddWithValue("@Name", oItemFixedAsset.Name)
                            sSQLFieldList = sSQLFieldList & ",Name"
                            sSQLValueList = sSQLValueList & ",@Name"
                        End If

                        If oItemFixedAsset.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", oItemFixedAsset.BarCodeValue)
                            sSQLFieldList = sSQLFieldList & ",BarCodeValue"
                            sSQLValueList = sSQLValueList & ",@BarCodeValue"
                        End If
                        If oItemFixedAsset.AssignEvenIfUsed <> "" Then
                            ' Each Boolean, date and decimal conversion runs before the statement
                            ' executes. A bad value throws at that point, and no itemfixedasset
                            ' row is inserted for the record.
                            .Parameters.AddWithValue("@AssignEvenIfUsed", Convert.ToBoolean(oItemFixedAsset.AssignEvenIfUsed))
                            sSQLFieldList = sSQLFieldList & ",AssignEvenIfUsed"
                            sSQLValueList = sSQLValueList & ",@AssignEvenIfUsed"
                        End If
                        If oItemFixedAsset.AllowOverride <> "" Then
                            .Parameters.AddWithValue("@AllowOverride", Convert.ToBoolean(oItemFixedAsset.AllowOverride))
                            sSQLFieldList = sSQLFieldList & ",AllowOverride"
                            sSQLValueList = sSQLValueList & ",@AllowOverride"
                        End If
                        If oItemFixedAsset.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oItemFixedAsset.IsActive))
                            sSQLFieldList = sSQLFieldList & ",IsActive"
                            sSQLValueList = sSQLValueList & ",@IsActive"
                        End If
                        If oItemFixedAsset.AcquiredAs <> "" Then
                            .Parameters.AddWithValue("@AcquiredAs", oItemFixedAsset.AcquiredAs)
                            sSQLFieldList = sSQLFieldList & ",AcquiredAs"
                            sSQLValueList = sSQLValueList & ",@AcquiredAs"
                        End If
                        If oItemFixedAsset.PurchaseDesc <> "" Then
                            .Parameters.AddWithValue("@PurchaseDesc", oItemFixedAsset.PurchaseDesc)
                            sSQLFieldList = sSQLFieldList & ",PurchaseDesc"
                            sSQLValueList = sSQLValueList & ",@PurchaseDesc"
                        End If

                        If oItemFixedAsset.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", oItemFixedAsset.ClassRef_ListID)
                            sSQLFieldList = sSQLFieldList & ",ClassRef_ListID"
                            sSQLValueList = sSQLValueList & ",@ClassRef_ListID"
                        End If


                        If oItemFixedAsset.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oItemFixedAsset.ClassRef_FullName)
                            sSQLFieldList = sSQLFieldList & ",ClassRef_FullName"
                            sSQLValueList = sSQLValueList & ",@ClassRef_FullName"
                        End If
                        If oItemFixedAsset.PurchaseDate <> "" Then
                            .Parameters.AddWithValue("@PurchaseDate", Convert.ToDateTime(oItemFixedAsset.PurchaseDate))
                            sSQLFieldList = sSQLFieldList & ",PurchaseDate"
                            sSQLValueList = sSQLValueList & ",@PurchaseDate"
                        End If
                        If oItemFixedAsset.PurchaseCost <> "" Then
                            ' The decimal parsing uses the invariant culture, as in the UPDATE
                            ' branch, so both branches turn the same text into the same value.
                            .Parameters.AddWithValue("@PurchaseCost", Convert.ToDecimal(oItemFixedAsset.PurchaseCost, Globalization.CultureInfo.InvariantCulture))
                            sSQLFieldList = sSQLFieldList & ",PurchaseCost"
                            sSQLValueList = sSQLValueList & ",@PurchaseCost"
                        End If
                        If oItemFixedAsset.VendorOrPayeeName <> "" Then
                            .Parameters.AddWithValue("@VendorOrPayeeName", oItemFixedAsset.VendorOrPayeeName)
                            sSQLFieldList = sSQLFieldList & ",VendorOrPayeeName"
                            sSQLValueList = sSQLValueList & ",@VendorOrPayeeName"
                        End If


                        If oItemFixedAsset.AssetAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AssetAccountRef_ListID", oItemFixedAsset.AssetAccountRef_ListID)
                            sSQLFieldList = sSQLFieldList & ",AssetAccountRef_ListID"
                            sSQLValueList = sSQLValueList & ",@AssetAccountRef_ListID"
                        End If

                        If oItemFixedAsset.AssetAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AssetAccountRef_FullName", oItemFixedAsset.AssetAccountRef_FullName)
                            sSQLFieldList = sSQLFieldList & ",AssetAccountRef_FullName"
                            sSQLValueList = sSQLValueList & ",@AssetAccountRef_FullName"
                        End If
                        If oItemFixedAsset.FixedAssetSalesInfo_SalesDesc <> "" Then
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesDesc", oItemFixedAsset.FixedAssetSalesInfo_SalesDesc)
                            sSQLFieldList = sSQLFieldList & ",FixedAssetSalesInfo_SalesDesc"
                            sSQLValueList = sSQLValueList & ",@FixedAssetSalesInfo_SalesDesc"
                        End If
                        If oItemFixedAsset.FixedAssetSalesInfo_SalesDate <> "" Then
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesDate", Convert.ToDateTime(oItemFixedAsset.FixedAssetSalesInfo_SalesDate))
                            sSQLFieldList = sSQLFieldList & ",FixedAssetSalesInfo_SalesDate"
                            sSQLValueList = sSQLValueList & ",@FixedAssetSalesInfo_SalesDate"
                        End If
                        If oItemFixedAsset.FixedAssetSalesInfo_SalesPrice <> "" Then
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesPrice", Convert.ToDecimal(oItemFixedAsset.FixedAssetSalesInfo_SalesPrice, Globalization.CultureInfo.InvariantCulture))
                            sSQLFieldList = sSQLFieldList & ",FixedAssetSalesInfo_SalesPrice"
                            sSQLValueList = sSQLValueList & ",@FixedAssetSalesInfo_SalesPrice"
                        End If
                        If oItemFixedAsset.FixedAssetSalesInfo_SalesExpense <> "" Then
                            .Parameters.AddWithValue("@FixedAssetSalesInfo_SalesExpense", Convert.ToDecimal(oItemFixedAsset.FixedAssetSalesInfo_SalesExpense, Globalization.CultureInfo.InvariantCulture))
                            sSQLFieldList = sSQLFieldList & ",FixedAssetSalesInfo_SalesExpense"
                            sSQLValueList = sSQLValueList & ",@FixedAssetSalesInfo_SalesExpense"
                        End If

                        If oItemFixedAsset.AssetDesc <> "" Then
                            .Parameters.AddWithValue("@AssetDesc", oItemFixedAsset.AssetDesc)
                            sSQLFieldList = sSQLFieldList & ",AssetDesc"
                            sSQLValueList = sSQLValueList & ",@AssetDesc"
                        End If

                        If oItemFixedAsset.Location <> "" Then
                            .Parameters.AddWithValue("@Location", oItemFixedAsset.Location)
                            sSQLFieldList = sSQLFieldList & ",Location"
                            sSQLValueList = sSQLValueList & ",@Location"
                        End If

                        If oItemFixedAsset.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", oItemFixedAsset.PONumber)
                            sSQLFieldList = sSQLFieldList & ",PONumber"
                            sSQLValueList = sSQLValueList & ",@PONumber"
                        End If

                        If oItemFixedAsset.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", oItemFixedAsset.SerialNumber)
                            sSQLFieldList = sSQLFieldList & ",SerialNumber"
                            sSQLValueList = sSQLValueList & ",@SerialNumber"
                        End If

                        If oItemFixedAsset.WarrantyExpDate <> "" Then
                            .Parameters.AddWithValue("@WarrantyExpDate", Convert.ToDateTime(oItemFixedAsset.WarrantyExpDate))
                            sSQLFieldList = sSQLFieldList & ",WarrantyExpDate"
                            sSQLValueList = sSQLValueList & ",@WarrantyExpDate"
                        End If

                        If oItemFixedAsset.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", oItemFixedAsset.Notes)
                            sSQLFieldList = sSQLFieldList & ",Notes"
                            sSQLValueList = sSQLValueList & ",@Notes"
                        End If

                        If oItemFixedAsset.AssetNumber <> "" Then
                            .Parameters.AddWithValue("@AssetNumber", oItemFixedAsset.AssetNumber)
                            sSQLFieldList = sSQLFieldList & ",AssetNumber"
                            sSQLValueList = sSQLValueList & ",@AssetNumber"
                        End If

                        If oItemFixedAsset.CostBasis <> "" Then
                            .Parameters.AddWithValue("@CostBasis", Convert.ToDecimal(oItemFixedAsset.CostBasis, Globalization.CultureInfo.InvariantCulture))
                            sSQLFieldList = sSQLFieldList & ",CostBasis"
                            sSQLValueList = sSQLValueList & ",@CostBasis"
                        End If
                        If oItemFixedAsset.YearEndAccumulatedDepreciation <> "" Then
                            .Parameters.AddWithValue("@YearEndAccumulatedDepreciation", Convert.ToDecimal(oItemFixedAsset.YearEndAccumulatedDepreciation, Globalization.CultureInfo.InvariantCulture))
                            sSQLFieldList = sSQLFieldList & ",YearEndAccumulatedDepreciation"
                            sSQLValueList = sSQLValueList & ",@YearEndAccumulatedDepreciation"
                        End If
                        If oItemFixedAsset.YearEndBookValue <> "" Then
                            .Parameters.AddWithValue("@YearEndBookValue", Convert.ToDecimal(oItemFixedAsset.YearEndBookValue, Globalization.CultureInfo.InvariantCulture))
                            sSQLFieldList = sSQLFieldList & ",YearEndBookValue"
                            sSQLValueList = sSQLValueList & ",@YearEndBookValue"
                        End If
                        If oItemFixedAsset.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oItemFixedAsset.ExternalGUID)
                            sSQLFieldList = sSQLFieldList & ",ExternalGUID"
                            sSQLValueList = sSQLValueList & ",@ExternalGUID"
                        End If


                        If oItemFixedAsset.CustomField1 <> "" Then
                            ' The custom fields are appended in the same order to both lists, one
                            ' column for each placeholder.
                            .Parameters.AddWithValue("@CustomField1", oItemFixedAsset.CustomField1)
                            sSQLFieldList = sSQLFieldList & ",CustomField1"
                            sSQLValueList = sSQLValueList & ",@CustomField1"
                        End If
                        If oItemFixedAsset.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oItemFixedAsset.CustomField2)
                            sSQLFieldList = sSQLFieldList & ",CustomField2"
                            sSQLValueList = sSQLValueList & ",@CustomField2"
                        End If
                        If oItemFixedAsset.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oItemFixedAsset.CustomField3)
                            sSQLFieldList = sSQLFieldList & ",CustomField3"
                            sSQLValueList = sSQLValueList & ",@CustomField3"
                        End If
                        If oItemFixedAsset.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oItemFixedAsset.CustomField4)
                            sSQLFieldList = sSQLFieldList & ",CustomField4"
                            sSQLValueList = sSQLValueList & ",@CustomField4"
                        End If
                        If oItemFixedAsset.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oItemFixedAsset.CustomField5)
                            sSQLFieldList = sSQLFieldList & ",CustomField5"
                            sSQLValueList = sSQLValueList & ",@CustomField5"
                        End If
                        If oItemFixedAsset.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oItemFixedAsset.CustomField6)
                            sSQLFieldList = sSQLFieldList & ",CustomField6"
                            sSQLValueList = sSQLValueList & ",@CustomField6"
                        End If
                        If oItemFixedAsset.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oItemFixedAsset.CustomField7)
                            sSQLFieldList = sSQLFieldList & ",CustomField7"
                            sSQLValueList = sSQLValueList & ",@CustomField7"
                        End If
                        If oItemFixedAsset.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oItemFixedAsset.CustomField8)
                            sSQLFieldList = sSQLFieldList & ",CustomField8"
                            sSQLValueList = sSQLValueList & ",@CustomField8"
                        End If
                        If oItemFixedAsset.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oItemFixedAsset.CustomField9)
                            sSQLFieldList = sSQLFieldList & ",CustomField9"
                            sSQLValueList = sSQLValueList & ",@CustomField9"
                        End If
                        If oItemFixedAsset.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oItemFixedAsset.CustomField10)
                            sSQLFieldList = sSQLFieldList & ",CustomField10"
                            sSQLValueList = sSQLValueList & ",@CustomField10"
                        End If
                        If oItemFixedAsset.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oItemFixedAsset.CustomField11)
                            sSQLFieldList = sSQLFieldList & ",CustomField11"
                            sSQLValueList = sSQLValueList & ",@CustomField11"
                        End If
                        If oItemFixedAsset.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oItemFixedAsset.CustomField12)
                            sSQLFieldList = sSQLFieldList & ",CustomField12"
                            sSQLValueList = sSQLValueList & ",@CustomField12"
                        End If
                        If oItemFixedAsset.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oItemFixedAsset.CustomField13)
                            sSQLFieldList = sSQLFieldList & ",CustomField13"
                            sSQLValueList = sSQLValueList & ",@CustomField13"
                        End If
                        If oItemFixedAsset.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oItemFixedAsset.CustomField14)
                            sSQLFieldList = sSQLFieldList & ",CustomField14"
                            sSQLValueList = sSQLValueList & ",@CustomField14"
                        End If
                        If oItemFixedAsset.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oItemFixedAsset.CustomField15)
                            sSQLFieldList = sSQLFieldList & ",CustomField15"
                            sSQLValueList = sSQLValueList & ",@CustomField15"
                        End If

                        ' On insert, a column left out here takes whatever default the table
                        ' defines.
                        If oItemFixedAsset.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oItemFixedAsset.UserData)
                            sSQLFieldList = sSQLFieldList & ",UserData"
                            sSQLValueList = sSQLValueList & ",@UserData"
                        End If

                        ' With only ListID and Name set, this yields "INSERT INTO itemfixedasset (
                        ' ListID,Name ) VALUES ( @ListID,@Name )".
                        sSQLCmd = sSQLCmd & sSQLFieldList.TrimStart(","c) & " ) VALUES ( " & sSQLValueList.TrimStart(","c) & " )"

                        ' If every field of the record is empty, both lists stay empty and the
                        ' statement has no columns. SQL Server rejects it, ExecuteNonQuery throws,
                        ' and the record is logged in the Catch.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd
                    End With

                    'execute query
                    commandSQL.ExecuteNonQuery()
                    ' The command is disposed here on success, and the Catch handles disposal on
                    ' failure.
                    commandSQL.Dispose()

                    ' Counted only when the insert returned without an exception.
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' commandSQL is not declared in this method, so here it may refer to a command
                ' already disposed earlier in this record or in a previous one. Calling Dispose
                ' again on such a command has no further effect.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The log line carries the ListID and the statement text built so far. For a
                ' conversion failure, that is a partial SET or column list.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & oItemFixedAsset.ListID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                ' The error is also recorded through NewError under TableNameQB, and the loop then
                ' continues with the next record.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try

        Next

        ' also insert the record to the master list the "Item" table
        For Each oItemFixedAsset As ItemFixedAsset In _itemFixedAssetList

            ' This loop runs over the whole list again, including records whose itemfixedasset
            ' write failed above. Each record still gets an items row.
            Try
                ' Only the status text is raised here. RecordEvent is not, so the progress count
                ' stays where the first loop left it.
                RaiseEvent StatusEvent("Sending to database: Item")

                'exit if cancel button pressed
                If gCancel = True Then
                    ' A cancel here leaves items holding rows for only the records reached so far.
                    RaiseEvent CancelEvent()
                    ' In this loop the cancel check comes after StatusEvent, so the status text
                    ' for this record has already been raised when the cancel is seen.
                    Exit Sub
                End If

                ' This runs before the insert for the same ListID. If the insert below then fails,
                ' whatever this call removed is not put back.
                DeleteListRecordFromDB("items", oItemFixedAsset.ListID, False)
                ' Both lists are cleared for each record, because the INSERT branch of the first
                ' loop leaves its own column names in them.
                sSQLFieldList = ""
                sSQLValueList = ""
                ' The items row is always inserted and never updated. Any replacement of an
                ' earlier row for this ListID depends on the delete call just above.
                sSQLCmd = "INSERT INTO items ( "
                ' A new command is built for each record, so parameters from the itemfixedasset
                ' statements are not reused here.
                commandSQL = New SqlCommand

                With commandSQL
                    .Parameters.Clear()
                    ' The same rule applies here: the first field has no comma and every later one
                    ' adds its own leading comma.
                    If oItemFixedAsset.ListID <> "" Then
                        ' If ListID is empty, the list starts with ",FullName" or ",TableName",
                        ' and the TrimStart in the final assembly removes that leading comma.
                        .Parameters.AddWithValue("@ListID", oItemFixedAsset.ListID)
                        sSQLFieldList = sSQLFieldList & "ListID"
                        sSQLValueList = sSQLValueList & "@ListID"
                    End If
                    If oItemFixedAsset.Name <> "" Then
                        ' The items FullName column takes the record's Name, not ClassRef_FullName
                        ' or AssetAccountRef_FullName.
                        .Parameters.AddWithValue("@FullName", oItemFixedAsset.Name)
                        sSQLFieldList = sSQLFieldList & ",FullName"
                        sSQLValueList = sSQLValueList & ",@FullName"
                    End If

                    'add TableName to the table
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    ' TableName is included for every items row, whether or not the optional
                    ' fields are present.
                    sSQLFieldList = sSQLFieldList & ",TableName"
                    ' TableName is always added, so the items statement always has at least one
                    ' column, unlike the itemfixedasset insert.
                    sSQLValueList = sSQLValueList & ",@TableName"

                    If oItemFixedAsset.BarCodeValue <> "" Then
                        ' BarCodeValue is written to items only when it is non-empty. It is the
                        ' same value sent to itemfixedasset in the first loop.
                        .Parameters.AddWithValue("@BarCodeValue", oItemFixedAsset.BarCodeValue)
                        sSQLFieldList = sSQLFieldList & ",BarCodeValue"
                        sSQLValueList = sSQLValueList & ",@BarCodeValue"
                    End If

                    If oItemFixedAsset.ExternalGUID <> "" Then
                        ' ExternalGUID is copied to items as text, the same way as in the first
                        ' loop.
                        .Parameters.AddWithValue("@ExternalGUID", oItemFixedAsset.ExternalGUID)
                        sSQLFieldList = sSQLFieldList & ",ExternalGUID"
                        sSQLValueList = sSQLValueList & ",@ExternalGUID"
                    End If

                    ' With all fields set, this yields "INSERT INTO items (
                    ' ListID,FullName,TableName,BarCodeValue,ExternalGUID ) VALUES (
                    ' @ListID,@FullName,@TableName,@BarCodeValue,@ExternalGUID )".
                    sSQLCmd = sSQLCmd & sSQLFieldList.TrimStart(","c) & " ) VALUES ( " & sSQLValueList.TrimStart(","c) & " )"
                    ' This is the same oConnSQL used for the itemfixedasset statements, so both
                    ' tables are written over one connection.
                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = sSQLCmd

                End With

                'execute query
                commandSQL.ExecuteNonQuery()
                ' No row counter changes for items rows. gRowsAdded and gRowsUpdated count only
                ' itemfixedasset writes.
                commandSQL.Dispose()

            Catch ex As Exception
                ' Disposal works as in the first Catch. The logged text is the items statement
                ' built for this record, or whatever sSQLCmd last held if the failure came before
                ' it was reset above.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The error is logged the same way as in the first loop, and processing continues
                ' with the next record.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & oItemFixedAsset.ListID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next

    End Sub

#End Region

End Class
