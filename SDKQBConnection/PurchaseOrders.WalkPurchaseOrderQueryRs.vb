' Loads an XML response, either the string passed in or the shared gResponse, and picks the add,
' modify or query purchase-order response element. When the shared status code is zero or above,
' it passes each PurchaseOrderRet record to WalkPurchaseOrderRet, which fills the supplied list.
' The shared gCancel flag is checked before parsing and before each record. Any exception is
' logged and recorded instead of being rethrown.
Option Strict Off
Option Explicit On
Imports EDIDB

Partial Public Class PurchaseOrders

    '/// QB Must provide this ////

    Private Sub WalkPurchaseOrderQueryRs(_purchaseOrderList As List(Of PurchaseOrder), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            If gCancel = True Then
                Exit Sub
            End If

            Dim xmlReceiver As New Xml.XmlDocument
            ' An empty _Response makes the code parse the shared gResponse instead.
            If _Response <> "" Then
                xmlReceiver.LoadXml(_Response)
            Else
                xmlReceiver.LoadXml(gResponse)
            End If
            Dim nodeList As Xml.XmlNodeList
            ' If both flags are True, _AddRs wins; if neither is set, the query response is read.
            If _AddRs Then
                nodeList = xmlReceiver.GetElementsByTagName("PurchaseOrderAddRs")
            ElseIf _ModRs Then
                nodeList = xmlReceiver.GetElementsByTagName("PurchaseOrderModRs")
            Else
                nodeList = xmlReceiver.GetElementsByTagName("PurchaseOrderQueryRs")
            End If
            If nodeList.Count > 0 Then
                gResponseNode = nodeList.Item(0)
                ' gStatusCode is only read here; a non-numeric value throws and lands in the
                ' Catch.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The leading // makes this XPath search the whole document, not just
                    ' gResponseNode.
                    Dim xColList As Xml.XmlNodeList = gResponseNode.SelectNodes("//PurchaseOrderRet")
                    Dim cntr As Integer
                    For cntr = 0 To xColList.Count - 1
                        ' Cancelling mid-loop leaves records already added in the list.
                        If gCancel = True Then
                            Exit Sub
                        End If
                        Dim xResultNode As Xml.XmlNode = xColList(cntr)
                        Call WalkPurchaseOrderRet(xResultNode, _purchaseOrderList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing PurchaseOrder Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, NameOf(WalkPurchaseOrderQueryRs), ex.Message, "")
        End Try
    End Sub

End Class
