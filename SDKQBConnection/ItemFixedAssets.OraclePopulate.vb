' Copies a list of fixed-asset items into an Oracle database in two passes over the same list. The
' first pass counts itemfixedasset rows with the item's ListID and then runs either a
' parameterized UPDATE or a parameterized INSERT. Each statement is built only from the fields
' that hold text. The second pass writes a short summary row for each item into the items table,
' calling DeleteListRecordFromDB for the ListID before each insert. Both passes share the
' class-level command and connection, the global cancel flag, the progress counters and the error
' log. Each item runs in its own Try, so a failure is logged and the loop goes on to the next
' item.
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types
Imports SDKDatabase

Partial Public Class ItemFixedAssets


#Region "Oracle"


    ''' <summary>
    ''' Takes items whose field values are all strings. An empty string means the field is left out
    ''' of the statement, so an UPDATE never blanks a column the item has no value for, and an
    ''' INSERT simply omits that column. Nothing is returned. The outcome shows only in the global
    ''' added and updated counters, the log and the NewError records.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _itemFixedAssetList As List(Of ItemFixedAsset))

        ' querystring holds the existence count query. updatestring holds whichever statement is
        ' being built: the UPDATE, the INSERT into itemfixedasset, or the INSERT into items. It is
        ' also written into the log when that item fails.
        Dim querystring As String = ""
        Dim updatestring As String = ""
        ' querystringIn is the column list of an INSERT and querystringOut is the matching
        ' placeholder list. They are built in step, so the nth column always lines up with the nth
        ' placeholder.
        Dim querystringIn As String = ""
        Dim querystringOut As String = ""
        ' Holds the row count from the existence query. It starts at 0, so if no count is taken
        ' for the first item, that item goes to the INSERT branch.
        Dim result As Object = 0

        ' First pass over the list. Each item has its own Try, so a bad date, a bad number or a
        ' database error loses only that one item, and the loop carries on with the next.
        For Each assetItem As ItemFixedAsset In _itemFixedAssetList
            Try
                ' check for cancel
                If gCancel Then
                    ' Cancel is checked at the start of every item, so a cancel takes effect
                    ' between items, never in the middle of a statement.
                    RaiseEvent CancelEvent()
                    ' Return leaves the whole method, not just this loop. The second pass over the
                    ' items table is skipped, and rows already written in this pass stay written.
                    Return
                End If
                ' gRecordSent counts items attempted, including ones that later fail. RecordEvent
                ' reports it against gtotalRecord for progress display.
                gRecordSent += 1
                ' Clearing updatestring at the start of each item means a failure in the count
                ' query logs an empty statement instead of the previous item's SQL.
                updatestring = ""


                RaiseEvent StatusEvent("Sending to database: ItemFixedAsset")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence count runs only when user data fields are supported, gAppendData
                ' is empty or a refresh is writing. In every other case no count is taken for this
                ' item.
                If (gSupportUserDataField = True) Or (gAppendData = "") Or mRefreshing Then
                    ' ListID goes in through the :ListID bind parameter rather than being pasted
                    ' into the text, so quotes inside a ListID cannot change the query.
                    querystring = "SELECT COUNT(*) FROM itemfixedasset WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(querystring, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", assetItem.ListID))
                    ' COUNT(*) always returns exactly one row, so ExecuteScalar yields the count.
                    ' It comes back typed as Object, and the test below compares it to zero
                    ' through late binding.
                    result = commandOracle.ExecuteScalar()
                    ' Disposed straight away because commandOracle is reassigned to a new command
                    ' for the write that follows.
                    commandOracle.Dispose()
                End If

                ' A count above zero means a row with this ListID exists, so it is updated; zero
                ' means it is inserted. For example, a count of 1 leads to "UPDATE itemfixedasset
                ' Set ... WHERE ListID=:ListID", while a count of 0 leads to "INSERT INTO
                ' itemfixedasset ( ... )".
                If (result > 0) Then


                    ' ***** update *****
                    updatestring = "UPDATE itemfixedasset Set "
                    ' The command starts with no text. Connection, type and text are set only
                    ' after every field has been visited, because the SET list depends on which
                    ' fields hold values.
                    commandOracle = New OracleCommand
                    With commandOracle

                        ' ODP.NET binds parameters by position unless BindByName is set, and it is
                        ' not set here. So each Parameters.Add must come in the same order as its
                        ' placeholder appears in updatestring. Every block below adds its
                        ' parameter and its SET entry together to keep the two in step.
                        .Parameters.Clear()

                        ' TimeCreated Field
                        If assetItem.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the string using the current culture. A
                            ' string it cannot parse throws, and the Catch skips the whole item,
                            ' so nothing is written for it.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(assetItem.TimeCreated)))
                            ' This is the only SET entry with no leading comma, because every
                            ' later entry prepends one. It has to stay first in the list; without
                            ' it, the leading comma is removed once the list is built.
                            updatestring &= "TimeCreated=:TimeCreated"
                        End If

                        ' TimeModified Field
                        If assetItem.TimeModified <> "" Then
                            ' From here on each field follows one pattern: skip it when empty,
                            ' otherwise bind the value and append ",Column=:Column". For example,
                            ' with TimeCreated empty and TimeModified set, the text so far is
                            ' "UPDATE itemfixedasset Set ,TimeModified=:TimeModified". The stray
                            ' comma is removed by the Replace after LSData.
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(assetItem.TimeModified)))
                            updatestring &= ",TimeModified=:TimeModified"
                        End If

                        ' EditSequence Field
                        If assetItem.EditSequence <> "" Then
                            ' EditSequence is bound as the string it arrives as, with no
                            ' conversion.
                            .Parameters.Add(New OracleParameter("EditSequence", assetItem.EditSequence))
                            updatestring &= ",EditSequence=:EditSequence"
                        End If

                        ' Name Field
                        If assetItem.Name <> "" Then
                            ' Name is written to itemfixedasset here. The FullName column in the
                            ' items table gets the same value in the second pass.
                            .Parameters.Add(New OracleParameter("Name", assetItem.Name))
                            updatestring &= ",Name=:Name"
                        End If

                        ' BarCodeValue Field
                        If assetItem.BarCodeValue <> "" Then
                            .Parameters.Add(New OracleParameter("BarCodeValue", assetItem.BarCodeValue))
                            updatestring &= ",BarCodeValue=:BarCodeValue"
                        End If

                        ' AssignEvenIfUsed Field
                        If assetItem.AssignEvenIfUsed <> "" Then
                            ' AssignEvenIfUsed, AllowOverride and IsActive are not converted to
                            ' Booleans. Whatever text the item holds is bound as a string and goes
                            ' to the column unchanged.
                            .Parameters.Add(New OracleParameter("AssignEvenIfUsed", assetItem.AssignEvenIfUsed))
                            updatestring &= ",AssignEvenIfUsed=:AssignEvenIfUsed"
                        End If

                        ' AllowOverride Field
                        If assetItem.AllowOverride <> "" Then
                            .Parameters.Add(New OracleParameter("AllowOverride", assetItem.AllowOverride))
                            updatestring &= ",AllowOverride=:AllowOverride"
                        End If

                        ' IsActive Field
                        If assetItem.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", assetItem.IsActive))
                            updatestring &= ",IsActive=:IsActive"
                        End If

                        ' AcquiredAs Field
                        If assetItem.AcquiredAs <> "" Then
                            .Parameters.Add(New OracleParameter("AcquiredAs", assetItem.AcquiredAs))
                            updatestring &= ",AcquiredAs=:AcquiredAs"
                        End If

                        ' PurchaseDesc Field
                        If assetItem.PurchaseDesc <> "" Then
                            .Parameters.Add(New OracleParameter("PurchaseDesc", assetItem.PurchaseDesc))
                            updatestring &= ",PurchaseDesc=:PurchaseDesc"
                        End If

                        ' ClassRef_ListID Field
                        If assetItem.ClassRef_ListID <> "" Then
                            ' ClassRef_ListID and ClassRef_FullName are tested separately. An item
                            ' with only one of them filled updates only that column, and the other
                            ' keeps whatever the row already had.
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", assetItem.ClassRef_ListID))
                            updatestring &= ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        ' ClassRef_FullName Field
                        If assetItem.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", assetItem.ClassRef_FullName))
                            updatestring &= ",ClassRef_FullName=:ClassRef_FullName"
                        End If

                        ' PurchaseDate Field
                        If assetItem.PurchaseDate <> "" Then
                            ' Same culture-dependent date parsing as TimeCreated. An unreadable
                            ' PurchaseDate throws and the item is skipped.
                            .Parameters.Add(New OracleParameter("PurchaseDate", Convert.ToDateTime(assetItem.PurchaseDate)))
                            updatestring &= ",PurchaseDate=:PurchaseDate"
                        End If

                        ' PurchaseCost Field
                        If assetItem.PurchaseCost <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so a period is the
                            ' decimal separator and "1,500.00" reads as 1500 on any machine. An
                            ' unparseable value throws and the item is skipped.
                            .Parameters.Add(New OracleParameter("PurchaseCost", Convert.ToDecimal(assetItem.PurchaseCost, Globalization.CultureInfo.InvariantCulture)))
                            updatestring &= ",PurchaseCost=:PurchaseCost"
                        End If

                        ' VendorOrPayeeName Field
                        If assetItem.VendorOrPayeeName <> "" Then
                            .Parameters.Add(New OracleParameter("VendorOrPayeeName", assetItem.VendorOrPayeeName))
                            updatestring &= ",VendorOrPayeeName=:VendorOrPayeeName"
                        End If

                        ' AssetAccountRef_ListID Field
                        If assetItem.AssetAccountRef_ListID <> "" Then
                            ' AssetAccountRef_ListID and AssetAccountRef_FullName are, like the
                            ' class reference pair, independent: either can be updated without the
                            ' other.
                            .Parameters.Add(New OracleParameter("AssetAccountRef_ListID", assetItem.AssetAccountRef_ListID))
                            updatestring &= ",AssetAccountRef_ListID=:AssetAccountRef_ListID"
                        End If

                        ' AssetAccountRef_FullName Field
                        If assetItem.AssetAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("AssetAccountRef_FullName", assetItem.AssetAccountRef_FullName))
                            updatestring &= ",AssetAccountRef_FullName=:AssetAccountRef_FullName"
                        End If

                        ' FixedAssetSalesInfo_SalesDesc Field
                        If assetItem.FixedAssetSalesInfo_SalesDesc <> "" Then
                            .Parameters.Add(New OracleParameter("FixedAssetSalesInfo_SalesDesc", assetItem.FixedAssetSalesInfo_SalesDesc))
                            updatestring &= ",FixedAssetSalesInfo_SalesDesc=:FixedAssetSalesInfo_SalesDesc"
                        End If

                        ' FixedAssetSalesInfo_SalesDate Field
                        If assetItem.FixedAssetSalesInfo_SalesDate <> "" Then
                            ' Sale date parsing follows the current culture, like the other dates.
                            ' Note that the decimal fields instead use the invariant culture.
                            .Parameters.Add(New OracleParameter("FixedAssetSalesInfo_SalesDate", Convert.ToDateTime(assetItem.FixedAssetSalesInfo_SalesDate)))
                            updatestring &= ",FixedAssetSalesInfo_SalesDate=:FixedAssetSalesInfo_SalesDate"
                        End If

                        ' FixedAssetSalesInfo_SalesPrice Field
                        If assetItem.FixedAssetSalesInfo_SalesPrice <> "" Then
                            ' Sale price and sale expense are parsed with the invariant culture,
                            ' the same way as PurchaseCost. A period is therefore the decimal
                            ' separator whatever the machine's locale.
                            .Parameters.Add(New OracleParameter("FixedAssetSalesInfo_SalesPrice", Convert.ToDecimal(assetItem.FixedAssetSalesInfo_SalesPrice, Globalization.CultureInfo.InvariantCulture)))
                            updatestring &= ",FixedAssetSalesInfo_SalesPrice=:FixedAssetSalesInfo_SalesPrice"
                        End If

                        ' FixedAssetSalesInfo_SalesExpense Field
                        If assetItem.FixedAssetSalesInfo_SalesExpense <> "" Then
                            .Parameters.Add(New OracleParameter("FixedAssetSalesInfo_SalesExpense", Convert.ToDecimal(assetItem.FixedAssetSalesInfo_SalesExpense, Globalization.CultureInfo.InvariantCulture)))
                            updatestring &= ",FixedAssetSalesInfo_SalesExpense=:FixedAssetSalesInfo_SalesExpense"
                        End If

                        ' AssetDesc Field
                        If assetItem.AssetDesc <> "" Then
                            .Parameters.Add(New OracleParameter("AssetDesc", assetItem.AssetDesc))
                            updatestring &= ",AssetDesc=:AssetDesc"
                        End If

                        ' Location Field
                        If assetItem.Location <> "" Then
                            .Parameters.Add(New OracleParameter("Location", assetItem.Location))
                            updatestring &= ",Location=:Location"
                        End If

                        ' PONumber Field
                        If assetItem.PONumber <> "" Then
                            .Parameters.Add(New OracleParameter("PONumber", assetItem.PONumber))
                            updatestring &= ",PONumber=:PONumber"
                        End If

                        ' SerialNumber Field
                        If assetItem.SerialNumber <> "" Then
                            .Parameters.Add(New OracleParameter("SerialNumber", assetItem.SerialNumber))
                            updatestring &= ",SerialNumber=:SerialNumber"
                        End If

                        ' WarrantyExpDate Field
                        If assetItem.WarrantyExpDate <> "" Then
                            ' WarrantyExpDate follows the same date rule. An empty value leaves
                            ' the stored expiry date as it was instead of clearing it.
                            .Parameters.Add(New OracleParameter("WarrantyExpDate", Convert.ToDateTime(assetItem.WarrantyExpDate)))
                            updatestring &= ",WarrantyExpDate=:WarrantyExpDate"
                        End If

                        ' Notes Field
                        If assetItem.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", assetItem.Notes))
                            updatestring &= ",Notes=:Notes"
                        End If

                        ' AssetNumber Field
                        If assetItem.AssetNumber <> "" Then
                            .Parameters.Add(New OracleParameter("AssetNumber", assetItem.AssetNumber))
                            updatestring &= ",AssetNumber=:AssetNumber"
                        End If

                        ' CostBasis Field
                        If assetItem.CostBasis <> "" Then
                            ' CostBasis and the two year-end figures are parsed as decimals. For
                            ' example, "12500.75" binds as 12500.75, and a value such as "n/a"
                            ' throws and skips the item.
                            .Parameters.Add(New OracleParameter("CostBasis", Convert.ToDecimal(assetItem.CostBasis, Globalization.CultureInfo.InvariantCulture)))
                            updatestring &= ",CostBasis=:CostBasis"
                        End If

                        ' YearEndAccumulatedDepreciation Field
                        If assetItem.YearEndAccumulatedDepreciation <> "" Then
                            .Parameters.Add(New OracleParameter("YearEndAccumulatedDepreciation", Convert.ToDecimal(assetItem.YearEndAccumulatedDepreciation, Globalization.CultureInfo.InvariantCulture)))
                            updatestring &= ",YearEndAccumulatedDepreciation=:YearEndAccumulatedDepreciation"
                        End If

                        ' YearEndBookValue Field
                        If assetItem.YearEndBookValue <> "" Then
                            .Parameters.Add(New OracleParameter("YearEndBookValue", Convert.ToDecimal(assetItem.YearEndBookValue, Globalization.CultureInfo.InvariantCulture)))
                            updatestring &= ",YearEndBookValue=:YearEndBookValue"
                        End If

                        ' ExternalGUID Field
                        If assetItem.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as a plain string; its format is not checked
                            ' here.
                            .Parameters.Add(New OracleParameter("ExternalGUID", assetItem.ExternalGUID))
                            updatestring &= ",ExternalGUID=:ExternalGUID"
                        End If

                        ' CustomField1 Field
                        If assetItem.CustomField1 <> "" Then
                            ' CustomField1 to CustomField15 are plain text columns handled alike.
                            ' A new column needs a matching block both here and in the insert
                            ' branch, each adding its parameter and its SQL text together.
                            .Parameters.Add(New OracleParameter("CustomField1", assetItem.CustomField1))
                            updatestring &= ",CustomField1=:CustomField1"
                        End If

                        ' CustomField2 Field
                        If assetItem.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", assetItem.CustomField2))
                            updatestring &= ",CustomField2=:CustomField2"
                        End If

                        ' CustomField3 Field
                        If assetItem.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", assetItem.CustomField3))
                            updatestring &= ",CustomField3=:CustomField3"
                        End If

                        ' CustomField4 Field
                        If assetItem.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", assetItem.CustomField4))
                            updatestring &= ",CustomField4=:CustomField4"
                        End If

                        ' CustomField5 Field
                        If assetItem.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", assetItem.CustomField5))
                            updatestring &= ",CustomField5=:CustomField5"
                        End If

                        ' CustomField6 Field
                        If assetItem.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", assetItem.CustomField6))
                            updatestring &= ",CustomField6=:CustomField6"
                        End If

                        ' CustomField7 Field
                        If assetItem.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", assetItem.CustomField7))
                            updatestring &= ",CustomField7=:CustomField7"
                        End If

                        ' CustomField8 Field
                        If assetItem.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", assetItem.CustomField8))
                            updatestring &= ",CustomField8=:CustomField8"
                        End If

                        ' CustomField9 Field
                        If assetItem.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", assetItem.CustomField9))
                            updatestring &= ",CustomField9=:CustomField9"
                        End If

                        ' CustomField10 Field
                        If assetItem.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", assetItem.CustomField10))
                            updatestring &= ",CustomField10=:CustomField10"
                        End If

                        ' CustomField11 Field
                        If assetItem.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", assetItem.CustomField11))
                            updatestring &= ",CustomField11=:CustomField11"
                        End If

                        ' CustomField12 Field
                        If assetItem.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", assetItem.CustomField12))
                            updatestring &= ",CustomField12=:CustomField12"
                        End If

                        ' CustomField13 Field
                        If assetItem.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", assetItem.CustomField13))
                            updatestring &= ",CustomField13=:CustomField13"
                        End If

                        ' CustomField14 Field
                        If assetItem.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", assetItem.CustomField14))
                            updatestring &= ",CustomField14=:CustomField14"
                        End If

                        ' CustomField15 Field
                        If assetItem.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", assetItem.CustomField15))
                            updatestring &= ",CustomField15=:CustomField15"
                        End If

                        ' LSData is set to an empty string on every update, whatever the item
                        ' holds. It also guarantees the SET list has at least one entry, so the
                        ' UPDATE has a valid shape even when every item field is blank. The INSERT
                        ' branch does not include LSData.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        updatestring &= ",LSData=:LSData"
                        ' Strips the leading comma left when TimeCreated was empty. For example,
                        ' "UPDATE itemfixedasset Set ,Name=:Name,LSData=:LSData" becomes "UPDATE
                        ' itemfixedasset Set Name=:Name,LSData=:LSData". It matches only that
                        ' exact prefix, so it changes nothing when TimeCreated was set.
                        updatestring = updatestring.Replace("UPDATE itemfixedasset Set ,", "UPDATE itemfixedasset Set ")

                        ' UserData Field
                        If assetItem.UserData <> "" Then
                            ' UserData is appended after the Replace. Because LSData always comes
                            ' before it, the comma in ",UserData" never lands directly after "Set
                            ' ".
                            .Parameters.Add(New OracleParameter("UserData", assetItem.UserData))
                            updatestring &= ",UserData=:UserData"
                        End If

                        ' If(assetItem.ListID, "") turns a Nothing ListID into an empty string.
                        ' This parameter is added last because :ListID is the last placeholder, in
                        ' the WHERE clause.
                        .Parameters.Add(New OracleParameter("ListID", If(assetItem.ListID, "")))
                        updatestring &= " WHERE ListID=:ListID"
                        ' Connection, command type and text are assigned only once the statement
                        ' is complete.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = updatestring
                    End With
                    ' The affected-row count returned by ExecuteNonQuery is not checked.
                    ' gRowsUpdated rises by one for every UPDATE that runs without error, even one
                    ' that matches no row.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' increment counters
                    GlobalVariable.gRowsUpdated += 1

                Else


                    ' ***** insert *****
                    querystringIn = ""
                    ' Both lists are emptied for each item, so no column from the previous insert
                    ' carries over.
                    querystringOut = ""
                    ' updatestring holds only the opening of the INSERT for now. The column list
                    ' and the VALUES list are joined onto it after all fields have been visited.
                    updatestring = "INSERT INTO itemfixedasset ( "
                    commandOracle = New OracleCommand
                    With commandOracle

                        .Parameters.Clear()

                        ' ListID Field
                        If assetItem.ListID <> "" Then
                            ' ListID is the only entry added without a leading comma. When ListID
                            ' is empty, the first entry added later starts with a comma, and
                            ' TrimStart removes it when the statement is assembled.
                            .Parameters.Add(New OracleParameter("ListID", assetItem.ListID))
                            querystringIn &= "ListID"
                            querystringOut &= ":ListID"
                        End If

                        ' TimeCreated Field
                        If assetItem.TimeCreated <> "" Then
                            ' Dates and decimals are converted exactly as in the UPDATE branch. A
                            ' value that cannot be converted throws before any SQL runs.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(assetItem.TimeCreated)))
                            ' Column name and placeholder are always appended as a pair, so
                            ' querystringIn and querystringOut keep the same length and order as
                            ' the parameter collection.
                            querystringIn &= ",TimeCreated"
                            querystringOut &= ",:TimeCreated"
                        End If

                        ' TimeModified Field
                        If assetItem.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(assetItem.TimeModified)))
                            querystringIn &= ",TimeModified"
                            querystringOut &= ",:TimeModified"
                        End If

                        ' EditSequence Field
                        If assetItem.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", assetItem.EditSequence))
                            querystringIn &= ",EditSequence"
                            querystringOut &= ",:EditSequence"
                        End If

                        ' Name Field
                        If assetItem.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", assetItem.Name))
                            querystringIn &= ",Name"
                            querystringOut &= ",:Name"
                        End If

                        ' BarCodeValue Field
                        If assetItem.BarCodeValue <> "" Then
                            .Parameters.Add(New OracleParameter("BarCodeValue", assetItem.BarCodeValue))
                            querystringIn &= ",BarCodeValue"
                            querystringOut &= ",:BarCodeValue"
                        End If

                        ' AssignEvenIfUsed Field
                        If assetItem.AssignEvenIfUsed <> "" Then
                            ' Flag fields are inserted as text, the same as in the update branch.
                            .Parameters.Add(New OracleParameter("AssignEvenIfUsed", assetItem.AssignEvenIfUsed))
                            querystringIn &= ",AssignEvenIfUsed"
                            querystringOut &= ",:AssignEvenIfUsed"
                        End If

                        ' AllowOverride Field
                        If assetItem.AllowOverride <> "" Then
                            .Parameters.Add(New OracleParameter("AllowOverride", assetItem.AllowOverride))
                            querystringIn &= ",AllowOverride"
                            querystringOut &= ",:AllowOverride"
                        End If

                        ' IsActive Field
                        If assetItem.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", assetItem.IsActive))
                            querystringIn &= ",IsActive"
                            querystringOut &= ",:IsActive"
                        End If

                        ' AcquiredAs Field
                        If assetItem.AcquiredAs <> "" Then
                            .Parameters.Add(New OracleParameter("AcquiredAs", assetItem.AcquiredAs))
                            querystringIn &= ",AcquiredAs"
                            querystringOut &= ",:AcquiredAs"
                        End If

                        ' PurchaseDesc Field
                        If assetItem.PurchaseDesc <> "" Then
                            .Parameters.Add(New OracleParameter("PurchaseDesc", assetItem.PurchaseDesc))
                            querystringIn &= ",PurchaseDesc"
                            querystringOut &= ",:PurchaseDesc"
                        End If

                        ' ClassRef_ListID Field
                        If assetItem.ClassRef_ListID <> "" Then
                            ' Either class reference column may be inserted without the other. An
                            ' empty one is simply absent from the column list.
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", assetItem.ClassRef_ListID))
                            querystringIn &= ",ClassRef_ListID"
                            querystringOut &= ",:ClassRef_ListID"
                        End If

                        ' ClassRef_FullName Field
                        If assetItem.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", assetItem.ClassRef_FullName))
                            querystringIn &= ",ClassRef_FullName"
                            querystringOut &= ",:ClassRef_FullName"
                        End If

                        ' PurchaseDate Field
                        If assetItem.PurchaseDate <> "" Then
                            .Parameters.Add(New OracleParameter("PurchaseDate", Convert.ToDateTime(assetItem.PurchaseDate)))
                            querystringIn &= ",PurchaseDate"
                            querystringOut &= ",:PurchaseDate"
                        End If

                        ' PurchaseCost Field
                        If assetItem.PurchaseCost <> "" Then
                            ' PurchaseCost uses the invariant culture, so "1500.50" binds as
                            ' 1500.50 on any machine.
                            .Parameters.Add(New OracleParameter("PurchaseCost", Convert.ToDecimal(assetItem.PurchaseCost, Globalization.CultureInfo.InvariantCulture)))
                            querystringIn &= ",PurchaseCost"
                            querystringOut &= ",:PurchaseCost"
                        End If

                        ' VendorOrPayeeName Field
                        If assetItem.VendorOrPayeeName <> "" Then
                            .Parameters.Add(New OracleParameter("VendorOrPayeeName", assetItem.VendorOrPayeeName))
                            querystringIn &= ",VendorOrPayeeName"
                            querystringOut &= ",:VendorOrPayeeName"
                        End If

                        ' AssetAccountRef_ListID Field
                        If assetItem.AssetAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("AssetAccountRef_ListID", assetItem.AssetAccountRef_ListID))
                            querystringIn &= ",AssetAccountRef_ListID"
                            querystringOut &= ",:AssetAccountRef_ListID"
                        End If

                        ' AssetAccountRef_FullName Field
                        If assetItem.AssetAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("AssetAccountRef_FullName", assetItem.AssetAccountRef_FullName))
                            querystringIn &= ",AssetAccountRef_FullName"
                            querystringOut &= ",:AssetAccountRef_FullName"
                        End If

                        ' FixedAssetSalesInfo_SalesDesc Field
                        If assetItem.FixedAssetSalesInfo_SalesDesc <> "" Then
                            ' The sales-info fields follow the same text, date and decimal rules
                            ' as in the UPDATE.
                            .Parameters.Add(New OracleParameter("FixedAssetSalesInfo_SalesDesc", assetItem.FixedAssetSalesInfo_SalesDesc))
                            querystringIn &= ",FixedAssetSalesInfo_SalesDesc"
                            querystringOut &= ",:FixedAssetSalesInfo_SalesDesc"
                        End If

                        ' FixedAssetSalesInfo_SalesDate Field
                        If assetItem.FixedAssetSalesInfo_SalesDate <> "" Then
                            .Parameters.Add(New OracleParameter("FixedAssetSalesInfo_SalesDate", Convert.ToDateTime(assetItem.FixedAssetSalesInfo_SalesDate)))
                            querystringIn &= ",FixedAssetSalesInfo_SalesDate"
                            querystringOut &= ",:FixedAssetSalesInfo_SalesDate"
                        End If

                        ' FixedAssetSalesInfo_SalesPrice Field
                        If assetItem.FixedAssetSalesInfo_SalesPrice <> "" Then
                            .Parameters.Add(New OracleParameter("FixedAssetSalesInfo_SalesPrice", Convert.ToDecimal(assetItem.FixedAssetSalesInfo_SalesPrice, Globalization.CultureInfo.InvariantCulture)))
                            querystringIn &= ",FixedAssetSalesInfo_SalesPrice"
                            querystringOut &= ",:FixedAssetSalesInfo_SalesPrice"
                        End If

                        ' FixedAssetSalesInfo_SalesExpense Field
                        If assetItem.FixedAssetSalesInfo_SalesExpense <> "" Then
                            ' An empty sales expense leaves the column out of the INSERT entirely,
                            ' rather than inserting zero.
                            .Parameters.Add(New OracleParameter("FixedAssetSalesInfo_SalesExpense", Convert.ToDecimal(assetItem.FixedAssetSalesInfo_SalesExpense, Globalization.CultureInfo.InvariantCulture)))
                            querystringIn &= ",FixedAssetSalesInfo_SalesExpense"
                            querystringOut &= ",:FixedAssetSalesInfo_SalesExpense"
                        End If

                        ' AssetDesc Field
                        If assetItem.AssetDesc <> "" Then
                            .Parameters.Add(New OracleParameter("AssetDesc", assetItem.AssetDesc))
                            querystringIn &= ",AssetDesc"
                            querystringOut &= ",:AssetDesc"
                        End If

                        ' Location Field
                        If assetItem.Location <> "" Then
                            .Parameters.Add(New OracleParameter("Location", assetItem.Location))
                            querystringIn &= ",Location"
                            querystringOut &= ",:Location"
                        End If

                        ' PONumber Field
                        If assetItem.PONumber <> "" Then
                            .Parameters.Add(New OracleParameter("PONumber", assetItem.PONumber))
                            querystringIn &= ",PONumber"
                            querystringOut &= ",:PONumber"
                        End If

                        ' SerialNumber Field
                        If assetItem.SerialNumber <> "" Then
                            .Parameters.Add(New OracleParameter("SerialNumber", assetItem.SerialNumber))
                            querystringIn &= ",SerialNumber"
                            querystringOut &= ",:SerialNumber"
                        End If

                        ' WarrantyExpDate Field
                        If assetItem.WarrantyExpDate <> "" Then
                            ' WarrantyExpDate is omitted from the INSERT when empty, so the new
                            ' row gets no value for it from this code.
                            .Parameters.Add(New OracleParameter("WarrantyExpDate", Convert.ToDateTime(assetItem.WarrantyExpDate)))
                            querystringIn &= ",WarrantyExpDate"
                            querystringOut &= ",:WarrantyExpDate"
                        End If

                        ' Notes Field
                        If assetItem.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", assetItem.Notes))
                            querystringIn &= ",Notes"
                            querystringOut &= ",:Notes"
                        End If

                        ' AssetNumber Field
                        If assetItem.AssetNumber <> "" Then
                            .Parameters.Add(New OracleParameter("AssetNumber", assetItem.AssetNumber))
                            querystringIn &= ",AssetNumber"
                            querystringOut &= ",:AssetNumber"
                        End If

                        ' CostBasis Field
                        If assetItem.CostBasis <> "" Then
                            ' The three depreciation-related decimals use invariant-culture
                            ' parsing, as in the update branch.
                            .Parameters.Add(New OracleParameter("CostBasis", Convert.ToDecimal(assetItem.CostBasis, Globalization.CultureInfo.InvariantCulture)))
                            querystringIn &= ",CostBasis"
                            querystringOut &= ",:CostBasis"
                        End If

                        ' YearEndAccumulatedDepreciation Field
                        If assetItem.YearEndAccumulatedDepreciation <> "" Then
                            .Parameters.Add(New OracleParameter("YearEndAccumulatedDepreciation", Convert.ToDecimal(assetItem.YearEndAccumulatedDepreciation, Globalization.CultureInfo.InvariantCulture)))
                            querystringIn &= ",YearEndAccumulatedDepreciation"
                            querystringOut &= ",:YearEndAccumulatedDepreciation"
                        End If

                        ' YearEndBookValue Field
                        If assetItem.YearEndBookValue <> "" Then
                            .Parameters.Add(New OracleParameter("YearEndBookValue", Convert.ToDecimal(assetItem.YearEndBookValue, Globalization.CultureInfo.InvariantCulture)))
                            querystringIn &= ",YearEndBookValue"
                            querystringOut &= ",:YearEndBookValue"
                        End If

                        ' ExternalGUID Field
                        If assetItem.ExternalGUID <> "" Then
                            ' ExternalGUID is inserted as text when present.
                            .Parameters.Add(New OracleParameter("ExternalGUID", assetItem.ExternalGUID))
                            querystringIn &= ",ExternalGUID"
                            querystringOut &= ",:ExternalGUID"
                        End If

                        ' CustomField1 Field
                        If assetItem.CustomField1 <> "" Then
                            ' The custom fields are inserted only when they hold text, mirroring
                            ' the update branch block for block.
                            .Parameters.Add(New OracleParameter("CustomField1", assetItem.CustomField1))
                            querystringIn &= ",CustomField1"
                            querystringOut &= ",:CustomField1"
                        End If

                        ' CustomField2 Field
                        If assetItem.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", assetItem.CustomField2))
                            querystringIn &= ",CustomField2"
                            querystringOut &= ",:CustomField2"
                        End If

                        ' CustomField3 Field
                        If assetItem.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", assetItem.CustomField3))
                            querystringIn &= ",CustomField3"
                            querystringOut &= ",:CustomField3"
                        End If

                        ' CustomField4 Field
                        If assetItem.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", assetItem.CustomField4))
                            querystringIn &= ",CustomField4"
                            querystringOut &= ",:CustomField4"
                        End If

                        ' CustomField5 Field
                        If assetItem.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", assetItem.CustomField5))
                            querystringIn &= ",CustomField5"
                            querystringOut &= ",:CustomField5"
                        End If

                        ' CustomField6 Field
                        If assetItem.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", assetItem.CustomField6))
                            querystringIn &= ",CustomField6"
                            querystringOut &= ",:CustomField6"
                        End If

                        ' CustomField7 Field
                        If assetItem.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", assetItem.CustomField7))
                            querystringIn &= ",CustomField7"
                            querystringOut &= ",:CustomField7"
                        End If

                        ' CustomField8 Field
                        If assetItem.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", assetItem.CustomField8))
                            querystringIn &= ",CustomField8"
                            querystringOut &= ",:CustomField8"
                        End If

                        ' CustomField9 Field
                        If assetItem.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", assetItem.CustomField9))
                            querystringIn &= ",CustomField9"
                            querystringOut &= ",:CustomField9"
                        End If

                        ' CustomField10 Field
                        If assetItem.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", assetItem.CustomField10))
                            querystringIn &= ",CustomField10"
                            querystringOut &= ",:CustomField10"
                        End If

                        ' CustomField11 Field
                        If assetItem.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", assetItem.CustomField11))
                            querystringIn &= ",CustomField11"
                            querystringOut &= ",:CustomField11"
                        End If

                        ' CustomField12 Field
                        If assetItem.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", assetItem.CustomField12))
                            querystringIn &= ",CustomField12"
                            querystringOut &= ",:CustomField12"
                        End If

                        ' CustomField13 Field
                        If assetItem.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", assetItem.CustomField13))
                            querystringIn &= ",CustomField13"
                            querystringOut &= ",:CustomField13"
                        End If

                        ' CustomField14 Field
                        If assetItem.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", assetItem.CustomField14))
                            querystringIn &= ",CustomField14"
                            querystringOut &= ",:CustomField14"
                        End If

                        ' CustomField15 Field
                        If assetItem.CustomField15 <> "" Then
                            ' CustomField15 is the last of the custom columns; UserData follows
                            ' it.
                            .Parameters.Add(New OracleParameter("CustomField15", assetItem.CustomField15))
                            querystringIn &= ",CustomField15"
                            querystringOut &= ",:CustomField15"
                        End If

                        ' UserData Field
                        If assetItem.UserData <> "" Then
                            ' UserData is part of the INSERT column list, while LSData, which
                            ' every UPDATE writes, is not inserted at all.
                            .Parameters.Add(New OracleParameter("UserData", assetItem.UserData))
                            querystringIn &= ",UserData"
                            querystringOut &= ",:UserData"
                        End If

                        ' TrimStart removes leading commas from both lists. For example, with
                        ' ListID empty, Name "Forklift" and IsActive "true", the lists are
                        ' ",Name,IsActive" and ",:Name,:IsActive", so the statement becomes
                        ' "INSERT INTO itemfixedasset ( Name,IsActive ) VALUES ( :Name,:IsActive
                        ' )".
                        updatestring &= querystringIn.TrimStart(","c) & " ) VALUES ( " & querystringOut.TrimStart(","c) & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = updatestring
                    End With
                    ' If the INSERT throws, gRowsAdded is left unchanged and the item goes to the
                    ' Catch.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' update global counter
                    GlobalVariable.gRowsAdded += 1

                End If


            Catch ex As Exception
                ' Disposes whichever command was current when the exception was thrown. If the
                ' count command had already been disposed, Dispose is called a second time, which
                ' IDisposable permits.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' The log line carries the ListID, the statement text built so far and the
                ' exception message. Parameter values are not included, so the logged SQL shows
                ' placeholders only.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & assetItem.ListID & ". " & updatestring & " " & ex.Message, gMyName, False)
                ' The error is also recorded through NewError under TableNameQB. The loop then
                ' continues with the next item.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)

            End Try

        Next

        ' Second pass over the same list, including items whose first-pass write failed. It writes
        ' one row per item into the items table and changes no added or updated counter.
        For Each fixedAsset As ItemFixedAsset In _itemFixedAssetList
            Try
                ' The status text is raised once for every item in this pass.
                RaiseEvent StatusEvent("Sending to database: Item")
                ' check for cancel
                If gCancel Then
                    ' Cancel is checked again for each item in this pass.
                    RaiseEvent CancelEvent()
                    ' Return ends the method here too; items later in the list get no items row.
                    Return
                End If

                ' remove record from Items
                DeleteListRecordFromDB("items", fixedAsset.ListID, False)

                ' Runs right after DeleteListRecordFromDB for the same ListID, so the items row is
                ' written by delete and then insert, never by update. The lists are reset so that
                ' nothing from the previous item leaks in.
                querystringIn = ""
                querystringOut = ""
                updatestring = "INSERT INTO items ( "
                commandOracle = New OracleCommand
                With commandOracle

                    .Parameters.Clear()

                    ' ListID Field
                    If fixedAsset.ListID <> "" Then
                        ' ListID goes first without a comma, the same scheme as in the first pass.
                        .Parameters.Add(New OracleParameter("ListID", fixedAsset.ListID))
                        querystringIn &= "ListID"
                        querystringOut &= ":ListID"
                    End If

                    ' FullName Field ( items )
                    If fixedAsset.Name <> "" Then
                        ' The item's Name is stored in the FullName column of items. An empty Name
                        ' leaves FullName out of the row.
                        .Parameters.Add(New OracleParameter("FullName", fixedAsset.Name))
                        querystringIn &= ",FullName"
                        querystringOut &= ",:FullName"
                    End If

                    ' TableName Field ( items )
                    .Parameters.Add(New OracleParameter("TableName", TableNameDB))
                    ' TableName is added unconditionally with the class's TableNameDB value. This
                    ' keeps the column list from ever being empty, even if every other field is
                    ' blank.
                    querystringIn &= ",TableName"
                    querystringOut &= ",:TableName"

                    ' BarCodeValue Field ( items )
                    If fixedAsset.BarCodeValue <> "" Then
                        ' BarCodeValue and ExternalGUID are the only other fields copied into
                        ' items. The remaining fixed-asset fields live only in itemfixedasset.
                        .Parameters.Add(New OracleParameter("BarCodeValue", fixedAsset.BarCodeValue))
                        querystringIn &= ",BarCodeValue"
                        querystringOut &= ",:BarCodeValue"
                    End If


                    ' ExternalGUID Field ( items )
                    If fixedAsset.ExternalGUID <> "" Then
                        .Parameters.Add(New OracleParameter("ExternalGUID", fixedAsset.ExternalGUID))
                        querystringIn &= ",ExternalGUID"
                        querystringOut &= ",:ExternalGUID"
                    End If

                    ' Assembled with the same TrimStart rule. For example, with ListID empty and
                    ' Name "Truck", the column list ",FullName,TableName" becomes
                    ' "FullName,TableName".
                    updatestring &= querystringIn.TrimStart(","c) & " ) VALUES ( " & querystringOut.TrimStart(","c) & " )"
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = updatestring
                End With
                ' A successful insert here changes no counter; only the first pass counts rows
                ' added or updated.
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()

            Catch ex As Exception
                ' A failure here is handled the same way as in the first pass. The command is
                ' disposed, the ListID and statement are logged, and NewError is recorded before
                ' the loop moves on.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & fixedAsset.ListID & ". " & updatestring & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)

            End Try
        Next

    End Sub

#End Region

End Class
