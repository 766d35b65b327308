''' <summary>
''' The QuickBooks program the session runs on. Populate runs at connect and sets the edition
''' flags gQBCA, gQBUK and gQBAU from the host's country.
''' </summary>
Public Class Host

    Public Shared Function Populate() As Boolean
        Try
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly("HostQueryRq")
            gXmlBuilder.EndAggregate("HostQueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
            If gResponse = "" Then Return False

            GetAttributes("Host")
            If gStatusCode <> "0" Then
                glog.LogEntry(gError, "Error querying Host. " & gStatusMessage, gMyName, False)
                Return False
            End If

            Dim doc As New Xml.XmlDocument
            doc.LoadXml(gResponse)
            Dim Country As Xml.XmlNode = doc.SelectSingleNode("//HostRet/Country")
            If Country Is Nothing Then Return False
            gQBCA = (Country.InnerText = "CA")
            gQBUK = (Country.InnerText = "UK")
            gQBAU = (Country.InnerText = "AU")
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: Host.Populate", gMyName, False)
            Return False
        End Try
    End Function

End Class
