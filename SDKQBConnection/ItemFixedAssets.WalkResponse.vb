' Parses QuickBooks qbXML fixed-asset responses into ItemFixedAsset objects and appends them to a
' list the caller supplies. WalkItemFixedAssetQueryRs loads the XML text and picks the Add, Mod or
' Query response element. It stores the first match in the shared gResponseNode and stops if the
' shared gStatusCode is negative. Otherwise it passes each ItemFixedAssetRet element to
' WalkItemFixedAssetRet, which copies the child elements that are present onto a new
' ItemFixedAsset and adds it to the list. Both methods check gCancel, so a cancel request stops
' parsing between records. Failures are logged and passed to NewError instead of being thrown.
Option Explicit On
Option Strict On

Imports System.Xml
Imports QBFC15Lib
Imports EDI.Constants
Imports Enumerations
Imports OnLineInterface
Imports SDKDatabase
Imports QBOSDKConnection_Module
Imports QlmLicenseLib
Imports CustomFieldOptions

Partial Public Class ItemFixedAssets

    ''' <summary>
    ''' Fills _itemFixedAssetList from one response document. _AddRs and _ModRs choose which
    ''' response element to look for; with neither set, the query response is used. The list is only
    ''' appended to, never cleared, so records from earlier calls stay in it.
    ''' </summary>
    Private Sub WalkItemFixedAssetQueryRs(_itemFixedAssetList As List(Of ItemFixedAsset),
                                    Optional _Response As String = "",
                                    Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)

        Try
            ' A cancel request made before parsing starts leaves the list untouched.
            If gCancel = True Then
                Exit Sub
            End If

            Dim XMLDoc As New XmlDocument

            ' An empty _Response falls back to the shared gResponse text, so callers that already
            ' hold the last reply can omit the argument.
            If _Response <> "" Then
                XMLDoc.LoadXml(_Response)
            Else
                XMLDoc.LoadXml(gResponse)
            End If

            'Find the response node 
            Dim rsNodeList As XmlNodeList

            ' _AddRs is tested first, so if both flags are True the Add response element is used.
            If _AddRs = True Then
                rsNodeList = XMLDoc.GetElementsByTagName("ItemFixedAssetAddRs")
            ElseIf _ModRs = True Then
                rsNodeList = XMLDoc.GetElementsByTagName("ItemFixedAssetModRs")
            Else
                rsNodeList = XMLDoc.GetElementsByTagName("ItemFixedAssetQueryRs")
            End If

            ' If the chosen element is absent, for example a query reply walked with _AddRs set,
            ' nothing is parsed and no error is raised.
            If rsNodeList.Count > 0 Then
                ' This node contains the response to all of the QBXML you asked for in your
                ' request
                gResponseNode = rsNodeList.Item(0)

                ' A negative status code skips all record parsing. A value that cannot be
                ' converted to an integer throws, and the Catch below handles it.
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                End If

                ' List of fixed assets in the response
                Dim itemNodeList As XmlNodeList

                ' The leading // makes the XPath search start at the document root, so every
                ' ItemFixedAssetRet in the whole document is collected, not only those under
                ' gResponseNode.
                itemNodeList = gResponseNode.SelectNodes("//ItemFixedAssetRet")

                ' Walk through the list of fixed assets
                Dim i As Integer

                ' The cancel flag is rechecked for each record, so records added before the cancel
                ' stay in the list.
                For i = 0 To itemNodeList.Count - 1
                    'Exit Sub if gCancel = true
                    If gCancel = True Then
                        Exit Sub
                    End If

                    Dim DataExtNode As XmlNode = itemNodeList.Item(i)

                    ' Walk through the node to find the fields
                    WalkItemFixedAssetRet(DataExtNode, _itemFixedAssetList)
                Next
            End If

        Catch ex As Exception
            ' The exception is logged and recorded rather than rethrown, so the caller gets back a
            ' list that holds whatever was parsed before the failure.
            glog.LogEntry(gError, "Error Parsing ItemFixedAsset Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemFixedAssetQueryRs", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one ItemFixedAsset from a single ItemFixedAssetRet node and appends it to the list.
    ''' Because the asset is added only after every field is read, an exception partway through
    ''' drops this record. Each record traps its own errors, so the caller's loop goes on to the
    ''' next node.
    ''' </summary>
    Public Sub WalkItemFixedAssetRet(ItemFixedAssetRet As XmlNode, ByRef _itemFixedAssetList As List(Of ItemFixedAsset))
        Try
            If gCancel = True Then
                Exit Sub
            End If
            ' This is the node that will contain all of the information about this fixed asset
            '  from QuickBooks
            If ItemFixedAssetRet Is Nothing Then
                'no records to process
                Exit Sub
            End If


            '**********************************************************************************
            'There is if/then code needed around most every tag when parsing an XML response.
            'If nothing is returned, the program will halt with a "Object NUll" error.  To prevent this
            ' from happening each tag must be checked prior to saving.  **See below for example.
            '**********************************************************************************

            Dim ItemFixedAsset As New ItemFixedAsset

            'Move the current row into a collection.
            'Add new fields as they are created.
            With ItemFixedAsset
                ' Each field is assigned only when its element exists, so elements missing from
                ' the reply leave the property at whatever value a new ItemFixedAsset starts with.
                ' Element text is copied as returned, with no conversion here.
                If Not ItemFixedAssetRet.SelectSingleNode("./ListID") Is Nothing Then .ListID = ItemFixedAssetRet.SelectSingleNode("./ListID").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = ItemFixedAssetRet.SelectSingleNode("./TimeCreated").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = ItemFixedAssetRet.SelectSingleNode("./TimeModified").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = ItemFixedAssetRet.SelectSingleNode("./EditSequence").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./Name") Is Nothing Then .Name = ItemFixedAssetRet.SelectSingleNode("./Name").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./BarCodeValue") Is Nothing Then .BarCodeValue = ItemFixedAssetRet.SelectSingleNode("./BarCodeValue").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./IsActive") Is Nothing Then .IsActive = ItemFixedAssetRet.SelectSingleNode("./IsActive").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./AcquiredAs") Is Nothing Then .AcquiredAs = ItemFixedAssetRet.SelectSingleNode("./AcquiredAs").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./PurchaseDesc") Is Nothing Then .PurchaseDesc = ItemFixedAssetRet.SelectSingleNode("./PurchaseDesc").InnerText
                ' Nested reference elements are flattened into paired properties, for example
                ' ClassRef/ListID into ClassRef_ListID. The parent is checked first so that a
                ' reply without ClassRef skips both lookups.
                If Not ItemFixedAssetRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    If Not ItemFixedAssetRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = ItemFixedAssetRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If Not ItemFixedAssetRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = ItemFixedAssetRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If

                If Not ItemFixedAssetRet.SelectSingleNode("./PurchaseDate") Is Nothing Then .PurchaseDate = ItemFixedAssetRet.SelectSingleNode("./PurchaseDate").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./PurchaseCost") Is Nothing Then .PurchaseCost = ItemFixedAssetRet.SelectSingleNode("./PurchaseCost").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./VendorOrPayeeName") Is Nothing Then .VendorOrPayeeName = ItemFixedAssetRet.SelectSingleNode("./VendorOrPayeeName").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./AssetAccountRef") Is Nothing Then
                    If Not ItemFixedAssetRet.SelectSingleNode("./AssetAccountRef/ListID") Is Nothing Then .AssetAccountRef_ListID = ItemFixedAssetRet.SelectSingleNode("./AssetAccountRef/ListID").InnerText
                    If Not ItemFixedAssetRet.SelectSingleNode("./AssetAccountRef/FullName") Is Nothing Then .AssetAccountRef_FullName = ItemFixedAssetRet.SelectSingleNode("./AssetAccountRef/FullName").InnerText
                End If

                If Not ItemFixedAssetRet.SelectSingleNode("./AssetDesc") Is Nothing Then .AssetDesc = ItemFixedAssetRet.SelectSingleNode("./AssetDesc").InnerText
                ' The four sales-info values are read only when the FixedAssetSalesInfo container
                ' is present; any one of them can still be missing on its own.
                If Not ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo") Is Nothing Then
                    If Not ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesDesc") Is Nothing Then .FixedAssetSalesInfo_SalesDesc = ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesDesc").InnerText
                    If Not ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesDate") Is Nothing Then .FixedAssetSalesInfo_SalesDate = ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesDate").InnerText
                    If Not ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesPrice") Is Nothing Then .FixedAssetSalesInfo_SalesPrice = ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesPrice").InnerText
                    If Not ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesExpense") Is Nothing Then .FixedAssetSalesInfo_SalesExpense = ItemFixedAssetRet.SelectSingleNode("./FixedAssetSalesInfo/SalesExpense").InnerText
                End If

                If Not ItemFixedAssetRet.SelectSingleNode("./Location") Is Nothing Then .Location = ItemFixedAssetRet.SelectSingleNode("./Location").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./PONumber") Is Nothing Then .PONumber = ItemFixedAssetRet.SelectSingleNode("./PONumber").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./SerialNumber") Is Nothing Then .SerialNumber = ItemFixedAssetRet.SelectSingleNode("./SerialNumber").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./WarrantyExpDate") Is Nothing Then .WarrantyExpDate = ItemFixedAssetRet.SelectSingleNode("./WarrantyExpDate").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./Notes") Is Nothing Then .Notes = ItemFixedAssetRet.SelectSingleNode("./Notes").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./AssetNumber") Is Nothing Then .AssetNumber = ItemFixedAssetRet.SelectSingleNode("./AssetNumber").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./CostBasis") Is Nothing Then .CostBasis = ItemFixedAssetRet.SelectSingleNode("./CostBasis").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./YearEndAccumulatedDepreciation") Is Nothing Then .YearEndAccumulatedDepreciation = ItemFixedAssetRet.SelectSingleNode("./YearEndAccumulatedDepreciation").InnerText
                If Not ItemFixedAssetRet.SelectSingleNode("./YearEndBookValue") Is Nothing Then .YearEndBookValue = ItemFixedAssetRet.SelectSingleNode("./YearEndBookValue").InnerText

                If Not ItemFixedAssetRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = ItemFixedAssetRet.SelectSingleNode("./ExternalGUID").InnerText
                ' Custom fields arrive as repeated DataExtRet children and are mapped by position,
                ' not by name.
                Dim DataExtList As XmlNodeList
                DataExtList = ItemFixedAssetRet.SelectNodes("./DataExtRet")
                If Not DataExtList Is Nothing Then
                    For d As Integer = 0 To DataExtList.Count - 1
                        Dim DataExtRet As XmlNode = DataExtList.Item(d)

                        ' The index d decides the target property: CustomField(d + 1) gets
                        ' "Name:Value". For example, if the third DataExtRet has DataExtName
                        ' "Color" and DataExtValue "Red", then d = 2 and CustomField3 becomes
                        ' "Color:Red".
                        Select Case d
                            'Add additional case statements to handle additional custom fields
                            Case 0
                                ' Unlike the fields above, DataExtName and DataExtValue are not
                                ' checked for presence. If either is missing, reading InnerText
                                ' throws, and the whole asset is left out of the list.
                                .CustomField1 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 1
                                .CustomField2 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 2
                                .CustomField3 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 3
                                .CustomField4 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 4
                                .CustomField5 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 5
                                .CustomField6 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 6
                                .CustomField7 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 7
                                .CustomField8 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 8
                                .CustomField9 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 9
                                .CustomField10 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 10
                                .CustomField11 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 11
                                .CustomField12 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 12
                                .CustomField13 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 13
                                .CustomField14 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 14
                                ' Any DataExtRet at index 15 or higher matches no case and is
                                ' dropped. Supporting more means adding a case and a matching
                                ' CustomField property.
                                .CustomField15 = DataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & DataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                'will skip any data more than 15, ie rarely used.
                        End Select
                    Next d
                End If
                ' Every parsed asset is marked "update", whether it came from an Add, Mod or Query
                ' response.
                .Operation = "update"
            End With
            ' The asset is added to the list the caller passed in. It is added only after all
            ' fields are set, so no half-built record ends up in the list.
            _itemFixedAssetList.Add(ItemFixedAsset)

        Catch ex As Exception
            ' Unlike the outer method, the log entry here carries only the exception message, and
            ' NewError names this method so that per-record failures can be told apart from
            ' document-level ones.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemFixedAssetRet", ex.Message)
        End Try
    End Sub


End Class
