''' <summary>
''' One ship-to address of a customer (at most 50 per customer in QuickBooks), keyed to the customer
''' by PARENT_IDKEY.
''' </summary>
Public Class ShipToAddressRet

    Public Name As String = ""
    Public Addr1 As String = ""
    Public Addr2 As String = ""
    Public Addr3 As String = ""
    Public Addr4 As String = ""
    Public Addr5 As String = ""
    Public City As String = ""
    Public State As String = ""
    Public PostalCode As String = ""
    Public Country As String = ""
    Public Notes As String = ""
    Public DefaultShipTo As String = ""
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Copies one child row. DBNull becomes "" (SeqNum -1). On a missing column or a bad SeqNum the error
    ''' is logged and the fields already read keep their new values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("Addr1")) Then Addr1 = "" Else Addr1 = dr("Addr1")
            If IsDBNull(dr("Addr2")) Then Addr2 = "" Else Addr2 = dr("Addr2")
            If IsDBNull(dr("Addr3")) Then Addr3 = "" Else Addr3 = dr("Addr3")
            If IsDBNull(dr("Addr4")) Then Addr4 = "" Else Addr4 = dr("Addr4")
            If IsDBNull(dr("Addr5")) Then Addr5 = "" Else Addr5 = dr("Addr5")
            If IsDBNull(dr("City")) Then City = "" Else City = dr("City")
            If IsDBNull(dr("State")) Then State = "" Else State = dr("State")
            If IsDBNull(dr("PostalCode")) Then PostalCode = "" Else PostalCode = dr("PostalCode")
            If IsDBNull(dr("Country")) Then Country = "" Else Country = dr("Country")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("DefaultShipTo")) Then DefaultShipTo = "" Else DefaultShipTo = dr("DefaultShipTo")
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ShipToAddressRet", gMyName, False)
            NewError("ShipToAddressRet", "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one ShipToAddress aggregate into gXmlBuilder while the customer add or modify is open.
    ''' QuickBooks needs the Name, so an address without one is left out.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            If Name = "" Then Exit Sub
            With gXmlBuilder
                .OpenAggregateOnly("ShipToAddress", "", "", "")
                .CreateElement("Name", Name)
                If Addr1 <> "" Then .CreateElement("Addr1", Addr1)
                If Addr2 <> "" Then .CreateElement("Addr2", Addr2)
                If Addr3 <> "" Then .CreateElement("Addr3", Addr3)
                If Addr4 <> "" Then .CreateElement("Addr4", Addr4)
                If Addr5 <> "" Then .CreateElement("Addr5", Addr5)
                If City <> "" Then .CreateElement("City", City)
                If State <> "" Then .CreateElement("State", State)
                If PostalCode <> "" Then .CreateElement("PostalCode", PostalCode)
                If Country <> "" Then .CreateElement("Country", Country)
                ' The walker stores the Note element in Notes.
                If Notes <> "" Then .CreateElement("Note", Notes)
                If DefaultShipTo <> "" Then .CreateElement("DefaultShipTo", .QBFormatBoolean(DefaultShipTo))
                .EndAggregate("ShipToAddress")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ShipToAddressRet", gMyName, False)
            NewError("ShipToAddressRet", "BuildXml_AddRq", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
