' Parses a credit card charge response XML by choosing the add, modify or query response element
' and passing each CreditCardChargeRet node to WalkCreditCardChargeRet, which fills the caller's
' list.
Imports System.Xml
Partial Public Class CreditCardCharges
    '***************************************************************************************************

#Region "CreditCardCharge QuickBooks functions"
    Private Sub WalkCreditCardChargeQueryRs(_creditCardChargeList As List(Of CreditCardCharge), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            If gCancel Then Exit Sub
            Dim objResponseXMLDoc As New XmlDocument
            ' A non-empty response argument takes precedence; an empty one falls back to the
            ' shared gResponse.
            If _Response <> "" Then
                objResponseXMLDoc.LoadXml(_Response)
            Else
                objResponseXMLDoc.LoadXml(gResponse)
            End If
            Dim oResponseList As XmlNodeList
            ' If both flags are set, _AddRs wins; with neither set, the query response is read.
            If _AddRs Then
                oResponseList = objResponseXMLDoc.GetElementsByTagName("CreditCardChargeAddRs")
            ElseIf _ModRs Then
                oResponseList = objResponseXMLDoc.GetElementsByTagName("CreditCardChargeModRs")
            Else
                oResponseList = objResponseXMLDoc.GetElementsByTagName("CreditCardChargeQueryRs")
            End If

            If oResponseList.Count > 0 Then
                gResponseNode = oResponseList.Item(0)
                ' A negative gStatusCode stops parsing before any record is read; a non-numeric
                ' value throws and is caught below.
                If Convert.ToInt32(gStatusCode) < 0 Then Exit Sub
                ' The "//" path searches the whole document, not only gResponseNode.
                Dim oNodeList As XmlNodeList = gResponseNode.SelectNodes("//CreditCardChargeRet")
                For i As Integer = 0 To oNodeList.Count - 1
                    ' A cancel stops mid-list, and records already added stay in the list.
                    If gCancel Then Exit Sub
                    Dim objResponseNode As XmlNode = oNodeList.Item(i)
                    WalkCreditCardChargeRet(objResponseNode, _creditCardChargeList)
                Next
            End If

        Catch ex As Exception
            ' Errors are logged and recorded but not rethrown, so the caller may get a partial
            ' list.
            glog.LogEntry(gError, "Error Parsing CreditCardCharge Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkCreditCardChargeQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region
End Class
