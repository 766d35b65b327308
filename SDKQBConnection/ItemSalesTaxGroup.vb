' Holds one sales-tax group item and turns it into request XML. SetDataFromDB fills the fields
' from a data row and turns nulls into empty strings. The CheckBeforeSend functions return an
' empty string when the record can be sent as an add or modify request, or else the joined error
' text. The BuildXml functions append this record's elements to the shared gXmlBuilder, then let
' each ItemSalesTaxRefRet in itemSalesTaxRefRetList append its reference. They neither open nor
' close an enclosing aggregate, so the caller frames the request. Each method logs failures under
' gIDKEYUpdating, which is set while loading.
Imports System.Data
Imports System.Data.SqlClient

Public Class ItemSalesTaxGroup

    ' Define properties here

    Public itemSalesTaxRefRetList As New List(Of ItemSalesTaxRefRet)

    ''' <summary>
    ''' Every field is kept as a string, and an empty string means "not set", so the BuildXml
    ''' functions skip that element.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public BarCodeValue As String = ""
    Public IsActive As String = ""
    Public ItemDesc As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' dr is late-bound and each column is read by name. If a column is missing, the exception is
    ''' caught and the fields not yet read keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr)

        Try

            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If

            ' Set right after ListID and before the other columns, so errors logged later in this
            ' or other methods name this record.
            gIDKEYUpdating = ListID

            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If
            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If

            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If

            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = dr("Name")
            End If

            If IsDBNull(dr("BarCodeValue")) Then
                BarCodeValue = ""
            Else
                BarCodeValue = dr("BarCodeValue")
            End If

            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If

            If IsDBNull(dr("ItemDesc")) Then
                ItemDesc = ""
            Else
                ItemDesc = dr("ItemDesc")
            End If

            If IsDBNull(dr("ExternalGUID")) Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr("ExternalGUID")
            End If

            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Stored in lowercase, so "ADD" becomes "add".
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. ItemSalesTaxGroup: " + gIDKEYUpdating, gMyName)
            NewError("ItemSalesTaxGroup", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' An empty return means the record passes. Any other text is the reason it does not.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try

            CheckBeforeSend_AddRq = ""

            If Name = "" Then
                CheckBeforeSend_AddRq = CheckBeforeSend_AddRq + "To add an ItemSalesTaxGroup record, you need to enter a name."
            End If


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CheckBeforeSend_AddRq. ItemSalesTaxGroup: " + gIDKEYUpdating, gMyName)
            NewError("ItemSalesTaxGroup", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    Public Function CheckBeforeSend_ModRq() As String
        Try

            CheckBeforeSend_ModRq = ""

            ' Both checks always run and their messages are joined with no separator. For example,
            ' an empty ListID and an empty EditSequence give two sentences back to back.
            If ListID = "" Then
                CheckBeforeSend_ModRq = CheckBeforeSend_ModRq + "To update an ItemSalesTaxGroup record, you have to provide a valid ListID."
            End If

            If EditSequence = "" Then
                CheckBeforeSend_ModRq = CheckBeforeSend_ModRq + "To update an ItemSalesTaxGroup record, you have to provide a valid EditSequence."
            End If


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ".Method : CheckBeforeSend_ModRq. ItemSalesTaxGroup: " + gIDKEYUpdating, gMyName)
            NewError("ItemSalesTaxGroup", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The order of the CreateElement calls fixes the element order in the XML. The return is "" on
    ''' success or the exception message on failure.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try

            Dim xbldr As XMLBLDR = gXmlBuilder

            If Name <> "" Then xbldr.CreateElement("Name", Name)

            If BarCodeValue <> "" Then
                ' BarCodeValue is nested inside a BarCode aggregate, and the open and end calls
                ' must pair.
                xbldr.OpenAggregateOnly("BarCode", "", "", "")
                xbldr.CreateElement("BarCodeValue", BarCodeValue)
                xbldr.EndAggregate("BarCode")
            End If

            ' IsActive is passed through QBFormatBoolean rather than written as stored.
            If IsActive <> "" Then xbldr.CreateElement("IsActive", xbldr.QBFormatBoolean(IsActive))
            If ItemDesc <> "" Then xbldr.CreateElement("ItemDesc", ItemDesc)

            If ExternalGUID <> "" Then xbldr.CreateElement("ExternalGUID", ExternalGUID)

            ' The sort runs before the loop so children are written in SeqNum order. Otherwise
            ' they keep their list order.
            If gSortRecordsBySeqNum = True Then
                SortItemSalesTaxRefRetBySeqNum()
            End If

            For Each yitem In itemSalesTaxRefRetList
                yitem.BuildXml_AddRq()
            Next

            ' Only the local reference is cleared. The shared builder keeps what was appended.
            xbldr = Nothing

            Return ""


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXmlAddRq. ItemSalesTaxGroup: " + gIDKEYUpdating, gMyName)
            NewError("ItemSalesTaxGroup", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Matches BuildXml_AddRq but starts with ListID and EditSequence, and it does not write
    ''' ExternalGUID.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try

            Dim xbldr As XMLBLDR = gXmlBuilder

            If ListID <> "" Then xbldr.CreateElement("ListID", ListID)
            If EditSequence <> "" Then xbldr.CreateElement("EditSequence", EditSequence)
            If Name <> "" Then xbldr.CreateElement("Name", Name)

            If BarCodeValue <> "" Then
                xbldr.OpenAggregateOnly("BarCode", "", "", "")
                xbldr.CreateElement("BarCodeValue", BarCodeValue)
                xbldr.EndAggregate("BarCode")
            End If


            If IsActive <> "" Then xbldr.CreateElement("IsActive", xbldr.QBFormatBoolean(IsActive))
            If ItemDesc <> "" Then xbldr.CreateElement("ItemDesc", ItemDesc)

            If gSortRecordsBySeqNum = True Then
                SortItemSalesTaxRefRetBySeqNum()
            End If

            For Each yitem In itemSalesTaxRefRetList
                yitem.BuildXml_ModRq()
            Next

            xbldr = Nothing

            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_ModRq. ItemSalesTaxGroup: " + gIDKEYUpdating, gMyName)
            NewError("ItemSalesTaxGroup", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' OrderBy is stable, so equal SeqNums keep their list order, and an unset SeqNum of -1 sorts
    ''' before 0. For example, SeqNums 2, -1, 0 become -1, 0, 2. The field is replaced by the new
    ''' sorted list, and on failure the list is left as it was.
    ''' </summary>
    Private Sub SortItemSalesTaxRefRetBySeqNum()
        Try
            Dim copynodes As List(Of ItemSalesTaxRefRet) = itemSalesTaxRefRetList
            Dim sortedList = copynodes.OrderBy(Function(refRet) refRet.SeqNum).ToList
            itemSalesTaxRefRetList = sortedList

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SortItemSalesTaxRefRetBySeqNum. ItemSalesTaxGroup: " + gIDKEYUpdating, gMyName)
            NewError("ItemSalesTaxGroup", "SortItemLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub


End Class
