''' <summary>
''' One vehicle trip: the vehicle, the dates and the miles (odometer readings or TotalMiles).
''' </summary>
Public Class VehicleMileage

    ''' <summary>
    ''' Every field is a string and "" means not set; BuildXml_AddRq writes none of TxnID,
    ''' TimeCreated, TimeModified or EditSequence, which are only read from the row.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public VehicleRef_ListID As String = ""
    Public VehicleRef_FullName As String = ""
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public TripStartDate As String = ""
    Public TripEndDate As String = ""
    Public OdometerStart As String = ""
    Public OdometerEnd As String = ""
    Public TotalMiles As String = ""
    Public Notes As String = ""
    Public BillableStatus As String = ""
    ''' <summary>
    ''' StandardMileageRate, StandardMileageTotalAmount, BillableRate and BillableAmount are copied
    ''' from the row, but BuildXml_AddRq never writes them.
    ''' </summary>
    Public StandardMileageRate As String = ""
    Public StandardMileageTotalAmount As String = ""
    Public BillableRate As String = ""
    Public BillableAmount As String = ""
    ''' <summary>
    ''' UserData and Operation come from the row only and never go into the XML.
    ''' </summary>
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row of the table. DBNull becomes "", which the XML builders treat as not set. A
    ''' missing column throws: the error is logged and the fields after it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' dr is indexed by column name at run time, so any row object whose default member
            ' takes a column name will do; if this first lookup throws, gIDKEYUpdating has not
            ' been set yet and the Catch logs whatever key it held before.
            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' Set right after the key, so an error on a later column is logged against this
            ' record.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("VehicleRef_ListID")) Then VehicleRef_ListID = "" Else VehicleRef_ListID = dr("VehicleRef_ListID")
            If IsDBNull(dr("VehicleRef_FullName")) Then VehicleRef_FullName = "" Else VehicleRef_FullName = dr("VehicleRef_FullName")
            If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If IsDBNull(dr("ItemRef_ListID")) Then ItemRef_ListID = "" Else ItemRef_ListID = dr("ItemRef_ListID")
            If IsDBNull(dr("ItemRef_FullName")) Then ItemRef_FullName = "" Else ItemRef_FullName = dr("ItemRef_FullName")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("TripStartDate")) Then TripStartDate = "" Else TripStartDate = dr("TripStartDate")
            If IsDBNull(dr("TripEndDate")) Then TripEndDate = "" Else TripEndDate = dr("TripEndDate")
            If IsDBNull(dr("OdometerStart")) Then OdometerStart = "" Else OdometerStart = dr("OdometerStart")
            If IsDBNull(dr("OdometerEnd")) Then OdometerEnd = "" Else OdometerEnd = dr("OdometerEnd")
            If IsDBNull(dr("TotalMiles")) Then TotalMiles = "" Else TotalMiles = dr("TotalMiles")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("BillableStatus")) Then BillableStatus = "" Else BillableStatus = dr("BillableStatus")
            If IsDBNull(dr("StandardMileageRate")) Then StandardMileageRate = "" Else StandardMileageRate = dr("StandardMileageRate")
            If IsDBNull(dr("StandardMileageTotalAmount")) Then StandardMileageTotalAmount = "" Else StandardMileageTotalAmount = dr("StandardMileageTotalAmount")
            If IsDBNull(dr("BillableRate")) Then BillableRate = "" Else BillableRate = dr("BillableRate")
            If IsDBNull(dr("BillableAmount")) Then BillableAmount = "" Else BillableAmount = dr("BillableAmount")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Stored in lowercase, so "Add" becomes "add" for the Operation checks.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' The log and NewError entry use gIDKEYUpdating, which at this point names this record
            ' for any failure after the TxnID column.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. VehicleMileage: " & gIDKEYUpdating, gMyName, False)
            NewError("VehicleMileage", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the trip can be added: it needs the vehicle and either TotalMiles or both odometer
    ''' readings.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim msg As String = ""
            ' Both checks run and their messages are joined with no separator, so a row with no
            ' vehicle and no miles gets both sentences back to back.
            If VehicleRef_ListID = "" And VehicleRef_FullName = "" Then msg &= "To add a VehicleMileage record, you need to enter a vehicle ListID or FullName."
            ' TotalMiles alone is enough; without it both readings are needed. For example,
            ' OdometerStart "100" with OdometerEnd "" and TotalMiles "" fails. The values are not
            ' checked to be numbers here, so "12 mi" passes and fails later in Decimal.Parse.
            If TotalMiles = "" And (OdometerStart = "" _
                    Or OdometerEnd = "") Then msg &= "To add a VehicleMileage record, you need to enter TotalMiles or OdometerStart and OdometerEnd."
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. VehicleMileage: " & gIDKEYUpdating, gMyName, False)
            NewError("VehicleMileage", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            ' Returning the exception text makes the result non-empty, so a caller that tests for
            ' "" treats the check as failed.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the body of the add request into the shared gXmlBuilder,
    ''' inside the aggregate BuildXmlTableHeaderAddRq opened, in qbXML schema order; empty fields are left
    ''' out. Returns "" on success, else the exception message (the request is then not sent).
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' Unlike VendorCredit, ListID and FullName are both written when both are set, in
                ' that order.
                If VehicleRef_ListID <> "" Or VehicleRef_FullName <> "" Then
                    .OpenAggregateOnly("VehicleRef", "", "", "")
                    If VehicleRef_ListID <> "" Then .CreateElement("ListID", VehicleRef_ListID)
                    If VehicleRef_FullName <> "" Then .CreateElement("FullName", VehicleRef_FullName)
                    .EndAggregate("VehicleRef")
                End If
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                ' QBFormatDate runs twice with the same input; when it gives "", the date element
                ' is left out rather than sent empty, and the add still goes ahead.
                If TripStartDate <> "" AndAlso .QBFormatDate(TripStartDate) <> "" Then .CreateElement("TripStartDate", .QBFormatDate(TripStartDate))
                If TripEndDate <> "" AndAlso .QBFormatDate(TripEndDate) <> "" Then .CreateElement("TripEndDate", .QBFormatDate(TripEndDate))
                ' Decimal.Parse uses the current culture and throws on text that is not a number.
                ' The Catch then returns the message after the elements above have already been
                ' written to gXmlBuilder.
                If OdometerStart <> "" Then .CreateElement("OdometerStart", .QBFormatDecimal(Decimal.Parse(OdometerStart)))
                If OdometerEnd <> "" Then .CreateElement("OdometerEnd", .QBFormatDecimal(Decimal.Parse(OdometerEnd)))
                ' TotalMiles is written even when both odometer readings are also present; nothing
                ' here checks that they agree.
                If TotalMiles <> "" Then .CreateElement("TotalMiles", .QBFormatDecimal(Decimal.Parse(TotalMiles)))
                If Notes <> "" Then .CreateElement("Notes", Notes)
                ' BillableStatus is passed as stored, with no formatting or check of its value.
                If BillableStatus <> "" Then .CreateElement("BillableStatus", BillableStatus)
            End With
            ' An empty string means success.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. VehicleMileage: " & gIDKEYUpdating, gMyName, False)
            NewError("VehicleMileage", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            ' A non-empty result tells the caller to stop before sending the request.
            Return ex.Message
        End Try
    End Function

End Class
