''' <summary>
''' One employee with its additional contacts, notes and payroll earnings items.
''' </summary>
Public Class Employee

    ''' <summary>
    ''' Contacts, notes and earnings items are added to these lists from outside the class, and the
    ''' builders write them in list order. When gSortRecordsBySeqNum is set, a builder replaces the
    ''' list with a new sorted list. Any reference taken to the old list object then keeps the old
    ''' order.
    ''' </summary>
    Public additionalContactList As New List(Of AdditionalContact)
    Public additionalNotesRetList As New List(Of AdditionalNotesRet)
    ''' <summary>
    ''' A non-empty earnings list is enough on its own to open the payroll aggregate in both
    ''' builders, even when every other payroll field is empty.
    ''' </summary>
    Public earningsList As New List(Of Earnings)
    ''' <summary>
    ''' In BuildXml_ModRq the ListID is written first and, with EditSequence, names the record to
    ''' update. CheckBeforeSend_ModRq rejects an empty value. SetDataFromDB also copies it into
    ''' gIDKEYUpdating, which tags every log entry and error this class raises.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' EditSequence is sent back unchanged in the update request. An empty value is rejected by
    ''' CheckBeforeSend_ModRq before any XML is built.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    ''' <summary>
    ''' Flag-like values such as IsActive are kept as text and converted by
    ''' gXmlBuilder.QBFormatBoolean only when written. Flags such as Exempt, KeyEmployee, USCitizen
    ''' and Disabled are written exactly as stored.
    ''' </summary>
    Public IsActive As String = ""
    Public Salutation As String = ""
    Public FirstName As String = ""
    Public MiddleName As String = ""
    Public LastName As String = ""
    Public Suffix As String = ""
    Public JobTitle As String = ""
    Public SupervisorRef_ListID As String = ""
    Public SupervisorRef_FullName As String = ""
    Public Department As String = ""
    Public Description As String = ""
    ''' <summary>
    ''' TargetBonus is stored as text and parsed with Decimal.Parse only at build time. For example,
    ''' "1500.50" becomes 1500.50D before QBFormatDecimalTotal formats it. Text that is not a number
    ''' throws inside the builder, so the whole build returns that exception message.
    ''' </summary>
    Public TargetBonus As String = ""
    Public EmployeeAddress_Addr1 As String = ""
    Public EmployeeAddress_Addr2 As String = ""
    Public EmployeeAddress_City As String = ""
    Public EmployeeAddress_State As String = ""
    Public EmployeeAddress_PostalCode As String = ""
    Public EmployeeAddress_Country As String = ""
    Public PrintAs As String = ""
    Public Phone As String = ""
    Public Mobile As String = ""
    Public Pager As String = ""
    Public PagerPIN As String = ""
    Public AltPhone As String = ""
    Public Fax As String = ""
    Public SSN As String = ""
    Public Email As String = ""
    Public EmployeeType As String = ""
    Public Gender As String = ""
    ''' <summary>
    ''' Each date field is passed through QBFormatDate when written. A date that the formatter turns
    ''' into "" is silently left out rather than sent.
    ''' </summary>
    Public HiredDate As String = ""
    Public ReleasedDate As String = ""
    Public BirthDate As String = ""
    Public AccountNumber As String = ""
    Public Notes As String = ""
    Public BillingRateRef_ListID As String = ""
    Public BillingRateRef_FullName As String = ""
    Public EmergContactPrimaryName As String = ""
    Public EmergContactPrimaryValue As String = ""
    Public EmergContactPrimaryRelation As String = ""
    Public EmergContactSecondaryName As String = ""
    Public EmergContactSecondaryValue As String = ""
    Public EmergContactSecondaryRelation As String = ""
    Public PartOrFullTime As String = ""
    Public Exempt As String = ""
    Public KeyEmployee As String = ""
    Public OriginalHireDate As String = ""
    Public AdjustedServiceDate As String = ""
    Public USCitizen As String = ""
    Public Ethnicity As String = ""
    Public Disabled As String = ""
    Public DisabilityDesc As String = ""
    Public OnFile As String = ""
    Public WorkAuthExpireDate As String = ""
    Public USVeteran As String = ""
    Public MilitaryStatus As String = ""
    Public PayPeriod As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    ''' <summary>
    ''' ClearEarnings is compared with the output of QBFormatBoolean only in BuildXml_ModRq. There,
    ''' a value that formats to "true" replaces the whole earnings list with a single ClearEarnings
    ''' element.
    ''' </summary>
    Public ClearEarnings As String = ""
    Public IsUsingTimeDataToCreatePaychecks As String = ""
    Public UseTimeDataToCreatePaychecks As String = ""
    ''' <summary>
    ''' The seven SH_ values are handed as a group to WriteHours to form the SickHours aggregate.
    ''' Any one of them being non-empty is enough to open both EmployeePayrollInfo and SickHours.
    ''' </summary>
    Public SH_HoursAvailable As String = ""
    Public SH_AccrualPeriod As String = ""
    Public SH_HoursAccrued As String = ""
    Public SH_MaximumHours As String = ""
    Public SH_IsResettingHoursEachNewYear As String = ""
    Public SH_HoursUsed As String = ""
    Public SH_AccrualStartDate As String = ""
    ''' <summary>
    ''' The VH_ group goes through WriteHours in the same way as the SH_ group, but for
    ''' VacationHours. VacationHours is always written after SickHours.
    ''' </summary>
    Public VH_HoursAvailable As String = ""
    Public VH_AccrualPeriod As String = ""
    Public VH_HoursAccrued As String = ""
    Public VH_MaximumHours As String = ""
    Public VH_IsResettingHoursEachNewYear As String = ""
    Public VH_HoursUsed As String = ""
    Public VH_AccrualStartDate As String = ""
    Public CustomField1 As String = ""
    Public CustomField2 As String = ""
    Public CustomField3 As String = ""
    Public CustomField4 As String = ""
    Public CustomField5 As String = ""
    Public CustomField6 As String = ""
    Public CustomField7 As String = ""
    Public CustomField8 As String = ""
    Public CustomField9 As String = ""
    Public CustomField10 As String = ""
    Public CustomField11 As String = ""
    Public CustomField12 As String = ""
    Public CustomField13 As String = ""
    Public CustomField14 As String = ""
    Public CustomField15 As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' ExternalGUID is written only by BuildXml_AddRq, as the last element, and only when
    ''' non-empty. SetDataFromDB leaves this field untouched.
    ''' </summary>
    Public ExternalGUID As String = ""
    ''' <summary>
    ''' Operation is only stored here after SetDataFromDB lowercases it. No method in this class
    ''' branches on it.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row of the table. DBNull becomes "", which the XML builders treat as not set. A
    ''' missing column throws: the error is logged and the fields after it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' Every column is read by name through late binding, because dr is typed Object. Any row
        ' object with a string-indexed default property works here, for example a DataRow.
        Try
            ' A non-DBNull value is assigned to a String field by implicit conversion. A numeric
            ' or date column value therefore arrives as its text form, and the builders later
            ' re-parse or re-format it from that text.
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set right after the key, so an error on a later column is logged against this
            ' record.
            gIDKEYUpdating = ListID
            ' TimeCreated and TimeModified are stored for reference only. Neither builder writes
            ' them into a request.
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            ' Name is stored but is not sent by either builder. CheckBeforeSend_AddRq instead
            ' requires FirstName or LastName.
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("Salutation")) Then Salutation = "" Else Salutation = dr("Salutation")
            If IsDBNull(dr("FirstName")) Then FirstName = "" Else FirstName = dr("FirstName")
            If IsDBNull(dr("MiddleName")) Then MiddleName = "" Else MiddleName = dr("MiddleName")
            If IsDBNull(dr("LastName")) Then LastName = "" Else LastName = dr("LastName")
            If IsDBNull(dr("Suffix")) Then Suffix = "" Else Suffix = dr("Suffix")
            If IsDBNull(dr("JobTitle")) Then JobTitle = "" Else JobTitle = dr("JobTitle")
            If IsDBNull(dr("SupervisorRef_ListID")) Then SupervisorRef_ListID = "" Else SupervisorRef_ListID = dr("SupervisorRef_ListID")
            If IsDBNull(dr("SupervisorRef_FullName")) Then SupervisorRef_FullName = "" Else SupervisorRef_FullName = dr("SupervisorRef_FullName")
            If IsDBNull(dr("Department")) Then Department = "" Else Department = dr("Department")
            If IsDBNull(dr("Description")) Then Description = "" Else Description = dr("Description")
            If IsDBNull(dr("TargetBonus")) Then TargetBonus = "" Else TargetBonus = dr("TargetBonus")
            If IsDBNull(dr("EmployeeAddress_Addr1")) Then EmployeeAddress_Addr1 = "" Else EmployeeAddress_Addr1 = dr("EmployeeAddress_Addr1")
            If IsDBNull(dr("EmployeeAddress_Addr2")) Then EmployeeAddress_Addr2 = "" Else EmployeeAddress_Addr2 = dr("EmployeeAddress_Addr2")
            If IsDBNull(dr("EmployeeAddress_City")) Then EmployeeAddress_City = "" Else EmployeeAddress_City = dr("EmployeeAddress_City")
            If IsDBNull(dr("EmployeeAddress_State")) Then EmployeeAddress_State = "" Else EmployeeAddress_State = dr("EmployeeAddress_State")
            If IsDBNull(dr("EmployeeAddress_PostalCode")) Then EmployeeAddress_PostalCode = "" Else EmployeeAddress_PostalCode = dr("EmployeeAddress_PostalCode")
            If IsDBNull(dr("EmployeeAddress_Country")) Then EmployeeAddress_Country = "" Else EmployeeAddress_Country = dr("EmployeeAddress_Country")
            If IsDBNull(dr("PrintAs")) Then PrintAs = "" Else PrintAs = dr("PrintAs")
            If IsDBNull(dr("Phone")) Then Phone = "" Else Phone = dr("Phone")
            If IsDBNull(dr("Mobile")) Then Mobile = "" Else Mobile = dr("Mobile")
            If IsDBNull(dr("Pager")) Then Pager = "" Else Pager = dr("Pager")
            If IsDBNull(dr("PagerPIN")) Then PagerPIN = "" Else PagerPIN = dr("PagerPIN")
            If IsDBNull(dr("AltPhone")) Then AltPhone = "" Else AltPhone = dr("AltPhone")
            If IsDBNull(dr("Fax")) Then Fax = "" Else Fax = dr("Fax")
            If IsDBNull(dr("SSN")) Then SSN = "" Else SSN = dr("SSN")
            If IsDBNull(dr("Email")) Then Email = "" Else Email = dr("Email")
            If IsDBNull(dr("EmployeeType")) Then EmployeeType = "" Else EmployeeType = dr("EmployeeType")
            If IsDBNull(dr("Gender")) Then Gender = "" Else Gender = dr("Gender")
            If IsDBNull(dr("HiredDate")) Then HiredDate = "" Else HiredDate = dr("HiredDate")
            If IsDBNull(dr("ReleasedDate")) Then ReleasedDate = "" Else ReleasedDate = dr("ReleasedDate")
            If IsDBNull(dr("BirthDate")) Then BirthDate = "" Else BirthDate = dr("BirthDate")
            If IsDBNull(dr("AccountNumber")) Then AccountNumber = "" Else AccountNumber = dr("AccountNumber")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("BillingRateRef_ListID")) Then BillingRateRef_ListID = "" Else BillingRateRef_ListID = dr("BillingRateRef_ListID")
            If IsDBNull(dr("BillingRateRef_FullName")) Then BillingRateRef_FullName = "" Else BillingRateRef_FullName = dr("BillingRateRef_FullName")
            If IsDBNull(dr("EmergContactPrimaryName")) Then EmergContactPrimaryName = "" Else EmergContactPrimaryName = dr("EmergContactPrimaryName")
            If IsDBNull(dr("EmergContactPrimaryValue")) Then EmergContactPrimaryValue = "" Else EmergContactPrimaryValue = dr("EmergContactPrimaryValue")
            If IsDBNull(dr("EmergContactPrimaryRelation")) Then EmergContactPrimaryRelation = "" Else EmergContactPrimaryRelation = dr("EmergContactPrimaryRelation")
            If IsDBNull(dr("EmergContactSecondaryName")) Then EmergContactSecondaryName = "" Else EmergContactSecondaryName = dr("EmergContactSecondaryName")
            If IsDBNull(dr("EmergContactSecondaryValue")) Then EmergContactSecondaryValue = "" Else EmergContactSecondaryValue = dr("EmergContactSecondaryValue")
            If IsDBNull(dr("EmergContactSecondaryRelation")) Then EmergContactSecondaryRelation = "" Else EmergContactSecondaryRelation = dr("EmergContactSecondaryRelation")
            If IsDBNull(dr("PartOrFullTime")) Then PartOrFullTime = "" Else PartOrFullTime = dr("PartOrFullTime")
            If IsDBNull(dr("Exempt")) Then Exempt = "" Else Exempt = dr("Exempt")
            If IsDBNull(dr("KeyEmployee")) Then KeyEmployee = "" Else KeyEmployee = dr("KeyEmployee")
            If IsDBNull(dr("OriginalHireDate")) Then OriginalHireDate = "" Else OriginalHireDate = dr("OriginalHireDate")
            If IsDBNull(dr("AdjustedServiceDate")) Then AdjustedServiceDate = "" Else AdjustedServiceDate = dr("AdjustedServiceDate")
            If IsDBNull(dr("USCitizen")) Then USCitizen = "" Else USCitizen = dr("USCitizen")
            If IsDBNull(dr("Ethnicity")) Then Ethnicity = "" Else Ethnicity = dr("Ethnicity")
            If IsDBNull(dr("Disabled")) Then Disabled = "" Else Disabled = dr("Disabled")
            If IsDBNull(dr("DisabilityDesc")) Then DisabilityDesc = "" Else DisabilityDesc = dr("DisabilityDesc")
            If IsDBNull(dr("OnFile")) Then OnFile = "" Else OnFile = dr("OnFile")
            If IsDBNull(dr("WorkAuthExpireDate")) Then WorkAuthExpireDate = "" Else WorkAuthExpireDate = dr("WorkAuthExpireDate")
            If IsDBNull(dr("USVeteran")) Then USVeteran = "" Else USVeteran = dr("USVeteran")
            If IsDBNull(dr("MilitaryStatus")) Then MilitaryStatus = "" Else MilitaryStatus = dr("MilitaryStatus")
            If IsDBNull(dr("PayPeriod")) Then PayPeriod = "" Else PayPeriod = dr("PayPeriod")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("ClearEarnings")) Then ClearEarnings = "" Else ClearEarnings = dr("ClearEarnings")
            If IsDBNull(dr("IsUsingTimeDataToCreatePaychecks")) Then IsUsingTimeDataToCreatePaychecks = "" Else IsUsingTimeDataToCreatePaychecks = dr("IsUsingTimeDataToCreatePaychecks")
            If IsDBNull(dr("UseTimeDataToCreatePaychecks")) Then UseTimeDataToCreatePaychecks = "" Else UseTimeDataToCreatePaychecks = dr("UseTimeDataToCreatePaychecks")
            If IsDBNull(dr("SH_HoursAvailable")) Then SH_HoursAvailable = "" Else SH_HoursAvailable = dr("SH_HoursAvailable")
            If IsDBNull(dr("SH_AccrualPeriod")) Then SH_AccrualPeriod = "" Else SH_AccrualPeriod = dr("SH_AccrualPeriod")
            If IsDBNull(dr("SH_HoursAccrued")) Then SH_HoursAccrued = "" Else SH_HoursAccrued = dr("SH_HoursAccrued")
            If IsDBNull(dr("SH_MaximumHours")) Then SH_MaximumHours = "" Else SH_MaximumHours = dr("SH_MaximumHours")
            If IsDBNull(dr("SH_IsResettingHoursEachNewYear")) Then SH_IsResettingHoursEachNewYear = "" Else SH_IsResettingHoursEachNewYear = dr("SH_IsResettingHoursEachNewYear")
            If IsDBNull(dr("SH_HoursUsed")) Then SH_HoursUsed = "" Else SH_HoursUsed = dr("SH_HoursUsed")
            If IsDBNull(dr("SH_AccrualStartDate")) Then SH_AccrualStartDate = "" Else SH_AccrualStartDate = dr("SH_AccrualStartDate")
            If IsDBNull(dr("VH_HoursAvailable")) Then VH_HoursAvailable = "" Else VH_HoursAvailable = dr("VH_HoursAvailable")
            If IsDBNull(dr("VH_AccrualPeriod")) Then VH_AccrualPeriod = "" Else VH_AccrualPeriod = dr("VH_AccrualPeriod")
            If IsDBNull(dr("VH_HoursAccrued")) Then VH_HoursAccrued = "" Else VH_HoursAccrued = dr("VH_HoursAccrued")
            If IsDBNull(dr("VH_MaximumHours")) Then VH_MaximumHours = "" Else VH_MaximumHours = dr("VH_MaximumHours")
            If IsDBNull(dr("VH_IsResettingHoursEachNewYear")) Then VH_IsResettingHoursEachNewYear = "" Else VH_IsResettingHoursEachNewYear = dr("VH_IsResettingHoursEachNewYear")
            If IsDBNull(dr("VH_HoursUsed")) Then VH_HoursUsed = "" Else VH_HoursUsed = dr("VH_HoursUsed")
            If IsDBNull(dr("VH_AccrualStartDate")) Then VH_AccrualStartDate = "" Else VH_AccrualStartDate = dr("VH_AccrualStartDate")
            If IsDBNull(dr("CustomField1")) Then CustomField1 = "" Else CustomField1 = dr("CustomField1")
            If IsDBNull(dr("CustomField2")) Then CustomField2 = "" Else CustomField2 = dr("CustomField2")
            If IsDBNull(dr("CustomField3")) Then CustomField3 = "" Else CustomField3 = dr("CustomField3")
            If IsDBNull(dr("CustomField4")) Then CustomField4 = "" Else CustomField4 = dr("CustomField4")
            If IsDBNull(dr("CustomField5")) Then CustomField5 = "" Else CustomField5 = dr("CustomField5")
            If IsDBNull(dr("CustomField6")) Then CustomField6 = "" Else CustomField6 = dr("CustomField6")
            If IsDBNull(dr("CustomField7")) Then CustomField7 = "" Else CustomField7 = dr("CustomField7")
            If IsDBNull(dr("CustomField8")) Then CustomField8 = "" Else CustomField8 = dr("CustomField8")
            If IsDBNull(dr("CustomField9")) Then CustomField9 = "" Else CustomField9 = dr("CustomField9")
            If IsDBNull(dr("CustomField10")) Then CustomField10 = "" Else CustomField10 = dr("CustomField10")
            If IsDBNull(dr("CustomField11")) Then CustomField11 = "" Else CustomField11 = dr("CustomField11")
            If IsDBNull(dr("CustomField12")) Then CustomField12 = "" Else CustomField12 = dr("CustomField12")
            If IsDBNull(dr("CustomField13")) Then CustomField13 = "" Else CustomField13 = dr("CustomField13")
            If IsDBNull(dr("CustomField14")) Then CustomField14 = "" Else CustomField14 = dr("CustomField14")
            If IsDBNull(dr("CustomField15")) Then CustomField15 = "" Else CustomField15 = dr("CustomField15")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Stored in lowercase, so "Add" becomes "add" for the Operation checks.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' If reading the ListID column itself fails, gIDKEYUpdating has not yet been updated.
            ' It still holds the key of the previously read record, so the log entry names that
            ' record.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Employee: " & gIDKEYUpdating, gMyName, False)
            ' After logging, the Sub returns normally. The caller gets no return value or
            ' exception that shows the row was only partly copied.
            NewError("Employee", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the SickHours or VacationHours aggregate of the payroll info when any of its values is set.
    ''' HoursAvailable, HoursAccrued, MaximumHours and HoursUsed are durations such as "PT40H0M".
    ''' </summary>
    Private Sub WriteHours(aggregate As String, hoursAvailable As String, accrualPeriod As String, hoursAccrued As String, maximumHours As String,
                           isResettingHoursEachNewYear As String, hoursUsed As String, accrualStartDate As String)
        ' All seven values must be empty for the Sub to exit, so no empty aggregate is ever
        ' opened. For example, with only hoursUsed = "PT8H0M" it writes a SickHours aggregate
        ' containing just HoursUsed.
        If hoursAvailable = "" And accrualPeriod = "" And hoursAccrued = "" And maximumHours = "" _
                And isResettingHoursEachNewYear = "" And hoursUsed = "" And accrualStartDate = "" Then Exit Sub
        ' There is no Try here. A failure in the formatter or builder propagates to the Catch of
        ' whichever BuildXml method called WriteHours, and is reported there.
        With gXmlBuilder
            .OpenAggregateOnly(aggregate, "", "", "")
            If hoursAvailable <> "" Then .CreateElement("HoursAvailable", hoursAvailable)
            If accrualPeriod <> "" Then .CreateElement("AccrualPeriod", accrualPeriod)
            If hoursAccrued <> "" Then .CreateElement("HoursAccrued", hoursAccrued)
            If maximumHours <> "" Then .CreateElement("MaximumHours", maximumHours)
            ' The flag is converted by QBFormatBoolean. All other hour values are passed through
            ' exactly as stored, so they must already be in the duration form the request expects.
            If isResettingHoursEachNewYear <> "" Then .CreateElement("IsResettingHoursEachNewYear", .QBFormatBoolean(isResettingHoursEachNewYear))
            If hoursUsed <> "" Then .CreateElement("HoursUsed", hoursUsed)
            ' QBFormatDate is called twice: once to test the result and once to write it. AndAlso
            ' skips both calls when the text is empty, and a date the formatter cannot turn into
            ' text is dropped.
            If accrualStartDate <> "" AndAlso .QBFormatDate(accrualStartDate) <> "" Then .CreateElement("AccrualStartDate", .QBFormatDate(accrualStartDate))
            .EndAggregate(aggregate)
        End With
    End Sub

    ''' <summary>
    ''' Returns "" when the employee can be added: QuickBooks builds the name from the first and last name,
    ''' so one of them is needed.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            ' Messages are appended to msg, so an empty result means every check passed. Callers
            ' treat "" as permission to build and send.
            Dim msg As String = ""
            ' The check fails only when both names are empty. For example, FirstName "" with
            ' LastName "Lee" returns "", which lets the add request go ahead.
            If FirstName = "" And LastName = "" Then msg &= "To add an Employee record, you need to enter a FirstName or LastName."
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Employee: " & gIDKEYUpdating, gMyName, False)
            NewError("Employee", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' An update needs the ListID and the current EditSequence; both messages can be returned together.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim msg As String = ""
            ' Both checks always run and their texts are concatenated with no separator. When both
            ' fields are empty the result is the ListID sentence immediately followed by the
            ' EditSequence sentence.
            If ListID = "" Then msg &= "To update an Employee record, you have to provide a valid ListID."
            If EditSequence = "" Then msg &= "To update an Employee record, you have to provide a valid EditSequence."
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. Employee: " & gIDKEYUpdating, gMyName, False)
            NewError("Employee", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the body of the add request into the shared gXmlBuilder,
    ''' inside the aggregate BuildXmlTableHeaderAddRq opened, in qbXML schema order; empty fields are left
    ''' out. Returns "" on success, else the exception message (the request is then not sent).
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' All writes go into the shared gXmlBuilder, which the caller must have opened. Calling
        ' the Add and Mod builders for the same record in one request would write two bodies into
        ' the same aggregate.
        Try
            With gXmlBuilder
                ' IsActive is the first element of the add body. Elements are emitted in this
                ' fixed sequence, so a new field must be inserted at its matching schema position,
                ' not appended at the end.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                If FirstName <> "" Then .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If Suffix <> "" Then .CreateElement("Suffix", Suffix)
                If JobTitle <> "" Then .CreateElement("JobTitle", JobTitle)
                ' The reference aggregate opens when either part is set, and then each non-empty
                ' part is written. Setting both the ListID and the FullName sends both.
                If SupervisorRef_ListID <> "" Or SupervisorRef_FullName <> "" Then
                    .OpenAggregateOnly("SupervisorRef", "", "", "")
                    If SupervisorRef_ListID <> "" Then .CreateElement("ListID", SupervisorRef_ListID)
                    If SupervisorRef_FullName <> "" Then .CreateElement("FullName", SupervisorRef_FullName)
                    .EndAggregate("SupervisorRef")
                End If
                If Department <> "" Then .CreateElement("Department", Department)
                If Description <> "" Then .CreateElement("Description", Description)
                ' Decimal.Parse uses the current culture. Text such as "1,500.00" can therefore
                ' parse differently on machines with different regional settings.
                If TargetBonus <> "" Then .CreateElement("TargetBonus", .QBFormatDecimalTotal(Decimal.Parse(TargetBonus)))
                ' The address aggregate opens only if at least one of its six lines is set. Only
                ' the non-empty lines are written inside it.
                If EmployeeAddress_Addr1 <> "" Or EmployeeAddress_Addr2 <> "" _
                        Or EmployeeAddress_City <> "" Or EmployeeAddress_State <> "" _
                        Or EmployeeAddress_PostalCode <> "" Or EmployeeAddress_Country <> "" Then
                    .OpenAggregateOnly("EmployeeAddress", "", "", "")
                    If EmployeeAddress_Addr1 <> "" Then .CreateElement("Addr1", EmployeeAddress_Addr1)
                    If EmployeeAddress_Addr2 <> "" Then .CreateElement("Addr2", EmployeeAddress_Addr2)
                    If EmployeeAddress_City <> "" Then .CreateElement("City", EmployeeAddress_City)
                    If EmployeeAddress_State <> "" Then .CreateElement("State", EmployeeAddress_State)
                    If EmployeeAddress_PostalCode <> "" Then .CreateElement("PostalCode", EmployeeAddress_PostalCode)
                    If EmployeeAddress_Country <> "" Then .CreateElement("Country", EmployeeAddress_Country)
                    .EndAggregate("EmployeeAddress")
                End If
                ' The contact fields from PrintAs to Email are plain text copied as stored, each
                ' only when non-empty.
                If PrintAs <> "" Then .CreateElement("PrintAs", PrintAs)
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If Mobile <> "" Then .CreateElement("Mobile", Mobile)
                If Pager <> "" Then .CreateElement("Pager", Pager)
                If PagerPIN <> "" Then .CreateElement("PagerPIN", PagerPIN)
                If AltPhone <> "" Then .CreateElement("AltPhone", AltPhone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If SSN <> "" Then .CreateElement("SSN", SSN)
                If Email <> "" Then .CreateElement("Email", Email)
                ' Sorting happens right before the contacts are written, so the flag affects the
                ' output order of this request only. The sort also replaces additionalContactList
                ' with a new sorted list.
                If gSortRecordsBySeqNum Then SortAdditionalContactBySeqNum()
                ' Each contact writes its own part into gXmlBuilder, in list order. This comes
                ' after Email and before EmergencyContacts.
                For Each ac As AdditionalContact In additionalContactList
                    ac.BuildXml_AddRq()
                Next
                ' The outer EmergencyContacts aggregate opens when any of the six values is set.
                ' Each inner contact is then written only when one of its own three values is set.
                If EmergContactPrimaryName <> "" Or EmergContactPrimaryValue <> "" _
                        Or EmergContactPrimaryRelation <> "" Or EmergContactSecondaryName <> "" _
                        Or EmergContactSecondaryValue <> "" Or EmergContactSecondaryRelation <> "" Then
                    .OpenAggregateOnly("EmergencyContacts", "", "", "")
                    ' If only secondary values are set, the outer aggregate contains
                    ' SecondaryContact alone and no PrimaryContact.
                    If EmergContactPrimaryName <> "" Or EmergContactPrimaryValue <> "" _
                            Or EmergContactPrimaryRelation <> "" Then
                        .OpenAggregateOnly("PrimaryContact", "", "", "")
                        If EmergContactPrimaryName <> "" Then .CreateElement("ContactName", EmergContactPrimaryName)
                        If EmergContactPrimaryValue <> "" Then .CreateElement("ContactValue", EmergContactPrimaryValue)
                        If EmergContactPrimaryRelation <> "" Then .CreateElement("Relation", EmergContactPrimaryRelation)
                        .EndAggregate("PrimaryContact")
                    End If
                    If EmergContactSecondaryName <> "" Or EmergContactSecondaryValue <> "" _
                            Or EmergContactSecondaryRelation <> "" Then
                        .OpenAggregateOnly("SecondaryContact", "", "", "")
                        If EmergContactSecondaryName <> "" Then .CreateElement("ContactName", EmergContactSecondaryName)
                        If EmergContactSecondaryValue <> "" Then .CreateElement("ContactValue", EmergContactSecondaryValue)
                        If EmergContactSecondaryRelation <> "" Then .CreateElement("Relation", EmergContactSecondaryRelation)
                        .EndAggregate("SecondaryContact")
                    End If
                    .EndAggregate("EmergencyContacts")
                End If
                ' These descriptive fields are written as stored text, with no conversion. Their
                ' values must already be ones the request accepts.
                If EmployeeType <> "" Then .CreateElement("EmployeeType", EmployeeType)
                If PartOrFullTime <> "" Then .CreateElement("PartOrFullTime", PartOrFullTime)
                If Exempt <> "" Then .CreateElement("Exempt", Exempt)
                If KeyEmployee <> "" Then .CreateElement("KeyEmployee", KeyEmployee)
                If Gender <> "" Then .CreateElement("Gender", Gender)
                ' The dates are written in this order: hired, original hire, adjusted service,
                ' released, birth. This order differs from the order the fields are declared in.
                If HiredDate <> "" AndAlso .QBFormatDate(HiredDate) <> "" Then .CreateElement("HiredDate", .QBFormatDate(HiredDate))
                If OriginalHireDate <> "" AndAlso .QBFormatDate(OriginalHireDate) <> "" Then .CreateElement("OriginalHireDate", .QBFormatDate(OriginalHireDate))
                If AdjustedServiceDate <> "" AndAlso .QBFormatDate(AdjustedServiceDate) <> "" Then .CreateElement("AdjustedServiceDate", .QBFormatDate(AdjustedServiceDate))
                If ReleasedDate <> "" AndAlso .QBFormatDate(ReleasedDate) <> "" Then .CreateElement("ReleasedDate", .QBFormatDate(ReleasedDate))
                If BirthDate <> "" AndAlso .QBFormatDate(BirthDate) <> "" Then .CreateElement("BirthDate", .QBFormatDate(BirthDate))
                If USCitizen <> "" Then .CreateElement("USCitizen", USCitizen)
                If Ethnicity <> "" Then .CreateElement("Ethnicity", Ethnicity)
                If Disabled <> "" Then .CreateElement("Disabled", Disabled)
                If DisabilityDesc <> "" Then .CreateElement("DisabilityDesc", DisabilityDesc)
                If OnFile <> "" Then .CreateElement("OnFile", OnFile)
                If WorkAuthExpireDate <> "" AndAlso .QBFormatDate(WorkAuthExpireDate) <> "" Then .CreateElement("WorkAuthExpireDate", .QBFormatDate(WorkAuthExpireDate))
                If USVeteran <> "" Then .CreateElement("USVeteran", USVeteran)
                If MilitaryStatus <> "" Then .CreateElement("MilitaryStatus", MilitaryStatus)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                If Notes <> "" Then .CreateElement("Notes", Notes)
                ' Additional notes follow Notes and come before BillingRateRef. When the flag is
                ' on, they are sorted by SeqNum just like the contacts.
                If gSortRecordsBySeqNum Then SortAdditionalNotesRetBySeqNum()
                For Each an As AdditionalNotesRet In additionalNotesRetList
                    an.BuildXml_AddRq()
                Next
                If BillingRateRef_ListID <> "" Or BillingRateRef_FullName <> "" Then
                    .OpenAggregateOnly("BillingRateRef", "", "", "")
                    If BillingRateRef_ListID <> "" Then .CreateElement("ListID", BillingRateRef_ListID)
                    If BillingRateRef_FullName <> "" Then .CreateElement("FullName", BillingRateRef_FullName)
                    .EndAggregate("BillingRateRef")
                End If
                ' The condition lists every payroll-related field plus the earnings count. Setting
                ' any single one of them opens EmployeePayrollInfo; for example, PayPeriod alone
                ' yields an aggregate holding only PayPeriod.
                If PayPeriod <> "" Or ClassRef_ListID <> "" Or ClassRef_FullName <> "" Or ClearEarnings <> "" Or earningsList.Count > 0 _
                        Or IsUsingTimeDataToCreatePaychecks <> "" Or UseTimeDataToCreatePaychecks <> "" _
                        Or SH_HoursAvailable <> "" Or SH_AccrualPeriod <> "" Or SH_HoursAccrued <> "" Or SH_MaximumHours <> "" _
                        Or SH_IsResettingHoursEachNewYear <> "" Or SH_HoursUsed <> "" Or SH_AccrualStartDate <> "" _
                        Or VH_HoursAvailable <> "" Or VH_AccrualPeriod <> "" Or VH_HoursAccrued <> "" Or VH_MaximumHours <> "" _
                        Or VH_IsResettingHoursEachNewYear <> "" Or VH_HoursUsed <> "" Or VH_AccrualStartDate <> "" Then
                    ' Inside EmployeePayrollInfo the order is PayPeriod, ClassRef, earnings items,
                    ' the two time-data elements, SickHours, and then VacationHours.
                    .OpenAggregateOnly("EmployeePayrollInfo", "", "", "")
                    If PayPeriod <> "" Then .CreateElement("PayPeriod", PayPeriod)
                    If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                        .OpenAggregateOnly("ClassRef", "", "", "")
                        If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                        If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                        .EndAggregate("ClassRef")
                    End If
                    ' Earnings are sorted by their SeqNum when the flag is on. Items built with
                    ' the default -1 sort ahead of items numbered from 0 upward.
                    If gSortRecordsBySeqNum Then SortEarningsBySeqNum()
                    For Each er As Earnings In earningsList
                        ' Earnings.BuildXml_AddRq returns "" on success, or the exception message
                        ' after logging it itself.
                        Dim lineError As String = er.BuildXml_AddRq()
                        ' The first failing earnings item stops the build at once. Its message
                        ' becomes the return value, and no later earnings, hours or closing
                        ' elements are written.
                        If lineError <> "" Then Return lineError
                    Next
                    ' IsUsingTimeDataToCreatePaychecks goes through QBFormatBoolean.
                    ' UseTimeDataToCreatePaychecks on the next line is written as stored text.
                    If IsUsingTimeDataToCreatePaychecks <> "" Then .CreateElement("IsUsingTimeDataToCreatePaychecks", .QBFormatBoolean(IsUsingTimeDataToCreatePaychecks))
                    If UseTimeDataToCreatePaychecks <> "" Then .CreateElement("UseTimeDataToCreatePaychecks", UseTimeDataToCreatePaychecks)
                    ' WriteHours decides for itself whether SickHours is needed. When all seven
                    ' SH_ values are empty it writes nothing, even though the payroll aggregate is
                    ' open.
                    WriteHours("SickHours", SH_HoursAvailable, SH_AccrualPeriod, SH_HoursAccrued, SH_MaximumHours, SH_IsResettingHoursEachNewYear, SH_HoursUsed, SH_AccrualStartDate)
                    WriteHours("VacationHours", VH_HoursAvailable, VH_AccrualPeriod, VH_HoursAccrued, VH_MaximumHours, VH_IsResettingHoursEachNewYear, VH_HoursUsed, VH_AccrualStartDate)
                    .EndAggregate("EmployeePayrollInfo")
                End If
                ' ExternalGUID sits outside the payroll aggregate and is the final element of the
                ' add body.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
            End With
            ' "" tells the caller the body was written completely. Any non-empty return is an
            ' exception message that has already been logged and recorded through NewError.
            Return ""
        Catch ex As Exception
            ' The message is tagged with gIDKEYUpdating, which holds the ListID of the last record
            ' read by SetDataFromDB. It is not necessarily the key of this object, if the object
            ' was built another way.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. Employee: " & gIDKEYUpdating, gMyName, False)
            NewError("Employee", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same rules as BuildXml_AddRq. The key and EditSequence come first and name the record being
    ''' modified; fields left empty keep their value in QuickBooks.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' ListID and EditSequence are written only when non-empty. Run
                ' CheckBeforeSend_ModRq first, because this builder does not stop when they are
                ' missing.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                ' EditSequence must match the one QuickBooks currently holds for the record. It is
                ' sent exactly as it was read from the row.
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                If FirstName <> "" Then .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If Suffix <> "" Then .CreateElement("Suffix", Suffix)
                If JobTitle <> "" Then .CreateElement("JobTitle", JobTitle)
                If SupervisorRef_ListID <> "" Or SupervisorRef_FullName <> "" Then
                    .OpenAggregateOnly("SupervisorRef", "", "", "")
                    If SupervisorRef_ListID <> "" Then .CreateElement("ListID", SupervisorRef_ListID)
                    If SupervisorRef_FullName <> "" Then .CreateElement("FullName", SupervisorRef_FullName)
                    .EndAggregate("SupervisorRef")
                End If
                If Department <> "" Then .CreateElement("Department", Department)
                If Description <> "" Then .CreateElement("Description", Description)
                ' The same culture-dependent Decimal.Parse applies here as in the add builder. A
                ' parse failure aborts the whole update body.
                If TargetBonus <> "" Then .CreateElement("TargetBonus", .QBFormatDecimalTotal(Decimal.Parse(TargetBonus)))
                If EmployeeAddress_Addr1 <> "" Or EmployeeAddress_Addr2 <> "" _
                        Or EmployeeAddress_City <> "" Or EmployeeAddress_State <> "" _
                        Or EmployeeAddress_PostalCode <> "" Or EmployeeAddress_Country <> "" Then
                    .OpenAggregateOnly("EmployeeAddress", "", "", "")
                    If EmployeeAddress_Addr1 <> "" Then .CreateElement("Addr1", EmployeeAddress_Addr1)
                    If EmployeeAddress_Addr2 <> "" Then .CreateElement("Addr2", EmployeeAddress_Addr2)
                    If EmployeeAddress_City <> "" Then .CreateElement("City", EmployeeAddress_City)
                    If EmployeeAddress_State <> "" Then .CreateElement("State", EmployeeAddress_State)
                    If EmployeeAddress_PostalCode <> "" Then .CreateElement("PostalCode", EmployeeAddress_PostalCode)
                    If EmployeeAddress_Country <> "" Then .CreateElement("Country", EmployeeAddress_Country)
                    .EndAggregate("EmployeeAddress")
                End If
                If PrintAs <> "" Then .CreateElement("PrintAs", PrintAs)
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If Mobile <> "" Then .CreateElement("Mobile", Mobile)
                If Pager <> "" Then .CreateElement("Pager", Pager)
                If PagerPIN <> "" Then .CreateElement("PagerPIN", PagerPIN)
                If AltPhone <> "" Then .CreateElement("AltPhone", AltPhone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                ' The contact block ends at Email. Each element is written only when the field is
                ' non-empty, so an empty field leaves the stored value as it is.
                If Email <> "" Then .CreateElement("Email", Email)
                ' Sorting here replaces the list object, just as it does in the add builder.
                ' Calling both builders on one object sorts it twice, with the same result.
                If gSortRecordsBySeqNum Then SortAdditionalContactBySeqNum()
                For Each ac As AdditionalContact In additionalContactList
                    ' Contacts use their own BuildXml_ModRq in the update request, while earnings
                    ' further down reuse the add form.
                    ac.BuildXml_ModRq()
                Next
                If EmergContactPrimaryName <> "" Or EmergContactPrimaryValue <> "" _
                        Or EmergContactPrimaryRelation <> "" Or EmergContactSecondaryName <> "" _
                        Or EmergContactSecondaryValue <> "" Or EmergContactSecondaryRelation <> "" Then
                    .OpenAggregateOnly("EmergencyContacts", "", "", "")
                    If EmergContactPrimaryName <> "" Or EmergContactPrimaryValue <> "" _
                            Or EmergContactPrimaryRelation <> "" Then
                        .OpenAggregateOnly("PrimaryContact", "", "", "")
                        If EmergContactPrimaryName <> "" Then .CreateElement("ContactName", EmergContactPrimaryName)
                        If EmergContactPrimaryValue <> "" Then .CreateElement("ContactValue", EmergContactPrimaryValue)
                        If EmergContactPrimaryRelation <> "" Then .CreateElement("Relation", EmergContactPrimaryRelation)
                        .EndAggregate("PrimaryContact")
                    End If
                    If EmergContactSecondaryName <> "" Or EmergContactSecondaryValue <> "" _
                            Or EmergContactSecondaryRelation <> "" Then
                        .OpenAggregateOnly("SecondaryContact", "", "", "")
                        If EmergContactSecondaryName <> "" Then .CreateElement("ContactName", EmergContactSecondaryName)
                        If EmergContactSecondaryValue <> "" Then .CreateElement("ContactValue", EmergContactSecondaryValue)
                        If EmergContactSecondaryRelation <> "" Then .CreateElement("Relation", EmergContactSecondaryRelation)
                        .EndAggregate("SecondaryContact")
                    End If
                    .EndAggregate("EmergencyContacts")
                End If
                If EmployeeType <> "" Then .CreateElement("EmployeeType", EmployeeType)
                If PartOrFullTime <> "" Then .CreateElement("PartOrFullTime", PartOrFullTime)
                If Exempt <> "" Then .CreateElement("Exempt", Exempt)
                If KeyEmployee <> "" Then .CreateElement("KeyEmployee", KeyEmployee)
                If Gender <> "" Then .CreateElement("Gender", Gender)
                If HiredDate <> "" AndAlso .QBFormatDate(HiredDate) <> "" Then .CreateElement("HiredDate", .QBFormatDate(HiredDate))
                If OriginalHireDate <> "" AndAlso .QBFormatDate(OriginalHireDate) <> "" Then .CreateElement("OriginalHireDate", .QBFormatDate(OriginalHireDate))
                If AdjustedServiceDate <> "" AndAlso .QBFormatDate(AdjustedServiceDate) <> "" Then .CreateElement("AdjustedServiceDate", .QBFormatDate(AdjustedServiceDate))
                If ReleasedDate <> "" AndAlso .QBFormatDate(ReleasedDate) <> "" Then .CreateElement("ReleasedDate", .QBFormatDate(ReleasedDate))
                If BirthDate <> "" AndAlso .QBFormatDate(BirthDate) <> "" Then .CreateElement("BirthDate", .QBFormatDate(BirthDate))
                If USCitizen <> "" Then .CreateElement("USCitizen", USCitizen)
                If Ethnicity <> "" Then .CreateElement("Ethnicity", Ethnicity)
                If Disabled <> "" Then .CreateElement("Disabled", Disabled)
                If DisabilityDesc <> "" Then .CreateElement("DisabilityDesc", DisabilityDesc)
                If OnFile <> "" Then .CreateElement("OnFile", OnFile)
                If WorkAuthExpireDate <> "" AndAlso .QBFormatDate(WorkAuthExpireDate) <> "" Then .CreateElement("WorkAuthExpireDate", .QBFormatDate(WorkAuthExpireDate))
                If USVeteran <> "" Then .CreateElement("USVeteran", USVeteran)
                If MilitaryStatus <> "" Then .CreateElement("MilitaryStatus", MilitaryStatus)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                If Notes <> "" Then .CreateElement("Notes", Notes)
                If gSortRecordsBySeqNum Then SortAdditionalNotesRetBySeqNum()
                For Each an As AdditionalNotesRet In additionalNotesRetList
                    an.BuildXml_ModRq()
                Next
                If BillingRateRef_ListID <> "" Or BillingRateRef_FullName <> "" Then
                    .OpenAggregateOnly("BillingRateRef", "", "", "")
                    If BillingRateRef_ListID <> "" Then .CreateElement("ListID", BillingRateRef_ListID)
                    If BillingRateRef_FullName <> "" Then .CreateElement("FullName", BillingRateRef_FullName)
                    .EndAggregate("BillingRateRef")
                End If
                ' The guard is the same as in the add builder. A ClearEarnings value alone is
                ' therefore enough to open the payroll aggregate.
                If PayPeriod <> "" Or ClassRef_ListID <> "" Or ClassRef_FullName <> "" Or ClearEarnings <> "" Or earningsList.Count > 0 _
                        Or IsUsingTimeDataToCreatePaychecks <> "" Or UseTimeDataToCreatePaychecks <> "" _
                        Or SH_HoursAvailable <> "" Or SH_AccrualPeriod <> "" Or SH_HoursAccrued <> "" Or SH_MaximumHours <> "" _
                        Or SH_IsResettingHoursEachNewYear <> "" Or SH_HoursUsed <> "" Or SH_AccrualStartDate <> "" _
                        Or VH_HoursAvailable <> "" Or VH_AccrualPeriod <> "" Or VH_HoursAccrued <> "" Or VH_MaximumHours <> "" _
                        Or VH_IsResettingHoursEachNewYear <> "" Or VH_HoursUsed <> "" Or VH_AccrualStartDate <> "" Then
                    ' The update uses EmployeePayrollInfoMod, while the add builder uses
                    ' EmployeePayrollInfo. Its children are written in the same order.
                    .OpenAggregateOnly("EmployeePayrollInfoMod", "", "", "")
                    If PayPeriod <> "" Then .CreateElement("PayPeriod", PayPeriod)
                    If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                        .OpenAggregateOnly("ClassRef", "", "", "")
                        If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                        If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                        .EndAggregate("ClassRef")
                    End If
                    ' ClearEarnings removes every earnings item, so the list is written only without it.
                    If ClearEarnings <> "" AndAlso .QBFormatBoolean(ClearEarnings) = "true" Then
                        ' The branch is chosen by the formatted flag. For example, "false", or any
                        ' value that QBFormatBoolean does not turn into "true", falls to the Else
                        ' branch, and the earnings list is written instead.
                        .CreateElement("ClearEarnings", "true")
                    Else
                        ' The SeqNum sort only runs when the earnings list is actually written, so
                        ' a clearing update leaves the list order untouched.
                        If gSortRecordsBySeqNum Then SortEarningsBySeqNum()
                        For Each er As Earnings In earningsList
                            ' Earnings items are written with the same Earnings aggregate in both
                            ' requests. A failure returns its message at once, just as in the add
                            ' builder.
                            Dim lineError As String = er.BuildXml_AddRq()
                            If lineError <> "" Then Return lineError
                        Next
                    End If
                    ' This tail is identical to the add builder: the two time-data elements, then
                    ' SickHours, then VacationHours, each written only when set.
                    If IsUsingTimeDataToCreatePaychecks <> "" Then .CreateElement("IsUsingTimeDataToCreatePaychecks", .QBFormatBoolean(IsUsingTimeDataToCreatePaychecks))
                    If UseTimeDataToCreatePaychecks <> "" Then .CreateElement("UseTimeDataToCreatePaychecks", UseTimeDataToCreatePaychecks)
                    WriteHours("SickHours", SH_HoursAvailable, SH_AccrualPeriod, SH_HoursAccrued, SH_MaximumHours, SH_IsResettingHoursEachNewYear, SH_HoursUsed, SH_AccrualStartDate)
                    WriteHours("VacationHours", VH_HoursAvailable, VH_AccrualPeriod, VH_HoursAccrued, VH_MaximumHours, VH_IsResettingHoursEachNewYear, VH_HoursUsed, VH_AccrualStartDate)
                    .EndAggregate("EmployeePayrollInfoMod")
                End If
            End With
            ' Unlike the add builder, the update body writes no ExternalGUID.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Employee: " & gIDKEYUpdating, gMyName, False)
            NewError("Employee", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' OrderBy is stable, so entries with equal SeqNum (for example -1 on records built in code)
    ''' keep their list order. A failure is logged and the list stays unsorted.
    ''' </summary>
    Private Sub SortAdditionalContactBySeqNum()
        Try
            ' OrderBy sorts ascending by SeqNum. For example, SeqNums 2, -1, 1 become -1, 1, 2.
            ' The assignment swaps in a new list, and the old list object is left unchanged.
            additionalContactList = additionalContactList.OrderBy(Function(AdditionalContact) AdditionalContact.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortAdditionalContactBySeqNum. Employee: " & gIDKEYUpdating, gMyName, False)
            NewError("Employee", "SortAdditionalContactBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    Private Sub SortAdditionalNotesRetBySeqNum()
        Try
            ' Additional notes are sorted the same way as the contacts. On a failure the error is
            ' logged under this method's name, and the existing list is kept.
            additionalNotesRetList = additionalNotesRetList.OrderBy(Function(AdditionalNotesRet) AdditionalNotesRet.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortAdditionalNotesRetBySeqNum. Employee: " & gIDKEYUpdating, gMyName, False)
            NewError("Employee", "SortAdditionalNotesRetBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    Private Sub SortEarningsBySeqNum()
        Try
            ' Earnings are sorted ascending by SeqNum. This is the order in which BuildXml_AddRq
            ' and BuildXml_ModRq write the items when gSortRecordsBySeqNum is set.
            earningsList = earningsList.OrderBy(Function(Earnings) Earnings.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortEarningsBySeqNum. Employee: " & gIDKEYUpdating, gMyName, False)
            NewError("Employee", "SortEarningsBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

End Class
