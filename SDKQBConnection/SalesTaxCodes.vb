' Keeps the QuickBooks SalesTaxCode list and a relational table named salestaxcode in step, in
' both directions. The Get methods build a qbXML query in the shared gXmlBuilder, send it, check
' the reply status, and parse each SalesTaxCodeRet into the salesTaxCodeList field through
' WalkSalesTaxCodeQueryRs. UpdateQuickBooks and UpdateQB push add, modify and delete operations to
' QuickBooks, from caller objects or from database rows. Populate and RefreshFromQB pull records
' into the database through SendResponseToDatabase, which picks one per-database writer that
' updates or inserts each row by ListID. The methods pass state through module-level globals such
' as gResponse, gStatusCode, gCancel and gAppendData, and through the salesTaxCodeList field, so
' each step reads what the step before it left there.
Imports System.Xml
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.IO
Imports Oracle.ManagedDataAccess.Client
''' <summary>
''' SalesTaxCodes class auto-generated based on QuickBooks software.
''' To see SalesTaxCode table documentation click <a href="../html/Table_SalesTaxCode.htm">here</a>
''' </summary>
Public Class SalesTaxCodes
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' QuickBooks proprietary table name: SalesTaxCode
    ''' </summary>
    Public Const TableNameQB As String = "SalesTaxCode"
    ''' <summary>
    ''' Database table name for SalesTaxCode
    ''' </summary>
    Public Const TableNameDB As String = "salestaxcode"
    ''' <summary>
    ''' QuickBooks Enumeration Type associated with SalesTaxCode table. This can be used for the QBEnumeration class"
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.SalesTaxCode
    ''' <summary>
    ''' This table allows Insert/Add on the QuickBooks software. This constant will be used for the SDKDatatest project. This constant plays no role in the dll
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    ''' <summary>
    ''' This table allows Update/Modified on the QuickBooks software. This constant will be used for the SDKDatatest project. This constant plays no role in the dll
    ''' </summary>
    Public Const UpdateAllows As Boolean = True
    ''' <summary>
    ''' This table allows Delete on the QuickBooks software. This constant will be used for the SDKDatatest project. This constant plays no role in the dll
    ''' </summary>
    Public Const DeleteAllows As Boolean = True
    ''' <summary>
    ''' When set to True, Populate method will return Standard and Custom Fields (if exists). 
    ''' When set to False, Populate method will return Standard Fields only. This constant plays no role in the dll.
    ''' </summary>
    Public Const FullPopulate As Boolean = True
    ''' <summary>
    ''' List of all the records returned by any Get methods. The type SalesTaxCode class represent the SalesTaxCode table within QuickBooks
    ''' </summary>
    Public salesTaxCodeList As New List(Of SalesTaxCode)
    ''' <summary>
    ''' Filled only by UpdateQB, from the database rows flagged for update, add and delete, in that
    ''' order. It is then walked to send each row's operation to QuickBooks. It is replaced with a
    ''' new list at the start of every UpdateQB call.
    ''' </summary>
    Public salesTaxCodeListToUpd As New List(Of SalesTaxCode)
#Region "Public Properties"
    '''<summary>
    ''' This property returns the status code sent by QuickBooks for the latest request of this object
    '''</summary>
    Public StatusCode As String = ""
    '''<summary>
    ''' This property returns the status severity sent by QuickBooks for the latest request of this object
    '''</summary>
    Public StatusSeverity As String = ""
    '''<summary>
    ''' This property returns the status message sent by QuickBooks for the latest request of this object
    '''</summary>
    Public StatusMessage As String = ""
#End Region
#Region "Events"
    ''' <summary>
    ''' The Status Event update you with messages indicating a change in the status of the given process
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' The Record Event update you with messages when a record insert/modification/deletion is complete and the record count for the given task
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' The Cancel Event is raised whenever the current process has been aborted or cancelled
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' The Error Event is raised whenever an errors occured during any process and it will return the error message
    ''' </summary>
    Public Event ErrorEvent(_Message As String)
#End Region
#Region "errorList"
    ''' <summary>
    ''' Collects the entries that NewError adds when this list is passed in, which happens in
    ''' UpdateQuickBooks, AddSetRecords and UpdateRecords. Calls to NewError made without this
    ''' argument, as in UpdateQB and the database writers, do not land here. ClearErrorList replaces
    ''' the list instead of emptying it, so a list reference a caller got earlier keeps its old
    ''' entries.
    ''' </summary>
    Private errorList As New List(Of ErrorClass)
    ''' <summary>
    ''' DEPRECIATED. This method is no longer used. Use QBExceptionError or QBStatusError properties from the gTableList in this .dll project
    ''' </summary>
    ''' <seealso cref="GetErrorList"></seealso>
    Public Sub ClearErrorList()
        'This property is no longer used. Use QBExceptionError  or QBStatudError properties from the gTableList in this .dll project
        errorList = New List(Of ErrorClass)
    End Sub
    ''' <summary>
    ''' DEPRECIATED. This property is no longer used. Use QBExceptionError  or QBStatudError properties from the gTableList in this .dll project
    ''' </summary>
    ''' <value>List Of ErrorClass</value>
    ''' <returns>List Of ErrorClass</returns>
    ''' <remarks>This property will return List of ErrorClass</remarks>
    ''' <seealso cref="ClearErrorList"></seealso>
    Public ReadOnly Property GetErrorList() As List(Of ErrorClass)
        Get
            'This property is no longer used. Use QBExceptionError  or QBStatudError properties from the gTableList in this .dll project
            Return errorList
        End Get
    End Property
#End Region
#Region "Get Methods"
    ''' <summary>
    ''' Get the total amount of salesTaxCode records from QuickBooks
    ''' </summary>
    ''' <param name="errorMsg">The error message sent by QuickBooks in case of a failure</param>
    ''' <returns>An integer value with the amount of records within QuickBooks. If -1 is returned, then there is an issue with the operation. Check StatusMessage and/or the error parameter for more information</returns>
    Public Function GetSalesTaxCodeRecordCount(Optional ByRef errorMsg As String = "") As Integer
        ' Gets the count by sending a metadata-only query and reading the count that comes back,
        ' not by downloading records. Every failure path returns -1, so a caller must tell -1
        ' apart from a real count of 0.
        Try
            ' Nothing is sent without a connection. errorMsg is filled and ErrorEvent is raised
            ' before returning -1, and the Get methods below follow the same pattern.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: No QuickBooks connection was found")
                Return -1
            End If
            ' The shared record list is cleared here even though this query adds no records to it,
            ' so records left by an earlier Get call are gone after a count request.
            salesTaxCodeList = New List(Of SalesTaxCode)
            Dim temp_salesTaxCodeList As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' gCancel is checked once before the request is sent and once after the reply arrives.
            ' A cancel raises only CancelEvent and sets no errorMsg, so the caller sees -1 with an
            ' empty message.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return -1
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                ' Passing "MetaDataOnly" to OpenAggregateOnly asks QuickBooks for metadata only,
                ' so the reply carries a count attribute instead of record bodies.
                ' GetRecordCountAttributesFullPopulateTables reads that count below.
                .OpenAggregateOnly("SalesTaxCodeQueryRq", "MetaDataOnly", "", "")
                ' 2147483647 is Integer.MaxValue, so the only limit on the matched set is the
                ' largest value a 32-bit integer can hold.
                .CreateElement("MaxReturned", "2147483647")
                .EndAggregate("SalesTaxCodeQueryRq")
            End With
            ' The reply text goes into the global gResponse, which the attribute readers called
            ' next and the walk methods read later, so no other request may run between the send
            ' and those reads.
            gResponse = gXmlBuilder.NewSendRequest
            ' The shared builder is replaced right after sending, so the next method that writes a
            ' request into gXmlBuilder starts from a new instance and not from this query's XML.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return -1
            End If
            ' An empty reply counts as a failed send. The message is built from the globals gError
            ' and gStatusMessage that the send left behind, because this method does not hold the
            ' underlying error itself.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return -1
            End If
            ' Reads the reply's count into the global gRetCount, which is still a string at this
            ' point.
            GetRecordCountAttributesFullPopulateTables(TableNameQB)
            ' TryParse writes into the global gtotalRecord as a side effect, and the value is then
            ' parsed a second time for the return value. For example, "12" sets gtotalRecord to 12
            ' and returns 12, while "abc" makes TryParse set gtotalRecord to 0 and the method
            ' return -1.
            If Integer.TryParse(gRetCount, gtotalRecord) Then
                Return Integer.Parse(gRetCount)
            Else
                Return -1
            End If
        Catch ex As Exception
            ' Any exception in the steps above ends up here. It is reported both through errorMsg
            ' and through ErrorEvent, and the method returns -1 like the other failures.
            errorMsg = "SalesTaxCode table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesTaxCode table. ErrorExceptionMessage: " & ex.Message)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' If this method returns an empty list, then there is an issue with the operation.
    ''' </summary>
    ''' <param name="ActiveStatus">Optional ActiveStatus enumeration value. The default value is ActiveStatus.All</param>
    ''' <param name="errorMsg">The error message sent by QuickBooks in case of a failure</param>
    ''' <returns>List of SalesTaxCode. Check StatusMessage and/or the error parameter for more information in case of a failure</returns>
    ''' 
    Public Function GetAllSalesTaxCodes(Optional ByVal ActiveStatus As qbActiveStatus = qbActiveStatus.All, Optional ByRef errorMsg As String = "") As List(Of SalesTaxCode)
        ' The caller never gets Nothing back: success returns the filled salesTaxCodeList, and
        ' every failure returns a new empty list. An empty result on its own can't show whether
        ' QuickBooks matched nothing or the call failed, so callers should check errorMsg or
        ' StatusMessage.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: No QuickBooks connection was found")
                Return New List(Of SalesTaxCode)
            End If
            salesTaxCodeList = New List(Of SalesTaxCode)
            Dim temp_salesTaxCodeList As New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesTaxCodeQueryRq", "", "", "")
                ' The qbActiveStatus enum value is turned into its qbXML tag text through gEnum.
                ' With the default value All, the query asks for both active and inactive codes.
                .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus))
                .EndAggregate("SalesTaxCodeQueryRq")
            End With
            gResponse = gXmlBuilder.NewSendRequest
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesTaxCode)
            End If
            ' GetAttributes(TableNameQB) runs before the status check below, which reads the
            ' global gStatusCode and not any value this method sets itself.
            GetAttributes(TableNameQB)
            ' Only status "0" copies the global status into the public StatusCode, StatusSeverity
            ' and StatusMessage. A failed query leaves those properties at the values from the
            ' previous successful call.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The walk is called with no response text, so it parses the global gResponse. It
                ' looks for SalesTaxCodeQueryRs because neither the add flag nor the mod flag is
                ' set.
                WalkSalesTaxCodeQueryRs(salesTaxCodeList, , , )
                ' The field instance itself is returned. A later Get call points the field at a
                ' new list, so a list the caller already holds is not cleared, but the caller and
                ' the field share one object until then.
                Return salesTaxCodeList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesTaxCode)
            End If

        Catch ex As Exception
            errorMsg = "SalesTaxCode table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesTaxCode table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesTaxCode)
        End Try

    End Function
    ''' <summary>
    ''' If this method returns an empty list, then there is an issue with the operation.
    ''' </summary>
    ''' <param name="ListID">Required string parameter. This parameter is a string that allows filtering on ListID</param>
    ''' <param name="ListIDs">Optional List Of String parameter. This parameter is a list of string that allows filtering on ListIDs</param>
    ''' <param name="errorMsg">The error message sent by QuickBooks in case of a failure</param>
    ''' <returns>List of SalesTaxCode. Check StatusMessage and/or the error parameter for more information in case of a failure</returns>
    ''' 
    Public Function GetSalesTaxCodesByListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByRef errorMsg As String = "") As List(Of SalesTaxCode)
        ' Sends a single query holding one ListID element per requested ID, so many IDs can be
        ' fetched in one round trip.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: No QuickBooks connection was found")
                Return New List(Of SalesTaxCode)
            End If
            salesTaxCodeList = New List(Of SalesTaxCode)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            Dim temp_salesTaxCodeList As New List(Of String)
            ' The caller's list is copied before the single ListID is appended, so the list passed
            ' in is not changed. The copy keeps the caller's order, and the single ListID goes
            ' last.
            If IsNothing(ListIDs) = False Then temp_salesTaxCodeList = New List(Of String)(ListIDs)
            ' Only Nothing is skipped here. An empty string is not Nothing, so it is still added
            ' and sent as an empty ListID element.
            If IsNothing(ListID) = False Then temp_salesTaxCodeList.Add(ListID)
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesTaxCodeQueryRq", "", "", "")
                ' When both arguments are Nothing the loop writes no ListID element at all, and
                ' the request goes out with no ListID filter.
                For Each element In temp_salesTaxCodeList
                    .CreateElement("ListID", element)
                Next
                .EndAggregate("SalesTaxCodeQueryRq")
            End With
            gResponse = gXmlBuilder.NewSendRequest
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesTaxCode)
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' After a successful status, parsing and returning work exactly as in
                ' GetAllSalesTaxCodes.
                WalkSalesTaxCodeQueryRs(salesTaxCodeList, , , )
                Return salesTaxCodeList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesTaxCode)
            End If
        Catch ex As Exception
            errorMsg = "SalesTaxCode table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesTaxCode table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesTaxCode)
        End Try
    End Function
    ''' <summary>
    ''' If this method returns an empty list, then there is an issue with the operation.
    ''' </summary>
    ''' <param name="FullName">Required string parameter. This parameter is a string that allows filtering on FullName</param>
    ''' <param name="FullNames">Optional List Of String parameter. This parameter is a list of string that allows filtering on FullNames</param>
    ''' <param name="errorMsg">The error message sent by QuickBooks in case of a failure</param>
    ''' <returns>List of SalesTaxCode. Check StatusMessage and/or the error parameter for more information in case of a failure</returns>
    ''' 
    Public Function GetSalesTaxCodesByFullNames(ByVal FullName As String, Optional ByVal FullNames As List(Of String) = Nothing, Optional ByRef errorMsg As String = "") As List(Of SalesTaxCode)
        ' Builds its filter list the same way as GetSalesTaxCodesByListIDs, except that each entry
        ' is written as a FullName element.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: No QuickBooks connection was found")
                Return New List(Of SalesTaxCode)
            End If
            salesTaxCodeList = New List(Of SalesTaxCode)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            Dim temp_salesTaxCodeList As New List(Of String)
            ' The FullNames list is copied so that appending FullName below never changes the
            ' caller's list. FullName goes last, after the list entries.
            If IsNothing(FullNames) = False Then temp_salesTaxCodeList = New List(Of String)(FullNames)
            If IsNothing(FullName) = False Then temp_salesTaxCodeList.Add(FullName)
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesTaxCodeQueryRq", "", "", "")
                ' Every name becomes its own FullName element inside the one query request, and
                ' the order of the elements follows the combined list.
                For Each element In temp_salesTaxCodeList
                    .CreateElement("FullName", element)
                Next
                .EndAggregate("SalesTaxCodeQueryRq")
            End With
            gResponse = gXmlBuilder.NewSendRequest
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesTaxCode)
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkSalesTaxCodeQueryRs(salesTaxCodeList, , , )
                Return salesTaxCodeList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesTaxCode)
            End If
        Catch ex As Exception
            errorMsg = "SalesTaxCode table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesTaxCode table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesTaxCode)
        End Try
    End Function
    ''' <summary>
    ''' If this method returns an empty list, then there is an issue with the operation.
    ''' </summary>
    ''' <param name="FromModifiedDate">Required DateTime parameter. This parameter is the Lower Boundary of the Date Modified</param>
    ''' <param name="ToModifiedDate">Required DateTime parameter. This parameter is the Upper Boundary of the Date Modified</param>
    ''' <param name="errorMsg">The error message sent by QuickBooks in case of a failure</param>
    ''' <returns>List of SalesTaxCode. Check StatusMessage and/or the error parameter for more information in case of a failure</returns>
    ''' 
    Public Function GetSalesTaxCodesByDateRange(ByVal FromModifiedDate As DateTime, ByVal ToModifiedDate As DateTime, Optional ByRef errorMsg As String = "") As List(Of SalesTaxCode)
        ' Asks for codes whose modified time falls between the two dates, after checking locally
        ' that the range is in the right order.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: No QuickBooks connection was found")
                Return New List(Of SalesTaxCode)
            End If
            ' The range must be strictly increasing, so equal dates are rejected before anything
            ' is sent. For example, From and To both set to the same instant give an empty list
            ' and this error message.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate")
                Return New List(Of SalesTaxCode)
            End If
            salesTaxCodeList = New List(Of SalesTaxCode)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesTaxCodeQueryRq", "", "", "")
                ' Each date is first turned into text with ToString, which follows the current
                ' culture, and then reformatted by the builder's QBFormatDate before it is
                ' written.
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                .EndAggregate("SalesTaxCodeQueryRq")
            End With
            gResponse = gXmlBuilder.NewSendRequest
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesTaxCode)
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkSalesTaxCodeQueryRs(salesTaxCodeList, , , )
                Return salesTaxCodeList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesTaxCode)
            End If
        Catch ex As Exception
            errorMsg = "SalesTaxCode table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesTaxCode table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesTaxCode)
        End Try
    End Function
    ''' <summary>
    ''' If this method returns an empty list, then there is an issue with the operation.
    ''' </summary>
    ''' <param name="Name">Required string parameter. This parameter is a string of the full/partial Name in relation to the MatchCriterion parameter</param>
    ''' <param name="MatchCriterion">Required MatchCriterion enumeration value. Options: .Begin, .Contains, .EndsWith, .All</param>
    ''' <param name="errorMsg">The error message sent by QuickBooks in case of a failure</param>
    ''' <returns>List of SalesTaxCode. Check StatusMessage and/or the error parameter for more information in case of a failure</returns>
    ''' 
    Public Function GetSalesTaxCodeByName(ByVal Name As String, ByVal MatchCriterion As qbMatchCriterion, Optional ByRef errorMsg As String = "") As List(Of SalesTaxCode)
        ' Sends one NameFilter in which MatchCriterion decides how Name is compared, for example
        ' as a prefix or as a contained substring.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: No QuickBooks connection was found")
                Return New List(Of SalesTaxCode)
            End If
            salesTaxCodeList = New List(Of SalesTaxCode)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesTaxCodeQueryRq", "", "", "")
                ' NameFilter is opened inside SalesTaxCodeQueryRq and must be closed before the
                ' outer aggregate, which is why the EndAggregate calls below run innermost first.
                .OpenAggregateOnly("NameFilter", "", "", "")
                ' The enum value is mapped to its qbXML tag text through gEnum, in the same way as
                ' ActiveStatus in GetAllSalesTaxCodes.
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(EnumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                .CreateElement("Name", Name)
                .EndAggregate("NameFilter")
                .EndAggregate("SalesTaxCodeQueryRq")
            End With
            gResponse = gXmlBuilder.NewSendRequest
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesTaxCode)
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkSalesTaxCodeQueryRs(salesTaxCodeList, , , )
                Return salesTaxCodeList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesTaxCode)
            End If
        Catch ex As Exception
            errorMsg = "SalesTaxCode table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesTaxCode table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesTaxCode)
        End Try
    End Function
    ''' <summary>
    ''' If this method returns an empty list, then there is an issue with the operation.
    ''' </summary>
    ''' <param name="FromName">Required string parameter. This is the Lower Boundary of the Name</param>
    ''' <param name="ToName">Required string parameter. This is the Upper Boundary of the Name</param>
    ''' <param name="errorMsg">The error message sent by QuickBooks in case of a failure</param>
    ''' <returns>List of SalesTaxCode. Check StatusMessage and/or the error parameter for more information in case of a failure</returns>
    ''' 
    Public Function GetSalesTaxCodeByNameRange(ByVal FromName As String, ByVal ToName As String, Optional ByRef errorMsg As String = "") As List(Of SalesTaxCode)
        ' Sends a NameRangeFilter in which either bound may be left out.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: No QuickBooks connection was found")
                Return New List(Of SalesTaxCode)
            End If
            salesTaxCodeList = New List(Of SalesTaxCode)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("SalesTaxCodeQueryRq", "", "", "")
                .OpenAggregateOnly("NameRangeFilter", "", "", "")
                ' An empty bound writes no element, so that end of the range is left open. When
                ' both are empty, the request holds an empty NameRangeFilter aggregate.
                If FromName <> "" Then .CreateElement("FromName", FromName)
                If ToName <> "" Then .CreateElement("ToName", ToName)
                .EndAggregate("NameRangeFilter")
                .EndAggregate("SalesTaxCodeQueryRq")
            End With
            gResponse = gXmlBuilder.NewSendRequest
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesTaxCode)
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkSalesTaxCodeQueryRs(salesTaxCodeList, , , )
                Return salesTaxCodeList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of SalesTaxCode)
            End If
        Catch ex As Exception
            errorMsg = "SalesTaxCode table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesTaxCode table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesTaxCode)
        End Try
    End Function
#End Region
#Region "Update QuickBooks"
    ''' <summary>
    ''' If this method returns an empty list, then there is an issue with the operation.
    ''' </summary>
    ''' <param name="_SalesTaxCode">A SalesTaxCode class object filled by the calling app that contains the data to update on QuickBooks. Only recommended if a single SalesTaxCode object needs to be added or update</param>
    ''' <param name="_SalesTaxCodeList">A List of SalesTaxCode class object filled by the calling app that contains the data to update on QuickBooks.</param>
    ''' <returns>List of SalesTaxCode. Check StatusMessage and/or the error parameter for more information in case of a failure</returns>
    ''' 
    Public Function UpdateQuickBooks(ByVal _SalesTaxCode As SalesTaxCode, Optional ByVal _SalesTaxCodeList As List(Of SalesTaxCode) = Nothing) As List(Of SalesTaxCode)
        ' Runs each caller-supplied record through the operation named in its Operation field.
        ' Records that come back from add or update are collected into the returned list. Deletes
        ' add nothing to the returned list, and a record that fails is written to errorList and
        ' skipped, so the returned list can be shorter than the input.
        Try
            If gConnected = False Then
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: No QuickBooks connection was found")
                Return New List(Of SalesTaxCode)
            End If
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesTaxCode)
            End If
            Dim tempSalesTaxCodeList As New List(Of SalesTaxCode)
            ' RequestID goes up by one on every path through the loop, including errors and
            ' deletes, so the nth record in the combined list is always sent with request ID n.
            Dim RequestID As Integer = 1
            Dim temp_SalesTaxCodeList As New List(Of SalesTaxCode)
            ' The caller's list is copied first and the single record is appended last, so
            ' _SalesTaxCode is processed after every entry of _SalesTaxCodeList.
            If IsNothing(_SalesTaxCodeList) = False Then temp_SalesTaxCodeList = New List(Of SalesTaxCode)(_SalesTaxCodeList)
            If IsNothing(_SalesTaxCode) = False Then temp_SalesTaxCodeList.Add(_SalesTaxCode)
            For Each _tempSalesTaxCode In temp_SalesTaxCodeList
                Try
                    ' These globals are cleared for each record, so the checks below see only what
                    ' this record's request left and not the previous record's reply or error.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    ' UserData is kept in a global so it can be attached to the record parsed from
                    ' QuickBooks' reply, since the reply itself does not carry it.
                    gUserData = _tempSalesTaxCode.UserData
                    ' A cancel inside the loop returns an empty list and drops records that were
                    ' already processed, even though their changes have already reached
                    ' QuickBooks.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return New List(Of SalesTaxCode)
                    End If
                    ' Operation is lowercased before every comparison, so "Delete", "ADD" and
                    ' "update" all match. A delete skips the reply check and the walk below.
                    If LCase(_tempSalesTaxCode.Operation) = "delete" Then
                        DeleteListRecordFromQB(_tempSalesTaxCode.ListID, TableNameQB)
                        RequestID = RequestID + 1
                        Continue For
                    End If

                    ' At most one of these two calls runs. Any other Operation value runs neither,
                    ' so gResponse stays empty and the check below records an error for that
                    ' ListID.
                    If LCase(_tempSalesTaxCode.Operation) = "add" Then AddSetRecords(_tempSalesTaxCode, RequestID)
                    If LCase(_tempSalesTaxCode.Operation) = "update" Then UpdateRecords(_tempSalesTaxCode, RequestID)
                    ' A record counts as failed if there is no reply, if the builder or validation
                    ' left text in gResponseQBError, or if the status code is not "0".
                    If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                        NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, _tempSalesTaxCode.ListID, errorList)
                        RequestID = RequestID + 1
                        Continue For
                    End If
                    ' The walk reads the add or mod response section depending on the operation.
                    ' It is passed gResponse explicitly, not left to its default.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        ' The walk reads the add or modify response and appends to tempSalesTaxCodeList.
                        ' The next line assumes it appended one record. With none appended, the
                        ' index is -1 and the inner Catch records the error for this ListID.
                        WalkSalesTaxCodeQueryRs(tempSalesTaxCodeList, gResponse, LCase(_tempSalesTaxCode.Operation) = "add", LCase(_tempSalesTaxCode.Operation) = "update")
                        tempSalesTaxCodeList(tempSalesTaxCodeList.Count - 1).UserData = gUserData
                    End If
                    RequestID = RequestID + 1
                Catch t_ex As Exception
                    ' An exception for one record is recorded under that record's ListID, and the
                    ' loop goes on with the next record.
                    NewError(TableNameQB, "UpdateQuickBooks", t_ex.Message, _tempSalesTaxCode.ListID, errorList)
                    RequestID = RequestID + 1
                End Try

            Next
            ' Holds only the records that QuickBooks echoed back after a successful add or update,
            ' in the order they were processed.
            Return tempSalesTaxCodeList
        Catch ex As Exception
            ' This outer catch covers failures outside the per-record handling. Its NewError call
            ' leaves out the ListID, since no single record is involved.
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, , errorList)
            RaiseEvent ErrorEvent("SalesTaxCode table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesTaxCode)
        End Try
    End Function
    ''' <summary>
    ''' Validates one record, builds an add request from a header, the record's body and a footer,
    ''' sends it, and copies the reply status into the public status properties. It reports failure
    ''' through globals and errorList only, and UpdateQuickBooks reads those globals afterwards.
    ''' </summary>
    Private Sub AddSetRecords(_tempSalesTaxCode As SalesTaxCode, _requestID As Integer)
        Try
            Dim ErrorQB As String = ""
            ' An empty string means the record passed validation. Any other text is the reason it
            ' failed, and it is logged without sending anything.
            ErrorQB = _tempSalesTaxCode.CheckBeforeSend_AddRq()
            If ErrorQB = "" Then
                ' The header, body and footer steps must run in this order, because together they
                ' build the request that gXmlBuilder.NewSendRequest sends next.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                Dim builder As String = _tempSalesTaxCode.BuildXml_AddRq()
                ' A non-empty return from BuildXml_AddRq is treated as error text. It is stored in
                ' gResponseQBError and the footer is never written, so UpdateQuickBooks sees the
                ' error and records it.
                If builder <> "" Then
                    gResponseQBError = builder
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest
                ' GetAttributesFromAddRs reads the add-response status into the globals, and these
                ' lines then copy it to the public properties so a caller can inspect the result
                ' of the last add.
                GetAttributesFromAddRs(TableNameQB)
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                ' A record that fails validation is logged to errorList here, but gResponse stays
                ' empty, so UpdateQuickBooks also logs a second entry for the same ListID.
                NewError(TableNameQB, "AddRecords", ErrorQB, _tempSalesTaxCode.ListID, errorList)
            End If
        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempSalesTaxCode.ListID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a modify request and resends it for as long as QuickBooks answers with status code
    ''' 3200. Before each resend it copies the EditSequence from the reply into the record, so the
    ''' next request carries the value QuickBooks returned.
    ''' </summary>
    Private Sub UpdateRecords(_tempSalesTaxCode As SalesTaxCode, _requestID As Integer)
        Try
            Dim ErrorQB As String = ""
            Dim errorEditSequence As String = ""
            ' CheckBeforeSend_ModRq returns an empty string when the record may be sent. Any other
            ' text is logged as the error, and nothing is sent.
            errorEditSequence = _tempSalesTaxCode.CheckBeforeSend_ModRq()
            If errorEditSequence = "" Then
                ' Each pass rebuilds the whole request from the record, so the EditSequence picked
                ' up on the previous pass is what goes into the resent request.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    Dim builder As String = _tempSalesTaxCode.BuildXml_ModRq()
                    If builder <> "" Then
                        gResponseQBError = builder
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs(TableNameQB)
                    ' For 3200 the reply is parsed as a mod response into a scratch list, and its
                    ' first record's EditSequence replaces the record's own. If that reply holds
                    ' no record, First throws and the Catch logs the error for this ListID.
                    If gStatusCode = "3200" Then
                        Dim salesTaxCodeListTemp As New List(Of SalesTaxCode)
                        WalkSalesTaxCodeQueryRs(salesTaxCodeListTemp, gResponse, , True)
                        _tempSalesTaxCode.EditSequence = salesTaxCodeListTemp.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop
                ' The status is copied only after the loop ends, so the public properties describe
                ' the final attempt and not an earlier 3200 reply.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "UpdateRecords", errorEditSequence, _tempSalesTaxCode.ListID, errorList)
            End If
        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempSalesTaxCode.ListID, errorList)
        End Try
    End Sub
    ''' <summary>
    ''' If this method return False, then there is an issue with the operation. Error message is stored in the errorMsg parameter
    ''' </summary>
    ''' <param name="ListID">Required string parameter. This is the QuickBooks ListID that will be delete from the QuickBooks software</param>
    ''' <param name="errorMsg">The error message sent by QuickBooks in case of a failure</param>
    ''' <returns>True if the record was deleted. Check StatusMessage and/or the error parameter for more information in case of a failure</returns>
    ''' 
    Public Function DeleteSalesTaxCodeFromQuickBooksByListID(ByVal ListID As String, Optional ByRef errorMsg As String = "") As Boolean
        ' Returns True only when no transport error, no QuickBooks error text and a status code of
        ' "0" are all found after the delete request. The three are checked in that order, and the
        ' first one that fails decides the error message.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: No QuickBooks connection was found")
                Return False
            End If
            ' gError is cleared first so that an error left by an earlier call is not mistaken for
            ' a failure of this delete.
            gError = ""
            DeleteListRecordFromQB(ListID, TableNameQB)
            If gError <> "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
            ' gResponseQBError is checked separately because it can hold QuickBooks' error text
            ' when gError is empty.
            If gResponseQBError <> "" Then
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
            ' A "0" status is the only success. Any other code returns False with a message built
            ' from gError and gStatusMessage.
            If gStatusCode = "0" Then
                RaiseEvent StatusEvent("Record deleted.ListID: " & ListID)
                Return True
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("SalesTaxCode table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
        Catch ex As Exception
            errorMsg = "SalesTaxCode table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesTaxCode table. ErrorExceptionMessage: " & ex.Message)
            Return False
        End Try
    End Function
#End Region
#Region "Populate/Refresh Database"
    ''' <summary>
    ''' This method will be queries all the records from QuickBooks, and insert those records at the DB level
    ''' </summary>
    ''' <returns>True if it successfully populated the records into the database. If false, check the errors/logs and the cancel parameter</returns>
    Public Function Populate() As Boolean
        ' Downloads every SalesTaxCode from QuickBooks and writes them all to the database. With
        ' gAppendData set to "del" the table is rebuilt or emptied first. Each return of False has
        ' a logged reason, and cancellation returns False without logging.
        Try
            glog.LogEntry(gInfo, "Populating SalesTaxCode Table.", gMyName)
            RaiseEvent StatusEvent("Populating SalesTaxCode Table.")
            ' Counters and the record list are reset so that progress events and the writers start
            ' from zero for this run.
            gRecordSent = 0
            salesTaxCodeList = New List(Of SalesTaxCode)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The record count is read first, so that an empty QuickBooks table skips the full
            ' query and goes straight to the message handling at the end.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.SalesTaxCode)
            ' gRetCount is compared as text, so only the exact string "0" skips the download. Any
            ' other value, including an empty string, goes on to the full query.
            If gRetCount <> "0" Then
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' SendRequestToQB builds and sends the full query for this table and leaves the
                ' reply in gResponse, which the checks below read.
                SendRequestToQB(TableNameQB, qbTableName.SalesTaxCode)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "SalesTaxCode: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' A non-"0" status skips the database write and falls through to the message check
                ' after this block, which decides whether it is logged as a warning or as an
                ' error.
                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    ' TracePopulateSave runs before the reply is parsed and written, while
                    ' gResponse still holds the raw query reply.
                    TracePopulateSave(TableNameQB)
                    ' The walk parses the global gResponse as a query response and fills
                    ' salesTaxCodeList, which is the list every database writer iterates over.
                    WalkSalesTaxCodeQueryRs(salesTaxCodeList, )
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' gtotalRecord becomes the denominator of the RecordEvent progress that the
                    ' writers raise, for example 3 of 40.
                    gtotalRecord = salesTaxCodeList.Count
                    gRecordSent = 0
                    ' The connection is opened before the table reset, so a failure leaves the
                    ' table as it was.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating SalesTaxCode Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' AppendStartQuery and AppendEndQuery bracket the writes. A cancel during
                    ' SendResponseToDatabase returns before AppendEndQuery runs.
                    AppendStartQuery(TableNameDB)
                    ' "del" together with gCreateTablesFromScratch drops and recreates the table
                    ' through gDatabaseDLL. "del" alone deletes the rows through
                    ' DeleteRecordFromDB. Any other gAppendData value keeps the existing rows.
                    If gAppendData = "del" And gCreateTablesFromScratch = True Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' The writer is chosen by database type. Whether a row is updated or inserted
                    ' depends on the gSupportUserDataField and gAppendData test inside each
                    ' writer, because mRefreshing is False here.
                    SendResponseToDatabase()
                    ' The writers stop on gCancel without raising an error, so the flag has to be
                    ' checked again here.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            ' This exact message is logged only as a warning, because the table may simply be
            ' empty. Any other message, including one from a failed status above, is logged as an
            ' error, and both paths return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "SalesTaxCode is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating SalesTaxCode Table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating SalesTaxCode Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating SalesTaxCode Table. ", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' This method will refresh the database with only records changes since the last time the last Populate/Refresh was ran.
    ''' Please make sure you have a valid database connection
    ''' </summary>
    ''' <returns>True if it successfully refresh the database. If false, check the errors/logs and the cancel parameter</returns>
    Public Function RefreshFromQB() As Boolean
        ' Brings the database up to date with QuickBooks changes. It first removes rows for list
        ' records that QuickBooks reports as deleted, then writes only the changed records, and
        ' uses mRefreshing so that existing rows are updated rather than inserted again. This
        ' method itself never calls OpenDatabaseConnection.
        Try
            glog.LogEntry(gInfo, "Refreshing SalesTaxCode Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing SalesTaxCode Table.")
            gRecordSent = 0
            salesTaxCodeList = New List(Of SalesTaxCode)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The same count request as in Populate. An empty QuickBooks table skips both the
            ' deleted-list pass and the changed-records query.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.SalesTaxCode)
            If gRetCount <> "0" Then
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Deleted records are handled before the changed-records query, and errors there
                ' are logged inside HandlesDeletedListFromQB without stopping the refresh.
                HandlesDeletedListFromQB()
                ' SendRequestToQB_RefreshOperation sends the query for changed records only and
                ' leaves the reply in gResponse.
                SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.SalesTaxCode)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "SalesTaxCode: " & gStatusMessage, gMyName)
                    Return False
                End If

                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    ' TraceRefreshSave runs before the reply is parsed, while gResponse still
                    ' holds the raw query reply.
                    TraceRefreshSave(TableNameQB)
                    WalkSalesTaxCodeQueryRs(salesTaxCodeList, )
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    gtotalRecord = salesTaxCodeList.Count
                    gRecordSent = 0
                    ' Setting mRefreshing makes every writer run its ListID lookup, so a changed
                    ' record updates its existing row even when gAppendData would otherwise skip
                    ' the lookup. SendResponseToDatabase catches its own exceptions, so the reset
                    ' on the next lines always runs.
                    mRefreshing = True
                    SendResponseToDatabase()
                    mRefreshing = False
                    If gCancel Then
                        Return False
                    End If
                    Return True
                End If
            End If

            ' Both the plain message and the one prefixed with the table name mean that nothing
            ' matched, and both are logged as information. Each still returns False, so False here
            ' does not always mean an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "SalesTaxCode table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            ElseIf gStatusMessage = "SalesTaxCode table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing SalesTaxCode table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing SalesTaxCode table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Asks QuickBooks for the deleted SalesTaxCode list records and deletes the matching rows from
    ''' the database table by ListID. Any exception is logged and recorded, and is not passed on to
    ''' RefreshFromQB.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            ' The deleted-list query reply is read through its own attribute reader and walker,
            ' and the ListIDs end up in the global gListDeletedRetList.
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.SalesTaxCode)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                Dim _errorMsg As Boolean = False
                ' _errorMsg is not reset inside the loop, so once it comes back True every later
                ' item is also logged unless DeleteListRecordFromDB sets it back to False.
                For Each item In gListDeletedRetList
                    DeleteListRecordFromDB(TableNameDB, item.ListID, _errorMsg)
                    ' When DeleteListRecordFromDB reports True, the deleted item's data is written
                    ' to the log under the "ListDeleted" source.
                    If _errorMsg = True Then
                        glog.LogEntry(gInfo, item.PrintData(), "ListDeleted")
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB SalesTaxCode table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' This method send the requests from the DB to QB. Validates if the data from the DB is available to send to QB, then it send the requests to QB and send back the response to the DB. 
    ''' </summary>
    ''' <returns>True if it successfully updated the records into the database and QuickBooks. If false, check the errors/logs and the cancel parameter</returns>
    Public Function UpdateQB() As Boolean
        ' Loads the database rows flagged for update, add and delete into salesTaxCodeListToUpd
        ' and runs each one against QuickBooks. The request and reply of each record are collected
        ' into the global XML lists. It returns True whenever the loop finishes, even if single
        ' records failed, because each failure is only logged and recorded.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. SalesTaxCode table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. SalesTaxCode table.")
            gRecordSent = 0
            Dim RequestID As Integer = 1
            ' New request and response lists are started for each run. Each entry pairs a ListID
            ' with the XML sent or received for that record.
            gResponseXmlList = New List(Of System.Tuple(Of String, String))
            gRequestXmlList = New List(Of System.Tuple(Of String, String))
            salesTaxCodeListToUpd = New List(Of SalesTaxCode)

            ' Rows are queued updates first, then adds, then deletes, so QuickBooks sees the
            ' operations in that order. Each reader is closed before the next one is opened into
            ' the same dataReaderObject.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim temp As New SalesTaxCode
                    temp.SetDataFromDB(dataReaderObject)
                    salesTaxCodeListToUpd.Add(temp)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim temp As New SalesTaxCode
                    temp.SetDataFromDB(dataReaderObject)
                    salesTaxCodeListToUpd.Add(temp)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim temp As New SalesTaxCode
                    temp.SetDataFromDB(dataReaderObject)
                    salesTaxCodeListToUpd.Add(temp)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The expected totals come from the table entry named by gCurrentTableNameDB, not from
            ' TableNameDB, and become the denominators of the add, update and delete RecordEvent
            ' progress.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            ' Operation is compared exactly as stored here, without lowercasing, so only the
            ' lowercase values "delete", "add" and "update" run.
            For Each _tempSalesTaxCode In salesTaxCodeListToUpd
                Try
                    ' gIDKEYUpdating holds the ListID being processed so the helper methods can
                    ' tag their NewError entries with it.
                    gIDKEYUpdating = _tempSalesTaxCode.ListID
                    gUserData = _tempSalesTaxCode.UserData
                    If _tempSalesTaxCode.Operation = "delete" Then DeleteRecords(_tempSalesTaxCode)
                    If _tempSalesTaxCode.Operation = "add" Then AddRecords(_tempSalesTaxCode, RequestID)
                    If _tempSalesTaxCode.Operation = "update" Then ModRecords(_tempSalesTaxCode, RequestID)
                    RequestID = RequestID + 1
                Catch ex As Exception
                    RequestID = RequestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks SalesTaxCode table. ListID:" & _tempSalesTaxCode.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancellation is checked after each record, and a cancel returns False before
                ' TraceUpdateSave, so that run's XML lists are not saved.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks SalesTaxCode table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes one record from QuickBooks by ListID and records the request and reply. On success
    ''' it raises progress and, when gRefreshDatabase is True, deletes the database row. On failure
    ''' it flags the database row through SetOperationFieldListID.
    ''' </summary>
    Private Overloads Sub DeleteRecords(_tempSalesTaxCode As SalesTaxCode)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' The request and reply are stored after the call, whatever the result, so failed
            ' deletes also keep their XML for tracing.
            DeleteListRecordFromQB(_tempSalesTaxCode.ListID, TableNameQB)
            ' The request text is read back from gXmlBuilder after the delete call, so it shows
            ' whatever that call left in the shared builder.
            gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gResponse & gResponseQBError))
            ' Only status "0" counts as a successful delete. For example, the third successful
            ' delete out of five expected raises RecordEvent(3, 5).
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempSalesTaxCode.ListID, gMyName)
                If gRefreshDatabase = True Then
                    DeleteListRecordFromDB(TableNameDB, _tempSalesTaxCode.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempSalesTaxCode.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: SalesTaxCode. Record: " & _tempSalesTaxCode.ListID & ". " & gStatusMessage, gMyName)
                ' On failure the database row is flagged through SetOperationFieldListID instead
                ' of being removed.
                SetOperationFieldListID(TableNameDB, _tempSalesTaxCode.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. SalesTaxCode table. ListID:" & _tempSalesTaxCode.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)

        End Try
    End Sub
    ''' <summary>
    ''' Validates one database record, sends it to QuickBooks as an add, and records the request and
    ''' reply. When gRefreshDatabase is True it replaces the database row with the record QuickBooks
    ''' returned. gOperationResult ends as QuickBooks' error text, the reply severity, or "Added".
    ''' </summary>
    Private Overloads Sub AddRecords(_tempSalesTaxCode As SalesTaxCode, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim ErrorQB As String = ""
            ' An empty string means the record is valid. Any other text is the reason it failed,
            ' which the Else branch logs and records without sending anything.
            ErrorQB = _tempSalesTaxCode.CheckBeforeSend_AddRq()
            If ErrorQB = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' When the body builder returns error text, the method exits here without adding
                ' request or reply entries, log lines or NewError records for this row.
                If _tempSalesTaxCode.BuildXml_AddRq() <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)
                ' QuickBooks' error text takes priority. Without it, the reply's severity becomes
                ' the operation result.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' Entries are keyed by the local ListID from the database row, not by the ListID
                ' that QuickBooks assigns on add.
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gResponse & gResponseQBError))
                ' A non-empty reply whose severity is not "Error" counts as added, so a reply with
                ' a warning severity is still treated as success.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase = True Then
                        ' The row is looked up by the local ListID that the record had before
                        ' sending. It is deleted so that the row QuickBooks returns, with its new
                        ' ListID, can be written in its place.
                        DeleteListRecordFromDB(TableNameDB, _tempSalesTaxCode.ListID)
                        ' salesTaxCodeList is replaced with a list that holds only the returned
                        ' record, because SendResponseToDatabase writes every entry of that field.
                        salesTaxCodeList = New List(Of SalesTaxCode)
                        WalkSalesTaxCodeQueryRs(salesTaxCodeList, gResponse, True)
                        salesTaxCodeList.First.UserData = gUserData
                        ' mRefreshing is False here, so whether the writer looks up the ListID
                        ' first still depends on gSupportUserDataField and gAppendData. The old
                        ' row was deleted just above, so the record either way ends up as a new
                        ' row.
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        ' gOperationResult is set to "Added" before this call, and the row is
                        ' found by the new ListID that QuickBooks returned.
                        SetOperationFieldListID(TableNameDB, salesTaxCodeList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    ' On a failed add the error is recorded under gIDKEYUpdating, and the database
                    ' row is flagged by its original ListID.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: SalesTaxCode. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(TableNameDB, _tempSalesTaxCode.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' On a validation failure nothing is sent, so the request entry is empty and the
                ' response entry holds the validation message.
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, ""))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, ErrorQB))
                glog.LogEntry(gError, "SalesTaxCode table. ListID: " & _tempSalesTaxCode.ListID & ". Error . " & ErrorQB, gMyName)
                NewError(TableNameQB, "AddRecords", ErrorQB, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. SalesTaxCode table. ListID:" & _tempSalesTaxCode.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Validates one database record and sends a modify request, resending with a fresh
    ''' EditSequence while the reply status is 3200. It then records the request and reply. On
    ''' success with gRefreshDatabase set to True, it writes the returned record back over the
    ''' existing row.
    ''' </summary>
    Private Overloads Sub ModRecords(_tempSalesTaxCode As SalesTaxCode, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim ErrorQB As String = ""
            Dim errorEditSequence As String = ""
            ' CheckBeforeSend_ModRq returns an empty string when the record may be sent. Any other
            ' text makes the Else branch log it and add an empty request entry.
            errorEditSequence = _tempSalesTaxCode.CheckBeforeSend_ModRq()
            If errorEditSequence = "" Then
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' An error from the body builder ends the method with nothing sent and nothing
                    ' recorded for this row. This is the same behavior as AddRecords.
                    If _tempSalesTaxCode.BuildXml_ModRq() <> "" Then
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs(TableNameQB)
                    ' The code treats status 3200 as a reply that carries a newer EditSequence. It
                    ' takes that value from the mod response and loops to rebuild and resend the
                    ' request.
                    If gStatusCode = "3200" Then
                        Dim salesTaxCodeListTemp As New List(Of SalesTaxCode)
                        WalkSalesTaxCodeQueryRs(salesTaxCodeListTemp, gResponse, , True)
                        _tempSalesTaxCode.EditSequence = salesTaxCodeListTemp.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop
                ' Once the loop ends, the result reflects the final attempt. QuickBooks' error
                ' text wins over the severity.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, gResponse & gResponseQBError))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' "Updated" is set right after counting the success, whether or not the
                    ' database is refreshed afterwards.
                    gOperationResult = "Updated"
                    If gRefreshDatabase = True Then
                        ' The shared list is reduced to just the returned record, so
                        ' SendResponseToDatabase writes only this one row.
                        salesTaxCodeList = New List(Of SalesTaxCode)
                        WalkSalesTaxCodeQueryRs(salesTaxCodeList, gResponse, , True)
                        salesTaxCodeList.First.UserData = gUserData
                        ' The row exists already, so the writers must look it up and update it.
                        mRefreshing = True
                        SendResponseToDatabase()
                        mRefreshing = False
                        SetOperationFieldListID(TableNameDB, salesTaxCodeList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    ' A failed modify is recorded under gIDKEYUpdating and flags the database row
                    ' through SetOperationFieldListID.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: SalesTaxCode. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(TableNameDB, _tempSalesTaxCode.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' As in AddRecords, a validation failure stores an empty request entry and uses
                ' the validation message as the reply.
                gRequestXmlList.Add(System.Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, ""))
                gResponseXmlList.Add(System.Tuple.Create(Of String, String)(_tempSalesTaxCode.ListID, errorEditSequence))
                glog.LogEntry(gError, "SalesTaxCode table. ListID: " & _tempSalesTaxCode.ListID & ". Error . " & errorEditSequence, gMyName)
                NewError(TableNameQB, "ModRecords", errorEditSequence, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. SalesTaxCode table. ListID:" & _tempSalesTaxCode.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Sends every record in salesTaxCodeList to the writer for the configured database type. All
    ''' the writers read that field, so it must be filled before this is called.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            ' Azure shares the SQL Server writer. Any other DbType writes nothing and
            ' raises no error.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.ACCESS
                    AccessPopulate()
                Case DatabaseType.SQLSERVER
                    SQLServerPopulate()
                Case DatabaseType.Azure
                    SQLServerPopulate()
                Case DatabaseType.MYSQL
                    MySQLServerPopulate()
                Case DatabaseType.ORACLE
                    OraclePopulate()
            End Select
        Catch ex As Exception
            ' Errors here are logged and recorded with an empty ListID and a Nothing list, so they
            ' never reach errorList or a caller.
            glog.LogEntry(gError, "Error Sending SalesTaxCode Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Writes each record in salesTaxCodeList to an Access table through OleDb. A record whose
    ''' ListID already has a row is updated with an UPDATE, and any other record is added with an
    ''' INSERT. An exception in one record is logged together with the SQL text, and the loop goes
    ''' on to the next record.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim sql As String = ""
        Dim updateStr As String = ""
        Dim insertFields As String = ""
        Dim insertValues As String = ""
        ' count is an Object because ExecuteScalar returns one, and the later "count > 0" is
        ' compared late-bound. It is declared outside the loop, so a value from one record stays
        ' in place whenever the lookup is skipped.
        Dim count As Object = 0

        For Each element In salesTaxCodeList
            Try
                ' A cancel raises CancelEvent and leaves the remaining records unwritten. The
                ' callers check gCancel afterwards to see that the write stopped early.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                Else
                    ' gRecordSent keeps counting from its value before this call, so it only
                    ' matches gtotalRecord when the caller reset it first, as Populate and
                    ' RefreshFromQB do.
                    gRecordSent = gRecordSent + 1
                    updateStr = ""
                    RaiseEvent StatusEvent("Sending to database: SalesTaxCode")
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    ' The existence check runs only when UserData is supported, gAppendData is empty
                    ' or RefreshFromQB is writing. Otherwise count keeps its initial 0, and every
                    ' record goes down the INSERT branch, for example after "del" has emptied the
                    ' table.
                    If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                        sql = "SELECT COUNT(*) FROM salestaxcode WHERE ListID = @ListID"
                        commandAccess = New OleDbCommand(sql, oConnAccess)
                        commandAccess.Parameters.AddWithValue("@ListID", If(element.ListID, ""))
                        count = commandAccess.ExecuteScalar
                        commandAccess.Dispose()
                    End If
                    ' A positive count means a row with this ListID exists, so the fields are
                    ' overwritten. Otherwise a new row is inserted.
                    If count > 0 Then
                        updateStr = "UPDATE salestaxcode Set "
                        commandAccess = New OleDbCommand
                        With commandAccess
                            .Parameters.Clear()
                            ' OleDb binds parameters by position, not by name, so each
                            ' AddWithValue call must stay in the same order as its placeholder in
                            ' the SQL text. The @ListID that goes last matches the WHERE clause
                            ' that goes last.
                            If element.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                                ' Only TimeCreated is appended without a leading comma. Every
                                ' later field starts with one, and a leftover leading comma is
                                ' removed after LSData is added.
                                updateStr = updateStr & "TimeCreated=@TimeCreated"
                            End If
                            If element.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                                updateStr = updateStr & ",TimeModified=@TimeModified"
                            End If
                            If element.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                                updateStr = updateStr & ",EditSequence=@EditSequence"
                            End If
                            If element.Name <> "" Then
                                .Parameters.AddWithValue("@Name", element.Name)
                                updateStr = updateStr & ",Name=@Name"
                            End If
                            If element.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                                updateStr = updateStr & ",IsActive=@IsActive"
                            End If
                            If element.IsTaxable <> "" Then
                                .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(element.IsTaxable))
                                updateStr = updateStr & ",IsTaxable=@IsTaxable"
                            End If
                            ' Desc is wrapped in brackets because DESC is a reserved word in
                            ' Access SQL. The parameter name @FooDesc is used as given.
                            If element.Desc <> "" Then
                                .Parameters.AddWithValue("@FooDesc", element.Desc)
                                updateStr = updateStr & ",[Desc]=@FooDesc"
                            End If
                            If element.ItemPurchaseTaxRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", element.ItemPurchaseTaxRef_ListID)
                                updateStr = updateStr & ",ItemPurchaseTaxRef_ListID=@ItemPurchaseTaxRef_ListID"
                            End If
                            If element.ItemPurchaseTaxRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", element.ItemPurchaseTaxRef_FullName)
                                updateStr = updateStr & ",ItemPurchaseTaxRef_FullName=@ItemPurchaseTaxRef_FullName"
                            End If
                            If element.ItemSalesTaxRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", element.ItemSalesTaxRef_ListID)
                                updateStr = updateStr & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                            End If
                            If element.ItemSalesTaxRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", element.ItemSalesTaxRef_FullName)
                                updateStr = updateStr & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                            End If
                            ' LSData is always written, and always as an empty string. That
                            ' guarantees the SET list is never empty, even when every optional
                            ' field is blank.
                            .Parameters.AddWithValue("@LSData", "")
                            updateStr = updateStr & ",LSData=@LSData"
                            ' When TimeCreated is empty, the SQL starts with "Set ,". For example,
                            ' with only Name filled in, "UPDATE salestaxcode Set
                            ' ,Name=@Name,LSData=@LSData" becomes "UPDATE salestaxcode Set
                            ' Name=@Name,LSData=@LSData".
                            updateStr = updateStr.Replace("UPDATE salestaxcode Set ,", "UPDATE salestaxcode Set ")
                            ' Empty fields are left out of the SET list. An UPDATE therefore never
                            ' blanks a column that already has a value, apart from LSData.
                            If element.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", element.UserData)
                                updateStr = updateStr & ",UserData=@UserData"
                            End If
                            ' If(element.ListID, "") turns a Nothing ListID into an empty string,
                            ' so the WHERE parameter always has a value to bind.
                            .Parameters.AddWithValue("@ListID", If(element.ListID, ""))
                            updateStr = updateStr & " WHERE ListID=@ListID"
                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = updateStr
                        End With
                        commandAccess.ExecuteNonQuery()
                        commandAccess.Dispose()
                        gRowsUpdated = gRowsUpdated + 1
                    Else
                        insertFields = ""
                        insertValues = ""
                        updateStr = "INSERT INTO salestaxcode ( "
                        commandAccess = New OleDbCommand
                        With commandAccess
                            .Parameters.Clear()
                            ' ListID is the only INSERT field without a leading comma. TrimStart
                            ' below removes the leading comma that is left when ListID is empty.
                            If element.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", element.ListID)
                                insertFields = insertFields & "ListID"
                                insertValues = insertValues & "@ListID"
                            End If
                            If element.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                                insertFields = insertFields & ",TimeCreated"
                                insertValues = insertValues & ",@TimeCreated"
                            End If
                            If element.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                                insertFields = insertFields & ",TimeModified"
                                insertValues = insertValues & ",@TimeModified"
                            End If
                            If element.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                                insertFields = insertFields & ",EditSequence"
                                insertValues = insertValues & ",@EditSequence"
                            End If
                            If element.Name <> "" Then
                                .Parameters.AddWithValue("@Name", element.Name)
                                insertFields = insertFields & ",Name"
                                insertValues = insertValues & ",@Name"
                            End If
                            If element.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                                insertFields = insertFields & ",IsActive"
                                insertValues = insertValues & ",@IsActive"
                            End If
                            If element.IsTaxable <> "" Then
                                .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(element.IsTaxable))
                                insertFields = insertFields & ",IsTaxable"
                                insertValues = insertValues & ",@IsTaxable"
                            End If
                            If element.Desc <> "" Then
                                .Parameters.AddWithValue("@FooDesc", element.Desc)
                                insertFields = insertFields & ",[Desc]"
                                insertValues = insertValues & ",@FooDesc"
                            End If
                            If element.ItemPurchaseTaxRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", element.ItemPurchaseTaxRef_ListID)
                                insertFields = insertFields & ",ItemPurchaseTaxRef_ListID"
                                insertValues = insertValues & ",@ItemPurchaseTaxRef_ListID"
                            End If
                            If element.ItemPurchaseTaxRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", element.ItemPurchaseTaxRef_FullName)
                                insertFields = insertFields & ",ItemPurchaseTaxRef_FullName"
                                insertValues = insertValues & ",@ItemPurchaseTaxRef_FullName"
                            End If
                            If element.ItemSalesTaxRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", element.ItemSalesTaxRef_ListID)
                                insertFields = insertFields & ",ItemSalesTaxRef_ListID"
                                insertValues = insertValues & ",@ItemSalesTaxRef_ListID"
                            End If
                            If element.ItemSalesTaxRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", element.ItemSalesTaxRef_FullName)
                                insertFields = insertFields & ",ItemSalesTaxRef_FullName"
                                insertValues = insertValues & ",@ItemSalesTaxRef_FullName"
                            End If
                            If element.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", element.UserData)
                                insertFields = insertFields & ",UserData"
                                insertValues = insertValues & ",@UserData"
                            End If
                            ' For example, with an empty ListID and only Name filled in,
                            ' insertFields is ",Name". TrimStart turns that into "Name", which
                            ' gives "INSERT INTO salestaxcode ( Name ) VALUES ( @Name )".
                            updateStr = updateStr & insertFields.TrimStart(","c) & " ) VALUES ( " & insertValues.TrimStart(","c) & " )"
                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = updateStr
                        End With
                        commandAccess.ExecuteNonQuery()
                        commandAccess.Dispose()
                        gRowsAdded = gRowsAdded + 1
                    End If
                End If
            Catch ex As Exception
                ' The failed command is disposed before logging. The log line includes updateStr,
                ' so the SQL that was attempted can be seen.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & element.ListID & ". " & updateStr & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Writes each record in salesTaxCodeList to SQL Server, which Azure also uses. It follows the
    ''' same update-or-insert logic, field order and error handling as AccessPopulate, but uses
    ''' SqlCommand on oConnSQL with named @ parameters.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim sql As String = ""
        Dim updateStr As String = ""
        Dim insertFields As String = ""
        Dim insertValues As String = ""
        Dim count As Object = 0

        For Each element In salesTaxCodeList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                Else
                    gRecordSent = gRecordSent + 1
                    updateStr = ""
                    RaiseEvent StatusEvent("Sending to database: SalesTaxCode")
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    ' The same existence test as in AccessPopulate decides whether a ListID lookup
                    ' runs. When it is skipped, count stays 0 and every record is inserted.
                    If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                        sql = "SELECT COUNT(*) FROM salestaxcode WHERE ListID = @ListID"
                        commandSQL = New SqlCommand(sql, oConnSQL)
                        commandSQL.Parameters.AddWithValue("@ListID", If(element.ListID, ""))
                        count = commandSQL.ExecuteScalar
                        commandSQL.Dispose()
                    End If
                    ' A positive COUNT(*) means the row exists and gets an UPDATE. Zero, or a
                    ' skipped lookup, leads to an INSERT.
                    If count > 0 Then
                        updateStr = "UPDATE salestaxcode Set "
                        commandSQL = New SqlCommand
                        With commandSQL
                            .Parameters.Clear()
                            If element.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                                updateStr = updateStr & "TimeCreated=@TimeCreated"
                            End If
                            If element.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                                updateStr = updateStr & ",TimeModified=@TimeModified"
                            End If
                            If element.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                                updateStr = updateStr & ",EditSequence=@EditSequence"
                            End If
                            If element.Name <> "" Then
                                .Parameters.AddWithValue("@Name", element.Name)
                                updateStr = updateStr & ",Name=@Name"
                            End If
                            If element.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                                updateStr = updateStr & ",IsActive=@IsActive"
                            End If
                            If element.IsTaxable <> "" Then
                                .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(element.IsTaxable))
                                updateStr = updateStr & ",IsTaxable=@IsTaxable"
                            End If
                            ' Desc is bracketed because DESC is a reserved word in T-SQL. The
                            ' parameter name @FooDesc is kept as it is.
                            If element.Desc <> "" Then
                                .Parameters.AddWithValue("@FooDesc", element.Desc)
                                updateStr = updateStr & ",[Desc]=@FooDesc"
                            End If
                            If element.ItemPurchaseTaxRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", element.ItemPurchaseTaxRef_ListID)
                                updateStr = updateStr & ",ItemPurchaseTaxRef_ListID=@ItemPurchaseTaxRef_ListID"
                            End If
                            If element.ItemPurchaseTaxRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", element.ItemPurchaseTaxRef_FullName)
                                updateStr = updateStr & ",ItemPurchaseTaxRef_FullName=@ItemPurchaseTaxRef_FullName"
                            End If
                            If element.ItemSalesTaxRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", element.ItemSalesTaxRef_ListID)
                                updateStr = updateStr & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                            End If
                            If element.ItemSalesTaxRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", element.ItemSalesTaxRef_FullName)
                                updateStr = updateStr & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                            End If
                            .Parameters.AddWithValue("@LSData", "")
                            updateStr = updateStr & ",LSData=@LSData"
                            ' This removes the comma left after "Set" when TimeCreated was empty,
                            ' in the same way as in AccessPopulate.
                            updateStr = updateStr.Replace("UPDATE salestaxcode Set ,", "UPDATE salestaxcode Set ")
                            If element.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", element.UserData)
                                updateStr = updateStr & ",UserData=@UserData"
                            End If
                            ' ListID is added last, where the WHERE clause uses it. A Nothing
                            ' ListID is sent as an empty string.
                            .Parameters.AddWithValue("@ListID", If(element.ListID, ""))
                            updateStr = updateStr & " WHERE ListID=@ListID"
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = updateStr
                        End With
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                        gRowsUpdated = gRowsUpdated + 1
                    Else
                        insertFields = ""
                        insertValues = ""
                        updateStr = "INSERT INTO salestaxcode ( "
                        commandSQL = New SqlCommand
                        With commandSQL
                            .Parameters.Clear()
                            If element.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", element.ListID)
                                insertFields = insertFields & "ListID"
                                insertValues = insertValues & "@ListID"
                            End If
                            If element.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                                insertFields = insertFields & ",TimeCreated"
                                insertValues = insertValues & ",@TimeCreated"
                            End If
                            If element.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                                insertFields = insertFields & ",TimeModified"
                                insertValues = insertValues & ",@TimeModified"
                            End If
                            If element.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                                insertFields = insertFields & ",EditSequence"
                                insertValues = insertValues & ",@EditSequence"
                            End If
                            If element.Name <> "" Then
                                .Parameters.AddWithValue("@Name", element.Name)
                                insertFields = insertFields & ",Name"
                                insertValues = insertValues & ",@Name"
                            End If
                            If element.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                                insertFields = insertFields & ",IsActive"
                                insertValues = insertValues & ",@IsActive"
                            End If
                            If element.IsTaxable <> "" Then
                                .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(element.IsTaxable))
                                insertFields = insertFields & ",IsTaxable"
                                insertValues = insertValues & ",@IsTaxable"
                            End If
                            If element.Desc <> "" Then
                                .Parameters.AddWithValue("@FooDesc", element.Desc)
                                insertFields = insertFields & ",[Desc]"
                                insertValues = insertValues & ",@FooDesc"
                            End If
                            If element.ItemPurchaseTaxRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", element.ItemPurchaseTaxRef_ListID)
                                insertFields = insertFields & ",ItemPurchaseTaxRef_ListID"
                                insertValues = insertValues & ",@ItemPurchaseTaxRef_ListID"
                            End If
                            If element.ItemPurchaseTaxRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", element.ItemPurchaseTaxRef_FullName)
                                insertFields = insertFields & ",ItemPurchaseTaxRef_FullName"
                                insertValues = insertValues & ",@ItemPurchaseTaxRef_FullName"
                            End If
                            If element.ItemSalesTaxRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", element.ItemSalesTaxRef_ListID)
                                insertFields = insertFields & ",ItemSalesTaxRef_ListID"
                                insertValues = insertValues & ",@ItemSalesTaxRef_ListID"
                            End If
                            If element.ItemSalesTaxRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", element.ItemSalesTaxRef_FullName)
                                insertFields = insertFields & ",ItemSalesTaxRef_FullName"
                                insertValues = insertValues & ",@ItemSalesTaxRef_FullName"
                            End If
                            If element.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", element.UserData)
                                insertFields = insertFields & ",UserData"
                                insertValues = insertValues & ",@UserData"
                            End If
                            ' Leading commas are trimmed from both lists so that the column list
                            ' and the value list stay the same length and in the same order.
                            updateStr = updateStr & insertFields.TrimStart(","c) & " ) VALUES ( " & insertValues.TrimStart(","c) & " )"
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = updateStr
                        End With
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                        gRowsAdded = gRowsAdded + 1
                    End If
                End If
            Catch ex As Exception
                ' One record's failure is logged with its SQL text and recorded, and the loop goes
                ' on to the next record.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & element.ListID & ". " & updateStr & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Writes each record in salesTaxCodeList to MySQL with MySqlCommand on oConnMySQL. It uses the
    ''' same update-or-insert flow as the other writers, and its main difference is the column used
    ''' for Desc.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim sql As String = ""
        Dim updateStr As String = ""
        Dim insertFields As String = ""
        Dim insertValues As String = ""
        Dim count As Object = 0

        For Each element In salesTaxCodeList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                Else
                    gRecordSent = gRecordSent + 1
                    updateStr = ""
                    RaiseEvent StatusEvent("Sending to database: SalesTaxCode")
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    ' The same lookup rule as the other writers. With gAppendData empty,
                    ' mRefreshing set, or UserData support on, each ListID is looked up before
                    ' writing.
                    If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                        sql = "SELECT COUNT(*) FROM salestaxcode WHERE ListID = @ListID"
                        commandMySQL = New MySqlCommand(sql, oConnMySQL)
                        commandMySQL.Parameters.AddWithValue("@ListID", If(element.ListID, ""))
                        count = commandMySQL.ExecuteScalar()
                        commandMySQL.Dispose()
                    End If
                    If count > 0 Then
                        updateStr = "UPDATE salestaxcode Set "
                        commandMySQL = New MySqlCommand()
                        With commandMySQL
                            .Parameters.Clear()
                            If element.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                                updateStr = updateStr & "TimeCreated=@TimeCreated"
                            End If
                            If element.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                                updateStr = updateStr & ",TimeModified=@TimeModified"
                            End If
                            If element.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                                updateStr = updateStr & ",EditSequence=@EditSequence"
                            End If
                            If element.Name <> "" Then
                                .Parameters.AddWithValue("@Name", element.Name)
                                updateStr = updateStr & ",Name=@Name"
                            End If
                            If element.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                                updateStr = updateStr & ",IsActive=@IsActive"
                            End If
                            If element.IsTaxable <> "" Then
                                .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(element.IsTaxable))
                                updateStr = updateStr & ",IsTaxable=@IsTaxable"
                            End If
                            ' In this schema Desc is stored in a column named Description, not
                            ' Desc, so no reserved-word quoting is needed.
                            If element.Desc <> "" Then
                                .Parameters.AddWithValue("@Description", element.Desc)
                                updateStr = updateStr & ",Description=@Description"
                            End If
                            If element.ItemPurchaseTaxRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", element.ItemPurchaseTaxRef_ListID)
                                updateStr = updateStr & ",ItemPurchaseTaxRef_ListID=@ItemPurchaseTaxRef_ListID"
                            End If
                            If element.ItemPurchaseTaxRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", element.ItemPurchaseTaxRef_FullName)
                                updateStr = updateStr & ",ItemPurchaseTaxRef_FullName=@ItemPurchaseTaxRef_FullName"
                            End If
                            If element.ItemSalesTaxRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", element.ItemSalesTaxRef_ListID)
                                updateStr = updateStr & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                            End If
                            If element.ItemSalesTaxRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", element.ItemSalesTaxRef_FullName)
                                updateStr = updateStr & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                            End If
                            .Parameters.AddWithValue("@LSData", "")
                            updateStr = updateStr & ",LSData=@LSData"
                            ' If TimeCreated was empty, this removes the comma left after "Set",
                            ' for example turning "Set ,Name=@Name" into "Set Name=@Name".
                            updateStr = updateStr.Replace("UPDATE salestaxcode Set ,", "UPDATE salestaxcode Set ")
                            If element.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", element.UserData)
                                updateStr = updateStr & ",UserData=@UserData"
                            End If
                            .Parameters.AddWithValue("@ListID", If(element.ListID, ""))
                            updateStr = updateStr & " WHERE ListID=@ListID"
                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            .CommandText = updateStr
                        End With
                        commandMySQL.ExecuteNonQuery()
                        commandMySQL.Dispose()
                        gRowsUpdated = gRowsUpdated + 1
                    Else
                        insertFields = ""
                        insertValues = ""
                        updateStr = "INSERT INTO salestaxcode ( "
                        commandMySQL = New MySqlCommand()
                        With commandMySQL
                            .Parameters.Clear()
                            If element.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", element.ListID)
                                insertFields = insertFields & "ListID"
                                insertValues = insertValues & "@ListID"
                            End If
                            If element.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                                insertFields = insertFields & ",TimeCreated"
                                insertValues = insertValues & ",@TimeCreated"
                            End If
                            If element.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                                insertFields = insertFields & ",TimeModified"
                                insertValues = insertValues & ",@TimeModified"
                            End If
                            If element.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                                insertFields = insertFields & ",EditSequence"
                                insertValues = insertValues & ",@EditSequence"
                            End If
                            If element.Name <> "" Then
                                .Parameters.AddWithValue("@Name", element.Name)
                                insertFields = insertFields & ",Name"
                                insertValues = insertValues & ",@Name"
                            End If
                            If element.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                                insertFields = insertFields & ",IsActive"
                                insertValues = insertValues & ",@IsActive"
                            End If
                            If element.IsTaxable <> "" Then
                                .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(element.IsTaxable))
                                insertFields = insertFields & ",IsTaxable"
                                insertValues = insertValues & ",@IsTaxable"
                            End If
                            ' Desc again maps to the Description column on insert, in the same way
                            ' as in the UPDATE branch.
                            If element.Desc <> "" Then
                                .Parameters.AddWithValue("@Description", element.Desc)
                                insertFields = insertFields & ",Description"
                                insertValues = insertValues & ",@Description"
                            End If
                            If element.ItemPurchaseTaxRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ItemPurchaseTaxRef_ListID", element.ItemPurchaseTaxRef_ListID)
                                insertFields = insertFields & ",ItemPurchaseTaxRef_ListID"
                                insertValues = insertValues & ",@ItemPurchaseTaxRef_ListID"
                            End If
                            If element.ItemPurchaseTaxRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemPurchaseTaxRef_FullName", element.ItemPurchaseTaxRef_FullName)
                                insertFields = insertFields & ",ItemPurchaseTaxRef_FullName"
                                insertValues = insertValues & ",@ItemPurchaseTaxRef_FullName"
                            End If
                            If element.ItemSalesTaxRef_ListID <> "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", element.ItemSalesTaxRef_ListID)
                                insertFields = insertFields & ",ItemSalesTaxRef_ListID"
                                insertValues = insertValues & ",@ItemSalesTaxRef_ListID"
                            End If
                            If element.ItemSalesTaxRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", element.ItemSalesTaxRef_FullName)
                                insertFields = insertFields & ",ItemSalesTaxRef_FullName"
                                insertValues = insertValues & ",@ItemSalesTaxRef_FullName"
                            End If
                            If element.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", element.UserData)
                                insertFields = insertFields & ",UserData"
                                insertValues = insertValues & ",@UserData"
                            End If
                            updateStr = updateStr & insertFields.TrimStart(","c) & " ) VALUES ( " & insertValues.TrimStart(","c) & " )"
                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            .CommandText = updateStr
                        End With
                        commandMySQL.ExecuteNonQuery()
                        commandMySQL.Dispose()
                        gRowsAdded = gRowsAdded + 1
                    End If
                End If
            Catch ex As Exception
                ' Failures are isolated per record. The command is disposed, the SQL text is
                ' logged, and the loop goes on.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & element.ListID & ". " & updateStr & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Writes each record in salesTaxCodeList to Oracle with OracleCommand on oConnOracle, using
    ''' ":" placeholders. It follows the same update-or-insert flow as the other writers, but sends
    ''' IsActive and IsTaxable as their original strings rather than converted Booleans.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim sql As String = ""
        Dim updateStr As String = ""
        Dim insertFields As String = ""
        Dim insertValues As String = ""
        Dim count As Object = 0

        For Each element In salesTaxCodeList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                Else
                    gRecordSent = gRecordSent + 1
                    updateStr = ""
                    RaiseEvent StatusEvent("Sending to database: SalesTaxCode")
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                        ' Oracle placeholders use a colon prefix, while the OracleParameter names
                        ' below are given without it.
                        sql = "SELECT COUNT(*) FROM salestaxcode WHERE ListID = :ListID"
                        commandOracle = New OracleCommand(sql, oConnOracle)
                        ' OracleCommand binds by position unless BindByName is set, and it is not
                        ' set here. So parameters must be added in the order their placeholders
                        ' appear, as they are throughout this method.
                        commandOracle.Parameters.Add(New OracleParameter("ListID", If(element.ListID, "")))
                        count = commandOracle.ExecuteScalar()
                        commandOracle.Dispose()
                    End If
                    If count > 0 Then
                        updateStr = "UPDATE salestaxcode Set "
                        commandOracle = New OracleCommand()
                        With commandOracle
                            .Parameters.Clear()
                            If element.TimeCreated <> "" Then
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(element.TimeCreated)))
                                updateStr = updateStr & "TimeCreated=:TimeCreated"
                            End If
                            If element.TimeModified <> "" Then
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(element.TimeModified)))
                                updateStr = updateStr & ",TimeModified=:TimeModified"
                            End If
                            If element.EditSequence <> "" Then
                                .Parameters.Add(New OracleParameter("EditSequence", element.EditSequence))
                                updateStr = updateStr & ",EditSequence=:EditSequence"
                            End If
                            If element.Name <> "" Then
                                .Parameters.Add(New OracleParameter("Name", element.Name))
                                updateStr = updateStr & ",Name=:Name"
                            End If
                            If element.IsActive <> "" Then
                                ' IsActive is passed as the raw string from QuickBooks, unlike the
                                ' other writers, which convert it with Convert.ToBoolean.
                                .Parameters.Add(New OracleParameter("IsActive", element.IsActive))
                                updateStr = updateStr & ",IsActive=:IsActive"
                            End If
                            If element.IsTaxable <> "" Then
                                .Parameters.Add(New OracleParameter("IsTaxable", element.IsTaxable))
                                updateStr = updateStr & ",IsTaxable=:IsTaxable"
                            End If
                            If element.Desc <> "" Then
                                ' In this schema Desc is stored in the Description column, the
                                ' same as in MySQL.
                                .Parameters.Add(New OracleParameter("Description", element.Desc))
                                updateStr = updateStr & ",Description=:Description"
                            End If
                            If element.ItemPurchaseTaxRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ItemPurchaseTaxRef_ListID", element.ItemPurchaseTaxRef_ListID))
                                updateStr = updateStr & ",ItemPurchaseTaxRef_ListID=:ItemPurchaseTaxRef_ListID"
                            End If
                            If element.ItemPurchaseTaxRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ItemPurchaseTaxRef_FullName", element.ItemPurchaseTaxRef_FullName))
                                updateStr = updateStr & ",ItemPurchaseTaxRef_FullName=:ItemPurchaseTaxRef_FullName"
                            End If
                            If element.ItemSalesTaxRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", element.ItemSalesTaxRef_ListID))
                                updateStr = updateStr & ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                            End If
                            If element.ItemSalesTaxRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", element.ItemSalesTaxRef_FullName))
                                updateStr = updateStr & ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                            End If
                            .Parameters.Add(New OracleParameter("LSData", ""))
                            updateStr = updateStr & ",LSData=:LSData"
                            updateStr = updateStr.Replace("UPDATE salestaxcode Set ,", "UPDATE salestaxcode Set ")
                            If element.UserData <> "" Then
                                .Parameters.Add(New OracleParameter("UserData", element.UserData))
                                updateStr = updateStr & ",UserData=:UserData"
                            End If
                            ' ListID is added last to match the WHERE placeholder, which comes
                            ' last in the text. This keeps positional binding correct.
                            .Parameters.Add(New OracleParameter("ListID", If(element.ListID, "")))
                            updateStr = updateStr & " WHERE ListID=:ListID"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = updateStr
                        End With
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        gRowsUpdated = gRowsUpdated + 1
                    Else
                        insertFields = ""
                        insertValues = ""
                        updateStr = "INSERT INTO salestaxcode ( "
                        commandOracle = New OracleCommand()
                        With commandOracle
                            .Parameters.Clear()
                            If element.ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ListID", element.ListID))
                                insertFields = insertFields & "ListID"
                                insertValues = insertValues & ":ListID"
                            End If
                            If element.TimeCreated <> "" Then
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(element.TimeCreated)))
                                insertFields = insertFields & ",TimeCreated"
                                insertValues = insertValues & ",:TimeCreated"
                            End If
                            If element.TimeModified <> "" Then
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(element.TimeModified)))
                                insertFields = insertFields & ",TimeModified"
                                insertValues = insertValues & ",:TimeModified"
                            End If
                            If element.EditSequence <> "" Then
                                .Parameters.Add(New OracleParameter("EditSequence", element.EditSequence))
                                insertFields = insertFields & ",EditSequence"
                                insertValues = insertValues & ",:EditSequence"
                            End If
                            If element.Name <> "" Then
                                .Parameters.Add(New OracleParameter("Name", element.Name))
                                insertFields = insertFields & ",Name"
                                insertValues = insertValues & ",:Name"
                            End If
                            If element.IsActive <> "" Then
                                ' IsActive is inserted as a string here as well, so the column
                                ' receives the text from QuickBooks unchanged.
                                .Parameters.Add(New OracleParameter("IsActive", element.IsActive))
                                insertFields = insertFields & ",IsActive"
                                insertValues = insertValues & ",:IsActive"
                            End If
                            If element.IsTaxable <> "" Then
                                .Parameters.Add(New OracleParameter("IsTaxable", element.IsTaxable))
                                insertFields = insertFields & ",IsTaxable"
                                insertValues = insertValues & ",:IsTaxable"
                            End If
                            If element.Desc <> "" Then
                                .Parameters.Add(New OracleParameter("Description", element.Desc))
                                insertFields = insertFields & ",Description"
                                insertValues = insertValues & ",:Description"
                            End If
                            If element.ItemPurchaseTaxRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ItemPurchaseTaxRef_ListID", element.ItemPurchaseTaxRef_ListID))
                                insertFields = insertFields & ",ItemPurchaseTaxRef_ListID"
                                insertValues = insertValues & ",:ItemPurchaseTaxRef_ListID"
                            End If
                            If element.ItemPurchaseTaxRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ItemPurchaseTaxRef_FullName", element.ItemPurchaseTaxRef_FullName))
                                insertFields = insertFields & ",ItemPurchaseTaxRef_FullName"
                                insertValues = insertValues & ",:ItemPurchaseTaxRef_FullName"
                            End If
                            If element.ItemSalesTaxRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", element.ItemSalesTaxRef_ListID))
                                insertFields = insertFields & ",ItemSalesTaxRef_ListID"
                                insertValues = insertValues & ",:ItemSalesTaxRef_ListID"
                            End If
                            If element.ItemSalesTaxRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", element.ItemSalesTaxRef_FullName))
                                insertFields = insertFields & ",ItemSalesTaxRef_FullName"
                                insertValues = insertValues & ",:ItemSalesTaxRef_FullName"
                            End If
                            If element.UserData <> "" Then
                                .Parameters.Add(New OracleParameter("UserData", element.UserData))
                                insertFields = insertFields & ",UserData"
                                insertValues = insertValues & ",:UserData"
                            End If
                            updateStr = updateStr & insertFields.TrimStart(","c) & " ) VALUES ( " & insertValues.TrimStart(","c) & " )"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = updateStr
                        End With
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        gRowsAdded = gRowsAdded + 1
                    End If
                End If
            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & element.ListID & ". " & updateStr & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
            End Try
        Next
    End Sub
#End Region
#Region "Walk Response"
    ''' <summary>
    ''' Parses one reply into SalesTaxCode objects and appends them to the given list. It reads
    ''' either the given text or the global gResponse, and uses the add, mod or query response
    ''' section. Any exception is swallowed, so on bad XML the list keeps whatever was appended
    ''' before the failure.
    ''' </summary>
    Private Sub WalkSalesTaxCodeQueryRs(_SalesTaxCodeList As List(Of SalesTaxCode), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            Dim xmlDoc As New XmlDocument
            ' With XmlResolver set to Nothing, loading the reply does not fetch any external
            ' resource that the XML refers to.
            xmlDoc.XmlResolver = Nothing
            ' An empty _Response means the global gResponse is parsed instead. This is how the Get
            ' methods, Populate and RefreshFromQB call it.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If
            Dim responseList As XmlNodeList
            ' The add flag is tested first, so if both flags are True the add response section is
            ' read.
            If _AddRs = True Then
                responseList = xmlDoc.GetElementsByTagName("SalesTaxCodeAddRs")
            ElseIf _ModRs = True Then
                responseList = xmlDoc.GetElementsByTagName("SalesTaxCodeModRs")
            Else
                responseList = xmlDoc.GetElementsByTagName("SalesTaxCodeQueryRs")
            End If
            ' Only the first matching response element is used. It is stored in the global
            ' gResponseNode.
            If responseList.Count > 0 Then
                gResponseNode = responseList.Item(0)
                ' The test reads the global gStatusCode, not the status of the element just found.
                ' A non-numeric code throws and is swallowed, and then nothing is appended.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' "//SalesTaxCodeRet" is an absolute path, so it matches every SalesTaxCodeRet
                    ' in the whole document, not only those under gResponseNode.
                    Dim SalesTaxCodeListQBXML As XmlNodeList = gResponseNode.SelectNodes("//SalesTaxCodeRet")
                    For r = 0 To SalesTaxCodeListQBXML.Count - 1
                        Dim SalesTaxCodeRet As XmlNode = SalesTaxCodeListQBXML.Item(r)
                        WalkSalesTaxCodeRet(SalesTaxCodeRet, _SalesTaxCodeList)
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Copies the known child elements of one SalesTaxCodeRet node into a new SalesTaxCode and
    ''' appends it to the list. A field whose element is missing is simply not assigned.
    ''' </summary>
    Private Sub WalkSalesTaxCodeRet(SalesTaxCodeRet As XmlNode, _SalesTaxCodeList As List(Of SalesTaxCode))
        Try
            ' A Nothing node appends nothing, so the list grows only for nodes that exist.
            If SalesTaxCodeRet Is Nothing Then Exit Sub
            Dim tempSalesTaxCode As New SalesTaxCode()
            ' tempSalesTaxCodeQB is the same object as tempSalesTaxCode, not a copy, so the values
            ' set in the With block are the ones that get appended.
            Dim tempSalesTaxCodeQB = tempSalesTaxCode
            With tempSalesTaxCodeQB
                ' Each element is looked up first and read only if present, so a missing element
                ' leaves that property unassigned rather than throwing.
                If SalesTaxCodeRet.SelectSingleNode("./ListID") IsNot Nothing Then
                    .ListID = SalesTaxCodeRet.SelectSingleNode("./ListID").InnerText
                End If
                If SalesTaxCodeRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    .TimeCreated = SalesTaxCodeRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If SalesTaxCodeRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    .TimeModified = SalesTaxCodeRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If SalesTaxCodeRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    .EditSequence = SalesTaxCodeRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If SalesTaxCodeRet.SelectSingleNode("./Name") IsNot Nothing Then
                    .Name = SalesTaxCodeRet.SelectSingleNode("./Name").InnerText
                End If
                If SalesTaxCodeRet.SelectSingleNode("./IsActive") IsNot Nothing Then
                    .IsActive = SalesTaxCodeRet.SelectSingleNode("./IsActive").InnerText
                End If
                If SalesTaxCodeRet.SelectSingleNode("./IsTaxable") IsNot Nothing Then
                    .IsTaxable = SalesTaxCodeRet.SelectSingleNode("./IsTaxable").InnerText
                End If
                If SalesTaxCodeRet.SelectSingleNode("./Desc") IsNot Nothing Then
                    .Desc = SalesTaxCodeRet.SelectSingleNode("./Desc").InnerText
                End If
                ' The reference fields are read only when their parent element exists. Inside it,
                ' ListID and FullName are each optional.
                If SalesTaxCodeRet.SelectSingleNode("./ItemPurchaseTaxRef") IsNot Nothing Then
                    If SalesTaxCodeRet.SelectSingleNode("./ItemPurchaseTaxRef/ListID") IsNot Nothing Then
                        .ItemPurchaseTaxRef_ListID = SalesTaxCodeRet.SelectSingleNode("./ItemPurchaseTaxRef/ListID").InnerText
                    End If
                    If SalesTaxCodeRet.SelectSingleNode("./ItemPurchaseTaxRef/FullName") IsNot Nothing Then
                        .ItemPurchaseTaxRef_FullName = SalesTaxCodeRet.SelectSingleNode("./ItemPurchaseTaxRef/FullName").InnerText
                    End If
                End If
                If SalesTaxCodeRet.SelectSingleNode("./ItemSalesTaxRef") IsNot Nothing Then
                    If SalesTaxCodeRet.SelectSingleNode("./ItemSalesTaxRef/ListID") IsNot Nothing Then
                        .ItemSalesTaxRef_ListID = SalesTaxCodeRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    End If
                    If SalesTaxCodeRet.SelectSingleNode("./ItemSalesTaxRef/FullName") IsNot Nothing Then
                        .ItemSalesTaxRef_FullName = SalesTaxCodeRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                    End If
                End If
            End With
            ' The record is appended only after every field is read. An exception in any field
            ' skips the append, and it is swallowed without a log entry.
            _SalesTaxCodeList.Add(tempSalesTaxCode)
        Catch ex As Exception
        End Try
    End Sub
#End Region
End Class
