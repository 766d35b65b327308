''' <summary>
''' Holds one component line and fills it from a database row through SetDataFromDB. Each column is
''' read by name. DBNull becomes an empty string, or -1 for SeqNum, so these fields never hold
''' DBNull. PARENT_IDKEY ties the line to a parent row and SeqNum keeps its position. The two
''' constants give the table name on the QB side and on the database side. All reads share one Try,
''' so a failure part-way leaves the earlier fields updated and the later ones as they were.
''' </summary>
Public Class ComponentItemLineRet
    Public Const TableNameQB As String = "ComponentItemLineRet"
    Public Const TableNameDB As String = "componentitemlineret"

#Region "Field Lists"

#End Region


#Region "Properties"
    ''' <summary>
    ''' Each reference is kept as a ListID and FullName pair, and both stay empty until a row is
    ''' loaded.
    ''' </summary>
    Public ItemRef_ListID As String = "", ItemRef_FullName As String = ""
    Public InvSiteRef_ListID As String = "", InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = "", InvSiteLocRef_FullName As String = ""
    ''' <summary>
    ''' Quantities are kept as strings and copied from the row without parsing. SeqNum defaults to
    ''' -1, the same value SetDataFromDB gives a null column.
    ''' </summary>
    Public Desc As String = "", QuantityOnHand As String = "", QuantityNeeded As String = "", SerialNumber As String = "", LotNumber As String = "", PARENT_IDKEY As String = "", SeqNum As Integer = -1
#End Region


#Region "Methods"


    ''' <summary>
    ''' dr is late-bound and indexed by column name, so it can be any object whose default indexer
    ''' takes a column name. Non-null values reach the String fields through implicit conversion. A
    ''' missing column or a value that cannot be converted throws, and the Catch below handles it.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ItemRef_ListID")) Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = dr("ItemRef_ListID")
            End If
            If IsDBNull(dr("ItemRef_FullName")) Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = dr("ItemRef_FullName")
            End If
            If IsDBNull(dr("InvSiteRef_ListID")) Then
                InvSiteRef_ListID = ""
            Else
                InvSiteRef_ListID = dr("InvSiteRef_ListID")
            End If
            If IsDBNull(dr("InvSiteRef_FullName")) Then
                InvSiteRef_FullName = ""
            Else
                InvSiteRef_FullName = dr("InvSiteRef_FullName")
            End If
            If IsDBNull(dr("InvSiteLocRef_ListID")) Then
                InvSiteLocRef_ListID = ""
            Else
                InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            End If
            If IsDBNull(dr("InvSiteLocRef_FullName")) Then
                InvSiteLocRef_FullName = ""
            Else
                InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            End If

            ' The description column is named Desc on Access, SQL Server and Azure but Description on
            ' MySQL and Oracle. On any other engine, Desc is left unchanged.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.SqlServer
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case Enumerations.DatabaseType.Access
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case Enumerations.DatabaseType.Azure
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case Enumerations.DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
            End Select
            ' The value is copied as returned, so a numeric column ends up as its string form
            ' rather than a number.
            If IsDBNull(dr("QuantityOnHand")) Then
                QuantityOnHand = ""
            Else
                QuantityOnHand = dr("QuantityOnHand")
            End If
            If IsDBNull(dr("QuantityNeeded")) Then
                QuantityNeeded = ""
            Else
                QuantityNeeded = dr("QuantityNeeded")
            End If
            If IsDBNull(dr("SerialNumber")) Then
                SerialNumber = ""
            Else
                SerialNumber = dr("SerialNumber")
            End If
            If IsDBNull(dr("LotNumber")) Then
                LotNumber = ""
            Else
                LotNumber = dr("LotNumber")
            End If
            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
            If IsDBNull(dr("SeqNum")) Then
                SeqNum = -1
            Else
                ' SeqNum is read last, so when Integer.Parse rejects a value, every other field
                ' has already been set before the Catch runs. An integer 3 gives 3, while text
                ' such as "3.0" throws.
                SeqNum = Integer.Parse(dr("SeqNum"))
            End If
        Catch ex As Exception
            ' The failure is logged and passed to NewError under TableNameQB, and the caller never
            ' sees the exception.
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. ComponentItemLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message)
        End Try
    End Sub

#End Region
End Class
