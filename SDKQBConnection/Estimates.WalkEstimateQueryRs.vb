' Parses an estimate add, modify or query response into the caller's Estimate list. Flags pick the
' response element, and the first match is stored in gResponseNode. When gStatusCode is
' non-negative, each EstimateRet beneath it goes to WalkEstimateRet. Parse errors are logged and
' recorded rather than thrown.
Imports System.Xml
Imports SDKDatabase.DLL
Partial Public Class Estimates

#Region "Constants"
#End Region

#Region "Process returned XML"


    Private Sub WalkEstimateQueryRs(_estimateList As List(Of Estimate), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Dim xNl As XmlNodeList
        Dim xNl2 As XmlNodeList
        Dim SubxNode As XmlNode
        Dim i As Integer

        Try
            If gCancel = True Then
                Exit Sub
            End If

            Dim xmlDoc As New XmlDocument
            ' An empty _Response falls back to the shared gResponse text.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            ' _AddRs takes precedence over _ModRs. With neither set, a query response is expected.
            If _AddRs Then
                xNl = xmlDoc.GetElementsByTagName("EstimateAddRs")
            ElseIf _ModRs Then
                xNl = xmlDoc.GetElementsByTagName("EstimateModRs")
            Else
                xNl = xmlDoc.GetElementsByTagName("EstimateQueryRs")
            End If

            If xNl.Count >= 1 Then
                gResponseNode = xNl.Item(0)
                ' A negative status skips parsing and leaves the list unchanged.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' ".//" matches EstimateRet at any depth below the response node, not only
                    ' direct children.
                    xNl2 = gResponseNode.SelectNodes(".//EstimateRet")
                    For i = 0 To xNl2.Count - 1
                        ' Cancelling mid-loop keeps the records already added to the list.
                        If gCancel Then
                            Exit Sub
                        End If
                        SubxNode = xNl2.Item(i)
                        WalkEstimateRet(SubxNode, _estimateList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Estimate Table." & ex.Message, gMyName, False)
            NewError(Estimates.TableNameQB, "WalkEstimateQueryRs", ex.Message, "", Nothing)
        End Try

    End Sub


#End Region
End Class
