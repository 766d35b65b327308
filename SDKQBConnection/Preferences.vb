''' <summary>
''' The company preferences that the record classes check before they write a field. Populate
''' runs at connect and reads them from QuickBooks; until then each is False.
''' </summary>
Public Class Preferences

    ''' <summary>
    ''' These flags are Shared, so one set serves the whole process. PurchaseOrder reads
    ''' IsMultiCurrencyOn to decide whether ExchangeRate is written.
    ''' </summary>
    Public Shared IsMultiCurrencyOn As Boolean = False
    Public Shared IsMultiLocationInventoryEnabled As Boolean = False
    Public Shared IsPersonalDataAccessAllowed As Boolean = False

    Public Shared Function Populate() As Boolean
        Try
            ' Replaces gXmlBuilder with a new XMLBLDR, so a request being built in the old one is
            ' lost; run this before any record builds its body.
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly("PreferencesQueryRq")
            gXmlBuilder.EndAggregate("PreferencesQueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
            ' An empty response returns False and leaves the three flags at their earlier values.
            If gResponse = "" Then Return False

            GetAttributes("Preferences")
            If gStatusCode <> "0" Then
                glog.LogEntry(gError, "Error querying Preferences. " & gStatusMessage, gMyName, False)
                Return False
            End If

            Dim doc As New Xml.XmlDocument
            doc.LoadXml(gResponse)
            Dim PreferencesRet As Xml.XmlNode = doc.SelectSingleNode("//PreferencesRet")
            If PreferencesRet Is Nothing Then Return False
            IsMultiCurrencyOn = IsTrue(PreferencesRet, "./MultiCurrencyPreferences/IsMultiCurrencyOn")
            IsMultiLocationInventoryEnabled = IsTrue(PreferencesRet, "./MultiLocationInventoryPreferences/IsMultiLocationInventoryEnabled")
            IsPersonalDataAccessAllowed = IsTrue(PreferencesRet, "./CurrentAppAccessRights/IsPersonalDataAccessAllowed")
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: Preferences.Populate", gMyName, False)
            Return False
        End Try
    End Function

    Private Shared Function IsTrue(ByVal _node As Xml.XmlNode, ByVal _path As String) As Boolean
        Dim valueNode As Xml.XmlNode = _node.SelectSingleNode(_path)
        ' Only the exact text "true" counts. "True", "1" or a missing node all give False.
        Return valueNode IsNot Nothing AndAlso valueNode.InnerText = "true"
    End Function

End Class
