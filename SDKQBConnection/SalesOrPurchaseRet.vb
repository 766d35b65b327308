' Holds one sales-or-purchase detail, loads it from a database row and writes it as an XML
' aggregate for add or modify requests through the shared gXmlBuilder. SetDataFromDB fills the
' public fields, and BuildXml_AddRq or BuildXml_ModRq then reads them, so the load comes first.
' Failures are logged and passed to NewError rather than rethrown. The partial SalesOrders class
' only declares delegate signatures for cancel, error, progress and status events.
Imports Enumerations

Partial Public Class SalesOrders
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ErrorEventEventHandler(ByVal _Message As String)
    ''' <summary>
    ''' Progress signature: the count sent so far and the total count.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
End Class

Public Class SalesOrPurchaseRet
    ''' <summary>
    ''' Used as the aggregate name in add requests; modify requests use "SalesOrPurchaseMod"
    ''' instead.
    ''' </summary>
    Public Const TableNameQB As String = "SalesOrPurchase"
    ''' <summary>
    ''' Related SQL table name
    ''' </summary>
    Public Const TableNameDB As String = "salesorpurchaseret"
    ''' <summary>
    ''' An empty string marks a field as absent, and both XML builders skip empty fields.
    ''' </summary>
    Public Desc As String = "" 'STR255TYPE	 0..1	 Max length: 255
    Public Price As String = "" 'AMTTYPE	 0..1	 
    Public PricePercent As String = "" 'PERCENTTYPE	 0..1
    Public AccountRef_ListID As String = "" 'MAX: 9 'IDTYPE
    Public AccountRef_FullName As String = "" 'MAX: 159 'STR159TYPE
    ''' <summary>
    ''' Filled from the row but never written to XML by either builder.
    ''' </summary>
    Public PARENT_IDKEY As String = "" 'MAX: 9
    ''' <summary>
    ''' Stays -1 when the column is null or when parsing fails on a fresh instance.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' The row is late-bound and indexed by column name, and a null column becomes "". If a column
    ''' lookup throws, fields read before it keep their new values and later ones keep their old
    ''' values.
    ''' </summary>
    Sub SetDataFromDB(ByRef dr As Object)

        Try
            ' MySQL and Oracle name the column "Description", the other kinds "Desc". Any
            ' other DbType leaves Desc unchanged.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case DatabaseType.Azure
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
            End Select
            If IsDBNull(dr("Price")) Then Price = "" Else Price = dr("Price")
            If IsDBNull(dr("PricePercent")) Then PricePercent = "" Else PricePercent = dr("PricePercent")
            If IsDBNull(dr("AccountRef_ListID")) Then AccountRef_ListID = "" Else AccountRef_ListID = dr("AccountRef_ListID")
            If IsDBNull(dr("AccountRef_FullName")) Then AccountRef_FullName = "" Else AccountRef_FullName = dr("AccountRef_FullName")
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            ' The inner handler keeps a bad SeqNum from aborting the load. For example, "3.5"
            ' fails Integer.Parse, so SeqNum keeps its previous value and the fields already read
            ' stay set.
            Try
                If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(CStr(dr("SeqNum")))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesOrPurchaseRet", gMyName, False)
            Call NewError("SalesOrPurchaseRet", "SetDataFromDB", ex.Message, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Appends to whatever gXmlBuilder currently holds, so the caller must already have opened the
    ''' enclosing request. Elements go in a fixed order: Desc, then Price or PricePercent, then
    ''' AccountRef.
    ''' </summary>
    Public Sub BuildXml_AddRq()

        Try

            With gXmlBuilder

                .OpenAggregateOnly(TableNameQB, "", "", "")

                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' Price and PricePercent are exclusive, and Price wins when both are set. A
                ' non-numeric value makes Decimal.Parse throw, and the catch below handles it.
                If Price <> "" Then
                    .CreateElement("Price", .QBFormatPrice(Decimal.Parse(Price)))
                Else
                    If PricePercent <> "" Then .CreateElement("PricePercent", .QBFormatPrice(Decimal.Parse(PricePercent)))
                End If
                ' Either part alone is enough; a ListID with an empty FullName gives an AccountRef
                ' holding only ListID.
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    If AccountRef_FullName <> "" Then .CreateElement("FullName", AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If

                .EndAggregate(TableNameQB)

            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. SalesOrPurchaseRet", gMyName, False)
            Call NewError("SalesOrPurchaseRet", "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Same content and order as the add request, wrapped in "SalesOrPurchaseMod"; empty fields are
    ''' left out here as well.
    ''' </summary>
    Public Sub BuildXml_ModRq()

        Try

            With gXmlBuilder

                .OpenAggregateOnly("SalesOrPurchaseMod", "", "", "")

                If Desc <> "" Then .CreateElement("Desc", Desc)
                If Price <> "" Then
                    .CreateElement("Price", .QBFormatPrice(Decimal.Parse(Price)))
                Else
                    If PricePercent <> "" Then .CreateElement("PricePercent", .QBFormatPrice(Decimal.Parse(PricePercent)))
                End If
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    If AccountRef_FullName <> "" Then .CreateElement("FullName", AccountRef_FullName)

                    .EndAggregate("AccountRef")
                End If

                .EndAggregate("SalesOrPurchaseMod")

            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesOrPurchaseRet", gMyName, False)
            Call NewError("SalesOrPurchaseRet", "BuildXml_ModRq", ex.Message, "", Nothing)
        End Try

    End Sub

End Class
