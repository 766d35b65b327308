' Loads an XML response (the argument, or the shared gResponse when the argument is empty) and
' makes the first add, mod or query response element the shared gResponseNode. Each
' SalesReceiptRet child of that node goes, in order, to WalkSalesReceiptRet with the caller's
' list. Exceptions are logged and passed to NewError, not rethrown.
Imports System.Xml

Partial Public Class SalesReceipts

    Private Sub WalkSalesReceiptQueryRs(_salesReceiptList As List(Of SalesReceipt), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try

            If gCancel Then
                Return
            End If
            Dim aXmlDoc As New XmlDocument()
            If _Response <> "" Then
                aXmlDoc.LoadXml(_Response)
            Else
                aXmlDoc.LoadXml(gResponse)
            End If
            Dim aEnvNodeList As XmlNodeList
            ' _AddRs wins when both flags are True; with neither set, the query response is read.
            If _AddRs Then
                aEnvNodeList = aXmlDoc.GetElementsByTagName("SalesReceiptAddRs")
            ElseIf _ModRs Then
                aEnvNodeList = aXmlDoc.GetElementsByTagName("SalesReceiptModRs")
            Else
                aEnvNodeList = aXmlDoc.GetElementsByTagName("SalesReceiptQueryRs")
            End If

            If aEnvNodeList.Count > 0 Then
                gResponseNode = aEnvNodeList.Item(0)
                ' A negative gStatusCode returns before any receipt is read, yet gResponseNode
                ' stays set; a non-numeric value throws into the Catch.
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Return
                End If

                ' Only the receipts under gResponseNode are read.
                Dim aTxnNodeList As XmlNodeList = gResponseNode.SelectNodes("SalesReceiptRet")
                Dim iTxn As Integer
                For iTxn = 0 To aTxnNodeList.Count - 1
                    ' Cancelling partway leaves already-walked receipts in the list.
                    If gCancel Then
                        Return
                    End If
                    Dim aTxn As XmlNode = aTxnNodeList.Item(iTxn)
                    WalkSalesReceiptRet(aTxn, _salesReceiptList)
                Next


            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing SalesReceipt Table." + ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkSalesReceiptQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
