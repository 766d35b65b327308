' Reads an item receipt add, modify or query response from XML and passes each ItemReceiptRet
' element, with the caller's list, to WalkItemReceiptRet. The globals gResponse, gStatusCode,
' gResponseNode and gCancel supply input, status and cancellation.
Option Strict Off
Option Explicit On
Imports System.Xml
Partial Public Class ItemReceipts

    'QuickBooks Table Name


#Region "Item Receipt Add - Query - Walk Function"
    Private Sub WalkItemReceiptQueryRs(ByVal _itemReceiptList As List(Of ItemReceipt), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            If gCancel = True Then Exit Sub
            'Declare local variables
            Dim xmlDoc As New XmlDocument
            'Load the response XML
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                ' With no response string passed in, the global gResponse is parsed instead.
                xmlDoc.LoadXml(gResponse)
            End If

            Dim xmlList As XmlNodeList
            'Get the inner results of the ItemReceiptQueryRs node
            If _AddRs = True Then
                ' _AddRs takes precedence over _ModRs; with neither set, query results are read.
                xmlList = xmlDoc.GetElementsByTagName("ItemReceiptAddRs")
            ElseIf _ModRs = True Then
                xmlList = xmlDoc.GetElementsByTagName("ItemReceiptModRs")
            Else
                xmlList = xmlDoc.GetElementsByTagName("ItemReceiptQueryRs")
            End If
            If xmlList.Count > 0 Then
                ' Only the first matching response element is walked, and only when gStatusCode is
                ' not negative.
                gResponseNode = xmlList.Item(0)
                'Check the status code of the response to ensure that no error occurred
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    'Get the list of Item Receipts returned
                    Dim ItemReceiptList As XmlNodeList = gResponseNode.SelectNodes("ItemReceiptRet")
                    For i As Integer = 0 To ItemReceiptList.Count - 1
                        ' Cancellation is rechecked before each receipt, so a cancel stops the
                        ' walk between receipts.
                        If gCancel = True Then Exit Sub
                        Dim node As XmlNode = ItemReceiptList.Item(i)

                        Call WalkItemReceiptRet(node, _itemReceiptList)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Any parse or conversion failure is logged and recorded rather than passed to the
            ' caller.
            glog.LogEntry(gError, "Error Parsing ItemReceipt Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemReceipQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region

End Class
