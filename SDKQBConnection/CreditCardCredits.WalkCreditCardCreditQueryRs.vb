' Loads a CreditCardCredit response from _Response, or from the shared gResponse when that is
' empty, selects the add, modify or query response element, and passes each CreditCardCreditRet
' node with the caller's list to WalkCreditCardCreditRet. gCancel stops the walk early; exceptions
' are logged and recorded through NewError, not rethrown.
Imports System.Collections.Generic
Imports System.Xml
Imports Enumerations

Partial Public Class CreditCardCredits

#Region "Queries"

    Private Sub WalkCreditCardCreditQueryRs(ByVal _creditCardCreditList As List(Of CreditCardCredit), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            If gCancel = True Then
                Exit Sub
            End If
            Dim qbXMLRp As XmlDocument = New XmlDocument
            If _Response = "" Then
                qbXMLRp.LoadXml(gResponse)
            Else
                qbXMLRp.LoadXml(_Response)
            End If
            Dim oInvoiceRetList As XmlNodeList
            ' _AddRs wins when both flags are True.
            If _AddRs = True Then
                oInvoiceRetList = qbXMLRp.GetElementsByTagName("CreditCardCreditAddRs")
            ElseIf _ModRs = True Then
                oInvoiceRetList = qbXMLRp.GetElementsByTagName("CreditCardCreditModRs")
            Else
                oInvoiceRetList = qbXMLRp.GetElementsByTagName("CreditCardCreditQueryRs")
            End If

            If oInvoiceRetList.Count > 0 Then
                ' Only the first matching response element is used.
                gResponseNode = oInvoiceRetList.Item(0)
                ' A negative shared gStatusCode skips every record; a non-numeric one throws and
                ' lands in the Catch.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    ' The leading // searches the whole document, not only gResponseNode.
                    Dim invoiceNodeList As XmlNodeList = gResponseNode.SelectNodes("//CreditCardCreditRet")
                    For iCustomerRet As Integer = 0 To invoiceNodeList.Count - 1
                        ' Checked per record so cancelling takes effect mid-list.
                        If gCancel = True Then
                            Exit Sub
                        End If
                        Dim invoiceNode As XmlNode = invoiceNodeList.Item(iCustomerRet)
                        WalkCreditCardCreditRet(invoiceNode, _creditCardCreditList)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing CreditCardCredit Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkCreditCardCreditQueryRs", ex.Message, "", Nothing)
            Exit Sub
        End Try
    End Sub

#End Region

End Class
