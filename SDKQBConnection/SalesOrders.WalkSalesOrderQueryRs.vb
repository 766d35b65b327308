' Parses a sales order response XML into the caller's list: it loads the given or shared response
' text, takes the first add, modify or query response element, and passes each SalesOrderRet child
' to WalkSalesOrderRet, stopping when gCancel is set.
Imports System.Xml
Partial Public Class SalesOrders

#Region "Walk Response Result"

    Private Sub WalkSalesOrderQueryRs(ByVal _salesOrderList As List(Of SalesOrder), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            If gCancel = True Then
                Return
            End If
            Dim oXMLDoc As New XmlDocument
            ' An empty _Response falls back to gResponse, which must already hold the response
            ' text.
            If _Response <> "" Then
                oXMLDoc.LoadXml(_Response)
            Else
                oXMLDoc.LoadXml(gResponse)
            End If

            Dim _ResponseList As XmlNodeList
            ' _AddRs wins if both flags are True; with neither, the query tag is used.
            If _AddRs = True Then
                _ResponseList = oXMLDoc.GetElementsByTagName("SalesOrderAddRs")
            ElseIf _ModRs = True Then
                _ResponseList = oXMLDoc.GetElementsByTagName("SalesOrderModRs")
            Else
                _ResponseList = oXMLDoc.GetElementsByTagName("SalesOrderQueryRs")
            End If
            If _ResponseList.Count > 0 Then
                gResponseNode = _ResponseList.Item(0)
                ' gResponseNode is set before this check, so it changes even when a negative
                ' status stops parsing.
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Return
                End If

                ' Only the orders under gResponseNode are read.
                Dim nodeList As XmlNodeList = gResponseNode.SelectNodes("SalesOrderRet")

                Dim rCount As Integer
                For rCount = 0 To nodeList.Count - 1
                    ' Orders already walked stay in the list when cancelled mid-loop.
                    If gCancel = True Then
                        Return
                    End If
                    Dim rNode As XmlNode = nodeList.Item(rCount)
                    WalkSalesOrderRet(rNode, _salesOrderList)
                Next
            End If
        Catch ex As Exception
            ' Any failure, including malformed XML, is logged and recorded, not rethrown.
            glog.LogEntry(gError, "Error Parsing SalesOrder Table." + ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkSalesOrderQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region

End Class
