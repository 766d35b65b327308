' Loads a credit memo response as XML, either from the passed string or from gResponse, and picks
' the add, modify or query response element by the flags. The first such element is stored in
' gResponseNode, parsing stops when gStatusCode is negative, and each CreditMemoRet goes to
' WalkCreditMemoRet, which works with the caller's list.
Imports Enumerations
Imports System.Xml
Partial Public Class CreditMemos
#Region " Credit Memo Queries "

    Private Sub WalkCreditMemoQueryRs(ByVal _creditMemoList As List(Of CreditMemo), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            If gCancel = True Then
                Exit Sub
            End If


            Dim xmlDoc As New XmlDocument()
            ' An empty argument means the shared gResponse is parsed instead.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            Dim oResponseList As XmlNodeList
            'get the Query response list
            If _AddRs Then
                oResponseList = xmlDoc.GetElementsByTagName("CreditMemoAddRs")
            ElseIf _ModRs Then
                oResponseList = xmlDoc.GetElementsByTagName("CreditMemoModRs")
            Else
                oResponseList = xmlDoc.GetElementsByTagName("CreditMemoQueryRs")
            End If
            If oResponseList.Count > 0 Then
                gResponseNode = oResponseList.Item(0)
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                End If
                ' The leading "//" makes the XPath search the whole document, not only the first
                ' response element.
                Dim Qlist As XmlNodeList = gResponseNode.SelectNodes("//CreditMemoRet")
                Dim iQueueIndex As Integer
                For iQueueIndex = 0 To Qlist.Count - 1
                    If gCancel = True Then
                        Exit Sub
                    End If
                    Dim oNode As XmlNode = Qlist.Item(iQueueIndex)
                    WalkCreditMemoRet(oNode, _creditMemoList)
                Next
            End If
        Catch ex As Exception
            ' Errors are logged and recorded but not rethrown, so the caller keeps whatever the
            ' list already holds.
            glog.LogEntry(gError, "Error Parsing CreditMemo Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkCreditMemoQueryRs", ex.Message, "", Nothing)
        End Try

    End Sub
#End Region
End Class
