Imports System.Xml
Imports SDKDatabase.DatabaseHelper

Partial Public Class Checks


#Region "Checks"
    ''' <summary>
    ''' Private function to process Check query response
    ''' </summary>
    ''' <param name="_checkList">List of Check adapters to fill with check query</param>
    ''' <param name="_Response">QuickBooks response to process</param>
    Private Sub WalkCheckQueryRs(ByVal _checkList As List(Of Check), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            If gCancel Then
                Exit Sub
            End If
            Dim OutputXMLDoc As New XmlDocument

            ' An empty response falls back to gResponse.
            If _Response <> "" Then
                OutputXMLDoc.LoadXml(_Response)
            Else
                OutputXMLDoc.LoadXml(gResponse)
            End If

            Dim oNodeList As XmlNodeList

            ' If both flags are set, the add response wins.
            If _AddRs Then
                oNodeList = OutputXMLDoc.GetElementsByTagName("CheckAddRs")
            ElseIf _ModRs Then
                oNodeList = OutputXMLDoc.GetElementsByTagName("CheckModRs")
            Else
                oNodeList = OutputXMLDoc.GetElementsByTagName("CheckQueryRs")
            End If

            ' With no matching response element, nothing is added and no error is recorded.
            If oNodeList.Count > 0 Then

                gResponseNode = oNodeList.Item(0)

                'First check the status code, anything < 0 is an error or warning.
                Dim statusCode As Integer = Convert.ToInt32(gStatusCode)
                If statusCode < 0 Then
                    'this is not an error but there is no data
                    Exit Sub
                End If

                'This function can be either a WalkCheckRet or WalkCheckAddRs or WalkCheckModRs
                'because we can call QBWC with QBXML to do add or mods and it returns a slightly different
                'structure.
                Dim oCheckRetList As XmlNodeList
                ' The leading // searches the whole document, so every CheckRet in the reply is
                ' walked, not only those under gResponseNode.
                oCheckRetList = gResponseNode.SelectNodes("//CheckRet")

                Dim i As Integer
                For i = 0 To oCheckRetList.Count - 1
                    ' Cancelling mid-loop leaves the checks walked so far in the caller's list.
                    If gCancel Then
                        Exit Sub
                    End If
                    Dim oCheckRetNode As XmlNode
                    oCheckRetNode = oCheckRetList.Item(i)
                    Call WalkCheckRet(oCheckRetNode, _checkList)
                Next i

            End If

        Catch exCP As Exception
            ' Malformed XML and parse errors land here and are not rethrown, so the list keeps any
            ' checks added before the failure.
            glog.LogEntry(gError, "Error Parsing Check Table." & exCP.Message, gMyName, False)
            Call NewError(TableNameQB, "WalkCheckQueryRs", exCP.Message, String.Empty, Nothing)
        End Try

    End Sub

#End Region
End Class
