' Parses a vendor credit response into the caller's list. It loads the given or global XML, stores
' the first Add, Mod or Query response element in gResponseNode, then passes each VendorCreditRet
' to WalkVendorCreditRet. Exceptions are logged and recorded, not rethrown.
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Xml

Partial Public Class VendorCredits

    Private Sub WalkVendorCreditQueryRs(_vendorCreditList As System.Collections.Generic.List(Of VendorCredit), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            'Obtain a list of subNodes from the VendorCreditQueryRs node
            If gCancel Then Exit Sub
            Dim xmlDoc As New XmlDocument
            ' An empty _Response means the global gResponse is parsed instead.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            Dim nodeList As XmlNodeList 'A list of node
            ' _AddRs is tested first, so it wins if both flags are set.
            If _AddRs Then
                nodeList = xmlDoc.GetElementsByTagName("VendorCreditAddRs")
            ElseIf _ModRs Then
                nodeList = xmlDoc.GetElementsByTagName("VendorCreditModRs")
            Else
                nodeList = xmlDoc.GetElementsByTagName("VendorCreditQueryRs")
            End If
            If nodeList.Count > 0 Then
                gResponseNode = nodeList.Item(0)

                ' A negative status stops before any record is read, and a non-numeric status
                ' throws into the Catch.
                If Convert.ToInt32(gStatusCode) < 0 Then Exit Sub

                ' The leading // searches the whole document, not only gResponseNode.
                Dim vendorCreditRetList As XmlNodeList = gResponseNode.SelectNodes("//VendorCreditRet")
                Dim vendorCreditNode As XmlNode
                For i As Integer = 0 To vendorCreditRetList.Count - 1
                    ' Cancelling mid-loop keeps the records already added to the list.
                    If gCancel Then Exit Sub
                    vendorCreditNode = vendorCreditRetList.Item(i)
                    WalkVendorCreditRet(vendorCreditNode, _vendorCreditList)
                Next

            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing VendorCredit Table." + ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkVendorCreditQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
