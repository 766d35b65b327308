' Represents one sales-tax item reference inside a sales-tax group. SetDataFromDB loads it from a
' data row, and CheckBeforeSend_AddRq reports when neither identifier is set. The two BuildXml
' subs append an ItemSalesTaxRef aggregate to the shared gXmlBuilder, and the group sorts
' references by SeqNum when asked to.
Imports System.Data.SqlClient

Public Class ItemSalesTaxRefRet

    ' Define properties here

    Public Const TableNameQB = "ItemSalesTaxRef"
    Public Const TableNameDB = "itemsalestaxrefret"

    ''' <summary>
    ''' An empty string means not set, and reference XML is written only when this field or the
    ''' FullName is non-empty.
    ''' </summary>
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' A value of -1 means no sequence number. It sorts ahead of any non-negative value.
    ''' </summary>
    Public SeqNum As Integer = -1

    Public Sub SetDataFromDB(ByRef dr)

        Try

            If IsDBNull(dr("ItemSalesTaxRef_ListID")) Then
                ItemSalesTaxRef_ListID = ""
            Else
                ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID")
            End If

            If IsDBNull(dr("ItemSalesTaxRef_FullName")) Then
                ItemSalesTaxRef_FullName = ""
            Else
                ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName")
            End If

            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            ' The nested Try means a bad SeqNum is only logged. SeqNum keeps its prior value, the
            ' fields already loaded stay set, and the outer handler does not run.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. Converting SeqNum", gMyName)
            End Try


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. ItemSalesTaxRefRet", gMyName)
            NewError("ItemSalesTaxRefRet", "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when at least one of ListID or FullName is set.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try

            CheckBeforeSend_AddRq = ""

            If ItemSalesTaxRef_ListID = "" And ItemSalesTaxRef_FullName = "" Then
                CheckBeforeSend_AddRq = CheckBeforeSend_AddRq + "To add an ItemSalesTaxRef record, you need to enter the ListID or the FullName."
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CheckBeforeSend_AddRq. ItemSalesTaxRefRet", gMyName)
            NewError("ItemSalesTaxRefRet", "CheckBeforeSend_AddRq", ex.Message, "")
            Return ex.Message
        End Try

    End Function


    ''' <summary>
    ''' Writes only when an identifier exists, and ListID takes precedence. For example, ListID "X"
    ''' with FullName "Y" writes only the ListID. As a Sub it returns nothing, so errors are just
    ''' logged and the parent's loop goes on to the next reference.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try

            Dim xbldr As XMLBLDR = gXmlBuilder


            If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then

                xbldr.OpenAggregateOnly(TableNameQB, "", "", "")
                If ItemSalesTaxRef_ListID <> "" Then xbldr.CreateElement("ListID", ItemSalesTaxRef_ListID)
                ' FullName is written only when there is no ListID, so the aggregate never carries
                ' both.
                If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then xbldr.CreateElement("FullName", ItemSalesTaxRef_FullName)
                xbldr.EndAggregate(TableNameQB)

            End If

            xbldr = Nothing

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXmlAddRq. ItemSalesTaxRefRet", gMyName)
            NewError("ItemSalesTaxRefRet", "BuildXmlAddRq", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Produces the same ItemSalesTaxRef aggregate as BuildXml_AddRq, with the same ListID
    ''' precedence.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            Dim xbldr As XMLBLDR = gXmlBuilder

            If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then

                xbldr.OpenAggregateOnly(TableNameQB, "", "", "")
                If ItemSalesTaxRef_ListID <> "" Then xbldr.CreateElement("ListID", ItemSalesTaxRef_ListID)
                If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then xbldr.CreateElement("FullName", ItemSalesTaxRef_FullName)
                xbldr.EndAggregate(TableNameQB)

            End If

            xbldr = Nothing

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_ModRq. ItemSalesTaxRefRet", gMyName)
            NewError("ItemSalesTaxRefRet", "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub


End Class
