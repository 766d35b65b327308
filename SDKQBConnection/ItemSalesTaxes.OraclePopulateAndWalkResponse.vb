' Copies QuickBooks sales tax items into an Oracle database and parses the qbXML responses that
' supply them. WalkItemSalesTaxQueryRs loads a response string, or the shared gResponse, and picks
' the Query, Add or Mod response element. It hands each ItemSalesTaxRet node to
' WalkItemSalesTaxRet, which builds one ItemSalesTax per node and appends it to the caller's list.
' OraclePopulate then takes such a list, updates or inserts each itemsalestax row, and afterwards
' writes a matching row into the items table. Progress, cancellation and errors flow through
' shared globals (gCancel, gRecordSent, gRowsUpdated, gRowsAdded, glog) and the class's events.
Option Explicit On


Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports EDIDatabase
Imports Enumerations
Imports System.Xml
Imports QBSDKConnector
Imports QuickBookEntities
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types

Partial Public Class ItemSalesTaxes

#Region "Constant"
#End Region

#Region "Oracle Database"

    ''' <summary>
    ''' Runs two passes over the same list: first an upsert into itemsalestax for every entry, then
    ''' an items row for every entry. The SQL is built one column at a time, and a column is left
    ''' out when its source string is empty, so an empty field never overwrites a stored value on
    ''' update. ODP.NET binds parameters by position unless BindByName is set, so each parameter is
    ''' added in the same order its placeholder appears in the text.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _itemSalesTaxList As List(Of ItemSalesTax))
        ' These strings are shared across iterations and are reset before each statement is built.
        ' strUpdate also ends up in the error log, so a failure message carries the SQL that was
        ' attempted.
        Dim mySQL As String = ""
        Dim strUpdate As String = ""
        Dim strColumns As String = ""
        Dim strValues As String = ""
        ' Holds the COUNT(*) result and picks UPDATE when it is greater than zero, otherwise
        ' INSERT. It is declared outside the loop with a starting value of 0.
        Dim found As Object = 0

        ' The Try sits inside the loop, so a failing record is logged and the loop moves on to the
        ' next entry.
        For Each itemSalesTax In _itemSalesTaxList
            Try
                ' A cancel request raises CancelEvent and leaves the whole method, so the items
                ' pass below does not run either.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent counts records attempted, not records saved; it is paired with
                ' gtotalRecord in RecordEvent, for example (3, 10) after the third of ten records.
                gRecordSent = gRecordSent + 1
                strUpdate = ""
                RaiseEvent StatusEvent("Sending to database: ItemSalesTax")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'check to see it record is already on database
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The lookup runs only when one of the three flags holds. Otherwise found is
                    ' not refreshed and keeps its earlier value; on the first record that is 0,
                    ' which leads to INSERT.
                    mySQL = "SELECT COUNT(*) FROM itemsalestax WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(mySQL, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", itemSalesTax.ListID))
                    found = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                ' found is an Object compared late-bound, so the numeric value Oracle returns for
                ' COUNT(*) works here without a cast.
                If found > 0 Then
                    ' TimeCreated is appended without a leading comma and every later column with
                    ' one. If TimeCreated is empty, the text starts "Set ,", and the Replace below
                    ' strips that comma.
                    strUpdate = "UPDATE itemsalestax Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If Not itemSalesTax.TimeCreated = "" Then
                            ' Convert.ToDateTime parses with the current culture. A string it
                            ' cannot parse throws, and the Catch then logs and skips this record.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(itemSalesTax.TimeCreated)))
                            strUpdate = strUpdate + "TimeCreated=:TimeCreated"
                        End If

                        If Not itemSalesTax.TimeModified = "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(itemSalesTax.TimeModified)))
                            strUpdate = strUpdate + ",TimeModified=:TimeModified"
                        End If

                        If Not itemSalesTax.EditSequence = "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", itemSalesTax.EditSequence))
                            strUpdate = strUpdate + ",EditSequence=:EditSequence"
                        End If

                        If Not itemSalesTax.Name = "" Then
                            .Parameters.Add(New OracleParameter("Name", itemSalesTax.Name))
                            strUpdate = strUpdate + ",Name=:Name"
                        End If

                        If Not itemSalesTax.BarCodeValue = "" Then
                            .Parameters.Add(New OracleParameter("BarCodeValue", itemSalesTax.BarCodeValue))
                            strUpdate = strUpdate + ",BarCodeValue=:BarCodeValue"
                        End If

                        If Not itemSalesTax.IsActive = "" Then
                            .Parameters.Add(New OracleParameter("IsActive", itemSalesTax.IsActive))
                            strUpdate = strUpdate + ",IsActive=:IsActive"
                        End If

                        If Not itemSalesTax.ClassRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", itemSalesTax.ClassRef_ListID))
                            strUpdate = strUpdate + ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        If Not itemSalesTax.ClassRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", itemSalesTax.ClassRef_FullName))
                            strUpdate = strUpdate + ",ClassRef_FullName=:ClassRef_FullName"
                        End If

                        If Not itemSalesTax.ItemDesc = "" Then
                            .Parameters.Add(New OracleParameter("ItemDesc", itemSalesTax.ItemDesc))
                            strUpdate = strUpdate + ",ItemDesc=:ItemDesc"
                        End If

                        If Not itemSalesTax.IsUsedOnPurchaseTransaction = "" Then
                            .Parameters.Add(New OracleParameter("IsUsedOnPurchaseTransaction", itemSalesTax.IsUsedOnPurchaseTransaction))
                            strUpdate = strUpdate + ",IsUsedOnPurchaseTransaction=:IsUsedOnPurchaseTransaction"
                        End If

                        If Not itemSalesTax.TaxRate = "" Then
                            ' Convert.ToDecimal uses the invariant culture, so "8.25" gives 8.25
                            ' on any machine.
                            .Parameters.Add(New OracleParameter("TaxRate", Convert.ToDecimal(itemSalesTax.TaxRate, Globalization.CultureInfo.InvariantCulture)))
                            strUpdate = strUpdate + ",TaxRate=:TaxRate"
                        End If

                        If Not itemSalesTax.TaxVendorRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("TaxVendorRef_ListID", itemSalesTax.TaxVendorRef_ListID))
                            strUpdate = strUpdate + ",TaxVendorRef_ListID=:TaxVendorRef_ListID"
                        End If

                        If Not itemSalesTax.TaxVendorRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("TaxVendorRef_FullName", itemSalesTax.TaxVendorRef_FullName))
                            strUpdate = strUpdate + ",TaxVendorRef_FullName=:TaxVendorRef_FullName"
                        End If

                        If Not itemSalesTax.SalesTaxReturnLineRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxReturnLineRef_ListID", itemSalesTax.SalesTaxReturnLineRef_ListID))
                            strUpdate = strUpdate + ",SalesTaxReturnLineRef_ListID=:SalesTaxReturnLineRef_ListID"
                        End If

                        If Not itemSalesTax.SalesTaxReturnLineRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxReturnLineRef_FullName", itemSalesTax.SalesTaxReturnLineRef_FullName))
                            strUpdate = strUpdate + ",SalesTaxReturnLineRef_FullName=:SalesTaxReturnLineRef_FullName"
                        End If

                        If Not itemSalesTax.ExternalGUID = "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", itemSalesTax.ExternalGUID))
                            strUpdate = strUpdate + ",ExternalGUID=:ExternalGUID"
                        End If

                        ' LSData is always set, to an empty string, on update and never on insert.
                        ' Because it is always present, the SET list is never empty.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        strUpdate = strUpdate + ",LSData=:LSData"
                        ' Worked case: TimeCreated is empty and Name is "State Tax". The text is
                        ' first "UPDATE itemsalestax Set ,Name=:Name,LSData=:LSData" and becomes
                        ' "UPDATE itemsalestax Set Name=:Name,LSData=:LSData". The Replace runs
                        ' before UserData is appended, so it only ever touches the leading comma.
                        strUpdate = strUpdate.Replace("UPDATE itemsalestax Set ,", "UPDATE itemsalestax Set ")

                        If Not itemSalesTax.UserData = "" Then
                            .Parameters.Add(New OracleParameter("UserData", itemSalesTax.UserData))
                            strUpdate = strUpdate + ",UserData=:UserData"
                        End If

                        ' The If operator passes "" when ListID is Nothing. The ListID parameter
                        ' is added last because its placeholder is last in the text, after the
                        ' WHERE.
                        .Parameters.Add(New OracleParameter("ListID", If(itemSalesTax.ListID, "")))
                        strUpdate = strUpdate + " WHERE ListID=:ListID"

                        ' The command is created empty and gets its connection and text only after
                        ' all parameters are in place, which is why Parameters.Clear on a new
                        ' command has nothing to remove.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strUpdate
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    ' Counts a successful UPDATE call, whether or not it changed any row.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strColumns = ""
                    strValues = ""
                    strUpdate = "INSERT INTO itemsalestax ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' On insert ListID is a column like any other and is omitted when empty.
                        ' The first column written carries no comma, and every later one starts
                        ' with a comma.
                        If Not itemSalesTax.ListID = "" Then
                            .Parameters.Add(New OracleParameter("ListID", itemSalesTax.ListID))
                            strColumns = strColumns + "ListID"
                            strValues = strValues + ":ListID"
                        End If

                        If Not itemSalesTax.TimeCreated = "" Then
                            ' Same culture-dependent parse as on the update path; a bad date skips
                            ' the whole insert.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(itemSalesTax.TimeCreated)))
                            strColumns = strColumns + ",TimeCreated"
                            strValues = strValues + ",:TimeCreated"
                        End If

                        If Not itemSalesTax.TimeModified = "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(itemSalesTax.TimeModified)))
                            strColumns = strColumns + ",TimeModified"
                            strValues = strValues + ",:TimeModified"
                        End If

                        If Not itemSalesTax.EditSequence = "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", itemSalesTax.EditSequence))
                            strColumns = strColumns + ",EditSequence"
                            strValues = strValues + ",:EditSequence"
                        End If

                        If Not itemSalesTax.Name = "" Then
                            .Parameters.Add(New OracleParameter("Name", itemSalesTax.Name))
                            strColumns = strColumns + ",Name"
                            strValues = strValues + ",:Name"
                        End If

                        If Not itemSalesTax.BarCodeValue = "" Then
                            .Parameters.Add(New OracleParameter("BarCodeValue", itemSalesTax.BarCodeValue))
                            strColumns = strColumns + ",BarCodeValue"
                            strValues = strValues + ",:BarCodeValue"
                        End If

                        If Not itemSalesTax.IsActive = "" Then
                            .Parameters.Add(New OracleParameter("IsActive", itemSalesTax.IsActive))
                            strColumns = strColumns + ",IsActive"
                            strValues = strValues + ",:IsActive"
                        End If

                        If Not itemSalesTax.ClassRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", itemSalesTax.ClassRef_ListID))
                            strColumns = strColumns + ",ClassRef_ListID"
                            strValues = strValues + ",:ClassRef_ListID"
                        End If

                        If Not itemSalesTax.ClassRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", itemSalesTax.ClassRef_FullName))
                            strColumns = strColumns + ",ClassRef_FullName"
                            strValues = strValues + ",:ClassRef_FullName"
                        End If

                        If Not itemSalesTax.ItemDesc = "" Then
                            .Parameters.Add(New OracleParameter("ItemDesc", itemSalesTax.ItemDesc))
                            strColumns = strColumns + ",ItemDesc"
                            strValues = strValues + ",:ItemDesc"
                        End If

                        If Not itemSalesTax.IsUsedOnPurchaseTransaction = "" Then
                            .Parameters.Add(New OracleParameter("IsUsedOnPurchaseTransaction", itemSalesTax.IsUsedOnPurchaseTransaction))
                            strColumns = strColumns + ",IsUsedOnPurchaseTransaction"
                            strValues = strValues + ",:IsUsedOnPurchaseTransaction"
                        End If

                        If Not itemSalesTax.TaxRate = "" Then
                            ' The decimal is parsed with the invariant culture, so a rate such as
                            ' "7.5" becomes 7.5 regardless of machine settings. Text that is not a
                            ' number throws, and the record is skipped.
                            .Parameters.Add(New OracleParameter("TaxRate", Convert.ToDecimal(itemSalesTax.TaxRate, Globalization.CultureInfo.InvariantCulture)))
                            strColumns = strColumns + ",TaxRate"
                            strValues = strValues + ",:TaxRate"
                        End If

                        If Not itemSalesTax.TaxVendorRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("TaxVendorRef_ListID", itemSalesTax.TaxVendorRef_ListID))
                            strColumns = strColumns + ",TaxVendorRef_ListID"
                            strValues = strValues + ",:TaxVendorRef_ListID"
                        End If

                        If Not itemSalesTax.TaxVendorRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("TaxVendorRef_FullName", itemSalesTax.TaxVendorRef_FullName))
                            strColumns = strColumns + ",TaxVendorRef_FullName"
                            strValues = strValues + ",:TaxVendorRef_FullName"
                        End If

                        If Not itemSalesTax.SalesTaxReturnLineRef_ListID = "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxReturnLineRef_ListID", itemSalesTax.SalesTaxReturnLineRef_ListID))
                            strColumns = strColumns + ",SalesTaxReturnLineRef_ListID"
                            strValues = strValues + ",:SalesTaxReturnLineRef_ListID"
                        End If

                        If Not itemSalesTax.SalesTaxReturnLineRef_FullName = "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxReturnLineRef_FullName", itemSalesTax.SalesTaxReturnLineRef_FullName))
                            strColumns = strColumns + ",SalesTaxReturnLineRef_FullName"
                            strValues = strValues + ",:SalesTaxReturnLineRef_FullName"
                        End If

                        If Not itemSalesTax.ExternalGUID = "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", itemSalesTax.ExternalGUID))
                            strColumns = strColumns + ",ExternalGUID"
                            strValues = strValues + ",:ExternalGUID"
                        End If


                        If Not itemSalesTax.UserData = "" Then
                            .Parameters.Add(New OracleParameter("UserData", itemSalesTax.UserData))
                            strColumns = strColumns + ",UserData"
                            strValues = strValues + ",:UserData"
                        End If

                        ' TrimStart removes the comma left in front when ListID was empty. For
                        ' example, with columns ",Name,TaxRate" and values ",:Name,:TaxRate" the
                        ' result is "INSERT INTO itemsalestax ( Name,TaxRate ) VALUES (
                        ' :Name,:TaxRate )".
                        strUpdate = strUpdate + strColumns.TrimStart(","c) + " ) VALUES ( " + strValues.TrimStart(","c) + " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strUpdate
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    ' Incremented only after ExecuteNonQuery returns, so rows that throw are not
                    ' counted as added.
                    gRowsAdded = gRowsAdded + 1
                End If


            Catch ex As Exception
                ' Disposes the command from the failed attempt before logging; the log line
                ' includes the ListID and the SQL text built so far.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle db. ListID:" + itemSalesTax.ListID + ". " + strUpdate + " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle db", ex.Message, "", Nothing)
            End Try
        Next

        ' The second pass runs over the whole list again, including entries whose itemsalestax
        ' write failed in the first pass. It adds nothing to gRecordSent, gRowsAdded or
        ' gRowsUpdated.
        For Each itemSalesTax In _itemSalesTaxList
            Try
                'deleting record from items table
                RaiseEvent StatusEvent("Sending to database: Item")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' DeleteListRecordFromDB is called for the items table with this ListID before the
                ' new items row is inserted, so the insert below follows whatever that call does
                ' to an existing row.
                DeleteListRecordFromDB("items", itemSalesTax.ListID, False)

                strColumns = ""
                strValues = ""
                strUpdate = "INSERT INTO items ( "
                commandOracle = New OracleCommand
                With commandOracle
                    .Parameters.Clear()
                    If Not itemSalesTax.ListID = "" Then
                        .Parameters.Add(New OracleParameter("ListID", itemSalesTax.ListID))
                        strColumns = strColumns + "ListID"
                        strValues = strValues + ":ListID"
                    End If

                    If Not itemSalesTax.Name = "" Then
                        ' The sales tax item's Name is stored in the items table's FullName
                        ' column.
                        .Parameters.Add(New OracleParameter("FullName", itemSalesTax.Name))
                        strColumns = strColumns + ",FullName"
                        strValues = strValues + ",:FullName"
                    End If

                    ' TableNameDB is always written, so the column list never ends up empty. It
                    ' also marks the items row with the table the record came from.
                    .Parameters.Add(New OracleParameter("TableName", TableNameDB))
                    strColumns = strColumns + ",TableName"
                    strValues = strValues + ",:TableName"


                    If Not itemSalesTax.BarCodeValue = "" Then
                        .Parameters.Add(New OracleParameter("BarCodeValue", itemSalesTax.BarCodeValue))
                        strColumns = strColumns + ",BarCodeValue"
                        strValues = strValues + ",:BarCodeValue"
                    End If

                    If Not itemSalesTax.ExternalGUID = "" Then
                        .Parameters.Add(New OracleParameter("ExternalGUID", itemSalesTax.ExternalGUID))
                        strColumns = strColumns + ",ExternalGUID"
                        strValues = strValues + ",:ExternalGUID"
                    End If

                    ' Same assembly as the itemsalestax insert: TrimStart drops the leading comma
                    ' when ListID was empty, leaving for example "TableName,..." as the first
                    ' column.
                    strUpdate = strUpdate + strColumns.TrimStart(","c) + " ) VALUES ( " + strValues.TrimStart(","c) + " )"
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = strUpdate
                End With
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
            Catch ex As Exception
                ' Errors from this pass are logged and recorded through NewError, and the loop
                ' continues with the next entry.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" + itemSalesTax.ListID + ". " + strUpdate + " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next

    End Sub

#End Region

#Region "Query SDK"
    ''' <summary>
    '''  Walk thru the Query Response.  Parse out special fields and call the table builder
    ''' </summary>
    ''' <param name="_itemSalesTaxList"> Dataset to hold results</param>
    ''' <param name="_Response"> QBXML Response String</param>
    ''' <remarks></remarks>
    Private Sub WalkItemSalesTaxQueryRs(ByVal _itemSalesTaxList As List(Of ItemSalesTax), Optional ByVal _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        ' Any failure while loading or walking the XML is caught here, logged and recorded, and
        ' the method returns with whatever records were already added to the list.
        Try
            ' Checked once before parsing and again for each node in the loop below.
            If gCancel Then Exit Sub
            Dim XMLDoc As New XmlDocument
            Dim NodeList As XmlNodeList
            Dim cnode As XmlNode


            ' An empty _Response means the caller relies on the shared gResponse string instead.
            If Not _Response = "" Then
                XMLDoc.LoadXml(_Response)
            Else
                XMLDoc.LoadXml(gResponse)
            End If

            ' _AddRs is tested before _ModRs, so if both are True the Add response element is
            ' used. If neither is set, the Query response element is used.
            If _AddRs Then
                'select ItemSalesTaxAddRs
                NodeList = XMLDoc.GetElementsByTagName("ItemSalesTaxAddRs")
            ElseIf _ModRs Then
                'select ItemSalesTaxModRs
                NodeList = XMLDoc.GetElementsByTagName("ItemSalesTaxModRs")
            Else
                'select ItemSalesTaxQueryRs
                NodeList = XMLDoc.GetElementsByTagName("ItemSalesTaxQueryRs")
            End If

            ' When the chosen element is missing, nothing is added and gResponseNode keeps its
            ' previous value.
            If NodeList.Count > 0 Then
                'check for error message
                gResponseNode = NodeList.Item(0)

                ' Only the first matching element becomes gResponseNode, and its records are read
                ' only when gStatusCode converts to a number of zero or more. A value that does
                ' not convert throws into the Catch.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    'grab all the ItemSalesTaxRet(s)
                    Dim ItemSalesTaxRetNodeList As XmlNodeList = gResponseNode.SelectNodes("//ItemSalesTaxRet")

                    ' The path starts with //, so the search runs from the document root rather
                    ' than only below gResponseNode. Every ItemSalesTaxRet in the loaded response
                    ' is therefore collected.
                    Dim j As Integer
                    For j = 0 To ItemSalesTaxRetNodeList.Count - 1
                        ' Cancelling mid-walk leaves the list holding the records walked so far.
                        If gCancel Then Exit Sub
                        'Return the ItemSalesTaxRet node
                        cnode = ItemSalesTaxRetNodeList.Item(j)
                        'walk thru the node and populate the Table data structure
                        WalkItemSalesTaxRet(cnode, _itemSalesTaxList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ItemSalesTax Table." + ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemSalesTaxQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region

#Region "Walkers"
    ''' <summary>
    ''' Responsible for populating the Table structure
    ''' </summary>
    ''' <param name="_itemSalesTaxList"> Dataset to hold results</param>
    ''' <param name="ItemSalesTaxRet">XML Node to be walked</param>
    ''' <remarks></remarks>
    Public Sub WalkItemSalesTaxRet(ByVal ItemSalesTaxRet As XmlNode, ByRef _itemSalesTaxList As List(Of ItemSalesTax))
        ' Every field is copied as raw InnerText with no type conversion. Parsing of dates and the
        ' tax rate happens later, in OraclePopulate.
        Try
            ' A cancel request or a missing node returns without adding anything to the list.
            If gCancel Then Exit Sub
            If ItemSalesTaxRet Is Nothing Then Exit Sub
            ' A fresh ItemSalesTax is created for each node. Fields whose elements are absent keep
            ' the defaults of the ItemSalesTax class, and OraclePopulate skips any field that
            ' compares equal to "".
            Dim itemSalesTax As New ItemSalesTax

            With itemSalesTax

                'ListID
                If Not ItemSalesTaxRet.SelectSingleNode("./ListID") Is Nothing Then
                    ' Each element is looked up twice, once for the Nothing test and once to read
                    ' it. The "./" path matches only direct children of this Ret node.
                    .ListID = ItemSalesTaxRet.SelectSingleNode("./ListID").InnerText
                End If
                'TimeCreated
                If Not ItemSalesTaxRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    .TimeCreated = ItemSalesTaxRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                'TimeModified
                If Not ItemSalesTaxRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = ItemSalesTaxRet.SelectSingleNode("./TimeModified").InnerText
                End If
                'EditSequence
                If Not ItemSalesTaxRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = ItemSalesTaxRet.SelectSingleNode("./EditSequence").InnerText
                End If
                'Name
                If Not ItemSalesTaxRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = ItemSalesTaxRet.SelectSingleNode("./Name").InnerText
                End If
                'BarCodeValue
                If Not ItemSalesTaxRet.SelectSingleNode("./BarCodeValue") Is Nothing Then
                    .BarCodeValue = ItemSalesTaxRet.SelectSingleNode("./BarCodeValue").InnerText
                End If
                'IsActive
                If Not ItemSalesTaxRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = ItemSalesTaxRet.SelectSingleNode("./IsActive").InnerText
                End If
                'ClassRef
                If Not ItemSalesTaxRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    'ClassRef_ListID
                    If Not ItemSalesTaxRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
                        ' The nested ListID and FullName are read only when the ClassRef element
                        ' exists; either child may still be absent on its own.
                        .ClassRef_ListID = ItemSalesTaxRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    End If
                    'ClassRef_FullName
                    If Not ItemSalesTaxRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
                        .ClassRef_FullName = ItemSalesTaxRet.SelectSingleNode("./ClassRef/FullName").InnerText
                    End If
                End If
                'ItemDesc
                If Not ItemSalesTaxRet.SelectSingleNode("./ItemDesc") Is Nothing Then
                    .ItemDesc = ItemSalesTaxRet.SelectSingleNode("./ItemDesc").InnerText
                End If
                'IsUsedOnPurchaseTransaction
                If Not ItemSalesTaxRet.SelectSingleNode("./IsUsedOnPurchaseTransaction") Is Nothing Then
                    .IsUsedOnPurchaseTransaction = ItemSalesTaxRet.SelectSingleNode("./IsUsedOnPurchaseTransaction").InnerText
                End If
                'TaxRate
                If Not ItemSalesTaxRet.SelectSingleNode("./TaxRate") Is Nothing Then
                    ' TaxRate is kept as text here; OraclePopulate converts it with the invariant
                    ' culture before writing it.
                    .TaxRate = ItemSalesTaxRet.SelectSingleNode("./TaxRate").InnerText
                End If
                'TaxVendorRef
                If Not ItemSalesTaxRet.SelectSingleNode("./TaxVendorRef") Is Nothing Then
                    'TaxVendorRef_ListID
                    If Not ItemSalesTaxRet.SelectSingleNode("./TaxVendorRef/ListID") Is Nothing Then
                        .TaxVendorRef_ListID = ItemSalesTaxRet.SelectSingleNode("./TaxVendorRef/ListID").InnerText
                    End If
                    'TaxVendorRef_FullName
                    If Not ItemSalesTaxRet.SelectSingleNode("./TaxVendorRef/FullName") Is Nothing Then
                        .TaxVendorRef_FullName = ItemSalesTaxRet.SelectSingleNode("./TaxVendorRef/FullName").InnerText
                    End If
                End If
                'SalesTaxReturnLineRef
                If Not ItemSalesTaxRet.SelectSingleNode("./SalesTaxReturnLineRef") Is Nothing Then
                    'SalesTaxReturnLineRef_ListID
                    If Not ItemSalesTaxRet.SelectSingleNode("./SalesTaxReturnLineRef/ListID") Is Nothing Then
                        .SalesTaxReturnLineRef_ListID = ItemSalesTaxRet.SelectSingleNode("./SalesTaxReturnLineRef/ListID").InnerText
                    End If
                    'SalesTaxReturnLineRef_FullName
                    If Not ItemSalesTaxRet.SelectSingleNode("./SalesTaxReturnLineRef/FullName") Is Nothing Then
                        .SalesTaxReturnLineRef_FullName = ItemSalesTaxRet.SelectSingleNode("./SalesTaxReturnLineRef/FullName").InnerText
                    End If
                End If
                'ExternalGUID
                If Not ItemSalesTaxRet.SelectSingleNode("./ExternalGUID") Is Nothing Then
                    .ExternalGUID = ItemSalesTaxRet.SelectSingleNode("./ExternalGUID").InnerText
                End If

                ' Every walked record is marked "update", whether it came from a Query, Add or Mod
                ' response.
                .Operation = "update"

            End With
            ' The item is added only if every read above succeeded. An exception on any field
            ' leaves this node out of the list and is logged instead.
            _itemSalesTaxList.Add(itemSalesTax)

        Catch ex As Exception
            ' Only the exception message is logged here, without a ListID, because the record may
            ' not have been read yet.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemSalesTaxRet", ex.Message, "", Nothing)
        End Try

    End Sub
#End Region

#Region "Custom Events"

    ''' <summary>
    ''' Handler signatures for the events this class raises. CancelEvent reports a cancel seen in
    ''' OraclePopulate, RecordEvent carries the count sent so far and the total, and StatusEvent
    ''' carries a status line such as "Sending to database: ItemSalesTax".
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ErrorEventEventHandler(ByVal _Message As String)
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
#End Region

End Class
