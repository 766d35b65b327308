' Reads a bill response XML, taken from the argument or else from the shared gResponse, and passes
' each BillRet element to WalkBillRet to fill the caller's list. The flags choose the add, modify
' or query response element, and add wins if both are set.
Imports System.Xml
Partial Public Class Bills


    Private Sub WalkBillQueryRs(ByVal _billList As List(Of Bill), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            If gCancel Then Exit Sub
            Dim pXmlDoc As New XmlDocument
            If _Response <> "" Then
                pXmlDoc.LoadXml(_Response)
            Else
                pXmlDoc.LoadXml(gResponse)
            End If
            Dim pXmlNodeList As XmlNodeList
            If _AddRs Then
                pXmlNodeList = pXmlDoc.GetElementsByTagName("BillAddRs")
            ElseIf _ModRs Then
                pXmlNodeList = pXmlDoc.GetElementsByTagName("BillModRs")
            Else
                pXmlNodeList = pXmlDoc.GetElementsByTagName("BillQueryRs")
            End If
            ' With no matching response element, the list is left unchanged.
            If pXmlNodeList.Count <= 0 Then Exit Sub
            ' Only the first matching element is kept in the shared gResponseNode, even when the
            ' status check then stops.
            gResponseNode = pXmlNodeList.Item(0)
            If Convert.ToInt32(gStatusCode) < 0 Then Exit Sub
            ' The XPath starts with "//", so it finds BillRet elements anywhere in the document,
            ' not just under gResponseNode.
            Dim pXmlNodeRetList As XmlNodeList = gResponseNode.SelectNodes("//BillRet")
            Dim pXmlNodeRet As XmlNode
            Dim i As Integer
            For i = 0 To pXmlNodeRetList.Count - 1
                ' Cancelling mid-loop keeps the bills already added.
                If gCancel Then Exit Sub
                pXmlNodeRet = pXmlNodeRetList.Item(i)
                WalkBillRet(pXmlNodeRet, _billList)
            Next
        Catch ex As Exception
            ' Errors are logged and recorded but not rethrown.
            glog.LogEntry(gError, "Error Parsing Bill Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkBillQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub


End Class
