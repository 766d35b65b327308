' Parses an XML invoice response into _invoiceList by picking the add, modify or query response
' element and passing each InvoiceRet node under it to WalkInvoiceRet. When no response text is
' passed, it reads the shared gResponse. It also sets the shared gResponseNode and reads
' gStatusCode and gCancel.
Imports System.Xml
Partial Public Class Invoices

#Region "Constructors"
#End Region

#Region "Methods"

    Private Sub WalkInvoiceQueryRs(_invoiceList As List(Of Invoice), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try

            If gCancel = True Then Return

            ' 9/16/2010
            Dim responseDoc As New XmlDocument
            If _Response <> "" Then
                'create a document to walk the response
                responseDoc.LoadXml(_Response)
            Else
                responseDoc.LoadXml(gResponse)
            End If

            'Get the node list
            Dim getInvoiceNodes As XmlNodeList
            ' _AddRs is tested before _ModRs, so if both are true only InvoiceAddRs is read; with
            ' neither set, InvoiceQueryRs is used.
            If _AddRs Then
                getInvoiceNodes = responseDoc.GetElementsByTagName("InvoiceAddRs")
            ElseIf _ModRs Then
                getInvoiceNodes = responseDoc.GetElementsByTagName("InvoiceModRs")
            Else : getInvoiceNodes = responseDoc.GetElementsByTagName("InvoiceQueryRs")
            End If
            Dim cnNodeCount As Integer = getInvoiceNodes.Count()

            ' With no matching element, the list is left unchanged.
            If cnNodeCount > 0 Then
                ' Only the first response element is kept, and only its InvoiceRet nodes are read.
                gResponseNode = getInvoiceNodes.Item(0)

                'gResponseNode = node atInvoiceQueryRs
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    'Get child node list
                    Dim getInvoiceList As XmlNodeList = gResponseNode.SelectNodes(".//" & "InvoiceRet")

                    'Loop through the InvoiceRet nodes
                    For countd As Integer = 0 To getInvoiceList.Count - 1
                        ' A cancel mid-loop returns at once, and invoices already added stay in
                        ' the list.
                        If gCancel = True Then Return
                        Dim invoiceRet As XmlNode = getInvoiceList.Item(countd)
                        'Parse the  nodes
                        WalkInvoiceRet(invoiceRet, _invoiceList)
                    Next countd
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and recorded rather than rethrown, so the caller may receive a
            ' partially filled list.
            glog.LogEntry(gError, "Error Parsing Invoice Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkInvoiceQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region

End Class
