Partial Public Class Employees
#Region "MySQL Server"

#Region "Insert and Update"

    ''' <summary>
    ''' Writes each employee in the list to the employee table, either updating the row whose ListID
    ''' matches or inserting a new one. Then, when gSupportSubTablesPopulate is set, it replaces
    ''' each employee's rows in additionalcontactret, additionalnotesret and earningsret. oConnMySQL
    ''' must already be open, since every command runs on it directly. A failure on one record is
    ''' logged through glog and NewError and processing moves on. Only cancellation ends the method
    ''' early.
    ''' </summary>
    Private Sub MySQLServerPopulate(
                                    ByVal _employeeList As List(Of Employee)
                                   )
        ' These strings and RecordCount live outside the employee loop, so each pass resets what
        ' it reuses: MySQLQuery at the top of the pass, and FieldNames and FieldValues at the
        ' start of each insert. RecordCount is reassigned only when the COUNT lookup runs. On a
        ' pass that skips the lookup, the value left by the previous employee, or 0 for the first
        ' one, picks UPDATE or INSERT.
        Dim MySQLSelect As String = ""
        ' Every Catch in this method reads MySQLQuery. At the moment of a failure it therefore
        ' holds the statement text as far as it had been built.
        Dim MySQLQuery As String = ""
        ' The employee insert and the three child-row passes all share FieldNames and FieldValues.
        ' Each insert clears both before appending.
        Dim FieldNames As String = ""
        Dim FieldValues As String = ""
        ' RecordCount is Object because ExecuteScalar returns Object. For COUNT(*) MySQL returns a
        ' BIGINT, and the comparison with 0 further down relies on late binding to compare it as a
        ' number.
        Dim RecordCount As Object = 0

        '=== Processing the records
        For Each _employee In _employeeList
            ' Each employee has its own Try. A parse failure or SQL error on one record is logged
            ' and reported, and the loop then carries on with the next employee.
            Try
                ' Cancellation is checked once per employee, before any SQL is built for it. Exit
                ' Sub also skips the child-record passes below, so a run cancelled here writes no
                ' child rows at all.
                If gCancel Then
                    ' The event is raised before Exit Sub so listeners learn of the stop. Employee
                    ' rows written on earlier passes stay in the table, because nothing in this
                    ' method removes them.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent counts attempts, not successes. It is advanced before any SQL runs,
                ' so a record that later fails still moves the progress count forward.
                ' gRowsUpdated and gRowsAdded count only statements that ran without throwing.
                gRecordSent += 1
                MySQLQuery = ""
                ' The same status text is raised once for each employee, just before the progress
                ' event.
                RaiseEvent StatusEvent("Sending to database: Employee")
                ' gRecordSent is not reset in this method, so the first value reported continues
                ' from whatever the counter held on entry. gtotalRecord is passed through
                ' unchanged as the second value.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The COUNT lookup decides between UPDATE (count above zero) and INSERT (zero). It
                ' is run only when gSupportUserDataField is True, gAppendData is empty or a refresh
                ' is writing.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' For a ListID stored on two rows the lookup returns 2, and for one stored
                    ' nowhere it returns 0. Only 0 leads to an INSERT.
                    MySQLSelect = "SELECT COUNT(*) FROM employee WHERE ListID = @ListID"
                    ' ListID goes in as a parameter, not as part of the text. The shared
                    ' commandMySQL field is replaced here and again before the UPDATE or INSERT,
                    ' so the command from the lookup is not reused.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(MySQLSelect, oConnMySQL)
                    ' The name "@ListID" must match the placeholder in MySQLSelect exactly. The
                    ' value is bound as given, so an empty ListID counts the rows whose ListID is
                    ' empty.
                    commandMySQL.Parameters.AddWithValue("@ListID", _employee.ListID)
                    ' SELECT COUNT(*) with no GROUP BY returns exactly one row, so ExecuteScalar
                    ' yields a number here rather than Nothing.
                    RecordCount = commandMySQL.ExecuteScalar()
                    ' The lookup command is disposed at once. The field still points at it until
                    ' the UPDATE or INSERT branch assigns a new command.
                    commandMySQL.Dispose()
                End If

                ' A count above one still takes this branch, and the WHERE clause then changes
                ' every row that shares the ListID.
                If RecordCount > 0 Then
                    '=== Define SQL Update statement
                    MySQLQuery = "UPDATE employee Set "
                    ' This command is created with no connection and no text. Both are set only
                    ' after the field checks, once the statement is complete.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' Every field follows the same rule. An empty value is left out of the
                        ' statement, so an UPDATE never blanks a column that already holds data,
                        ' and a value cleared at the source stays in the database. In Visual Basic
                        ' a string that is Nothing compares equal to "", so Nothing is skipped the
                        ' same way as an empty string.
                        If _employee.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture and throws
                            ' FormatException on text it cannot read. The Catch below then skips
                            ' the whole UPDATE for this employee, not just this column. The same
                            ' holds for every Convert call in both branches.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_employee.TimeCreated))
                            ' TimeCreated is the only SET item written without a leading comma.
                            ' When TimeCreated is empty, the text begins "UPDATE employee Set ,",
                            ' and the Replace after LSData removes that comma.
                            MySQLQuery += "TimeCreated=@TimeCreated"
                        End If

                        If _employee.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_employee.TimeModified))
                            MySQLQuery += ",TimeModified=@TimeModified"
                        End If

                        If _employee.EditSequence <> "" Then
                            ' EditSequence is bound as plain text. The timestamps above it go
                            ' through Convert.ToDateTime.
                            .Parameters.AddWithValue("@EditSequence", _employee.EditSequence)
                            MySQLQuery += ",EditSequence=@EditSequence"
                        End If

                        If _employee.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _employee.Name)
                            MySQLQuery += ",Name=@Name"
                        End If

                        If _employee.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any letter
                            ' case. Any other text, such as "1" or "yes", throws, and the employee
                            ' row is not written.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_employee.IsActive))
                            MySQLQuery += ",IsActive=@IsActive"
                        End If

                        If _employee.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", _employee.Salutation)
                            MySQLQuery += ",Salutation=@Salutation"
                        End If

                        If _employee.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", _employee.FirstName)
                            MySQLQuery += ",FirstName=@FirstName"
                        End If

                        If _employee.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", _employee.MiddleName)
                            MySQLQuery += ",MiddleName=@MiddleName"
                        End If

                        If _employee.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", _employee.LastName)
                            MySQLQuery += ",LastName=@LastName"
                        End If

                        If _employee.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", _employee.Suffix)
                            MySQLQuery += ",Suffix=@Suffix"
                        End If

                        If _employee.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", _employee.JobTitle)
                            MySQLQuery += ",JobTitle=@JobTitle"
                        End If

                        If _employee.SupervisorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_ListID", _employee.SupervisorRef_ListID)
                            MySQLQuery += ",SupervisorRef_ListID=@SupervisorRef_ListID"
                        End If

                        If _employee.SupervisorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_FullName", _employee.SupervisorRef_FullName)
                            MySQLQuery += ",SupervisorRef_FullName=@SupervisorRef_FullName"
                        End If

                        If _employee.Department <> "" Then
                            .Parameters.AddWithValue("@Department", _employee.Department)
                            MySQLQuery += ",Department=@Department"
                        End If

                        If _employee.Description <> "" Then
                            .Parameters.AddWithValue("@Description", _employee.Description)
                            MySQLQuery += ",Description=@Description"
                        End If

                        If _employee.TargetBonus <> "" Then
                            ' Convert.ToDecimal reads the text with the invariant culture, so the
                            ' dot decimal separator in TargetBonus reads the same on any machine.
                            .Parameters.AddWithValue("@TargetBonus", Convert.ToDecimal(_employee.TargetBonus, Globalization.CultureInfo.InvariantCulture))
                            MySQLQuery += ",TargetBonus=@TargetBonus"
                        End If

                        If _employee.EmployeeAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr1", _employee.EmployeeAddress_Addr1)
                            MySQLQuery += ",EmployeeAddress_Addr1=@EmployeeAddress_Addr1"
                        End If

                        If _employee.EmployeeAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr2", _employee.EmployeeAddress_Addr2)
                            MySQLQuery += ",EmployeeAddress_Addr2=@EmployeeAddress_Addr2"
                        End If

                        If _employee.EmployeeAddress_City <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_City", _employee.EmployeeAddress_City)
                            MySQLQuery += ",EmployeeAddress_City=@EmployeeAddress_City"
                        End If

                        If _employee.EmployeeAddress_State <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_State", _employee.EmployeeAddress_State)
                            MySQLQuery += ",EmployeeAddress_State=@EmployeeAddress_State"
                        End If

                        If _employee.EmployeeAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_PostalCode", _employee.EmployeeAddress_PostalCode)
                            MySQLQuery += ",EmployeeAddress_PostalCode=@EmployeeAddress_PostalCode"
                        End If

                        If _employee.EmployeeAddress_Country <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Country", _employee.EmployeeAddress_Country)
                            MySQLQuery += ",EmployeeAddress_Country=@EmployeeAddress_Country"
                        End If

                        If _employee.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", _employee.PrintAs)
                            MySQLQuery += ",PrintAs=@PrintAs"
                        End If

                        If _employee.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", _employee.Phone)
                            MySQLQuery += ",Phone=@Phone"
                        End If

                        If _employee.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", _employee.Mobile)
                            MySQLQuery += ",Mobile=@Mobile"
                        End If

                        If _employee.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", _employee.Pager)
                            MySQLQuery += ",Pager=@Pager"
                        End If

                        If _employee.PagerPIN <> "" Then
                            .Parameters.AddWithValue("@PagerPIN", _employee.PagerPIN)
                            MySQLQuery += ",PagerPIN=@PagerPIN"
                        End If

                        If _employee.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", _employee.AltPhone)
                            MySQLQuery += ",AltPhone=@AltPhone"
                        End If

                        If _employee.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", _employee.Fax)
                            MySQLQuery += ",Fax=@Fax"
                        End If

                        If _employee.SSN <> "" Then
                            .Parameters.AddWithValue("@SSN", _employee.SSN)
                            MySQLQuery += ",SSN=@SSN"
                        End If

                        If _employee.Email <> "" Then
                            .Parameters.AddWithValue("@Email", _employee.Email)
                            MySQLQuery += ",Email=@Email"
                        End If

                        If _employee.EmployeeType <> "" Then
                            .Parameters.AddWithValue("@EmployeeType", _employee.EmployeeType)
                            MySQLQuery += ",EmployeeType=@EmployeeType"
                        End If

                        If _employee.Gender <> "" Then
                            .Parameters.AddWithValue("@Gender", _employee.Gender)
                            MySQLQuery += ",Gender=@Gender"
                        End If

                        If _employee.HiredDate <> "" Then
                            .Parameters.AddWithValue("@HiredDate", Convert.ToDateTime(_employee.HiredDate))
                            MySQLQuery += ",HiredDate=@HiredDate"
                        End If

                        If _employee.ReleasedDate <> "" Then
                            .Parameters.AddWithValue("@ReleasedDate", Convert.ToDateTime(_employee.ReleasedDate))
                            MySQLQuery += ",ReleasedDate=@ReleasedDate"
                        End If

                        If _employee.BirthDate <> "" Then
                            .Parameters.AddWithValue("@BirthDate", Convert.ToDateTime(_employee.BirthDate))
                            MySQLQuery += ",BirthDate=@BirthDate"
                        End If

                        If _employee.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", _employee.AccountNumber)
                            MySQLQuery += ",AccountNumber=@AccountNumber"
                        End If

                        If _employee.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _employee.Notes)
                            MySQLQuery += ",Notes=@Notes"
                        End If

                        If _employee.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", _employee.BillingRateRef_ListID)
                            MySQLQuery += ",BillingRateRef_ListID=@BillingRateRef_ListID"
                        End If

                        If _employee.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", _employee.BillingRateRef_FullName)
                            MySQLQuery += ",BillingRateRef_FullName=@BillingRateRef_FullName"
                        End If

                        If _employee.EmergContactPrimaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryName", _employee.EmergContactPrimaryName)
                            MySQLQuery += ",EmergContactPrimaryName=@EmergContactPrimaryName"
                        End If

                        If _employee.EmergContactPrimaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryValue", _employee.EmergContactPrimaryValue)
                            MySQLQuery += ",EmergContactPrimaryValue=@EmergContactPrimaryValue"
                        End If

                        If _employee.EmergContactPrimaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryRelation", _employee.EmergContactPrimaryRelation)
                            MySQLQuery += ",EmergContactPrimaryRelation=@EmergContactPrimaryRelation"
                        End If

                        If _employee.EmergContactSecondaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryName", _employee.EmergContactSecondaryName)
                            MySQLQuery += ",EmergContactSecondaryName=@EmergContactSecondaryName"
                        End If

                        If _employee.EmergContactSecondaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryValue", _employee.EmergContactSecondaryValue)
                            MySQLQuery += ",EmergContactSecondaryValue=@EmergContactSecondaryValue"
                        End If

                        If _employee.EmergContactSecondaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryRelation", _employee.EmergContactSecondaryRelation)
                            MySQLQuery += ",EmergContactSecondaryRelation=@EmergContactSecondaryRelation"
                        End If

                        If _employee.PartOrFullTime <> "" Then
                            .Parameters.AddWithValue("@PartOrFullTime", _employee.PartOrFullTime)
                            MySQLQuery += ",PartOrFullTime=@PartOrFullTime"
                        End If

                        If _employee.Exempt <> "" Then
                            ' Exempt, like KeyEmployee, USCitizen, Disabled, OnFile and USVeteran,
                            ' is bound as its raw text. By contrast, IsActive, ClearEarnings and
                            ' the IsResetting flags are converted to Boolean before binding.
                            .Parameters.AddWithValue("@Exempt", _employee.Exempt)
                            MySQLQuery += ",Exempt=@Exempt"
                        End If

                        If _employee.KeyEmployee <> "" Then
                            .Parameters.AddWithValue("@KeyEmployee", _employee.KeyEmployee)
                            MySQLQuery += ",KeyEmployee=@KeyEmployee"
                        End If

                        If _employee.OriginalHireDate <> "" Then
                            .Parameters.AddWithValue("@OriginalHireDate", Convert.ToDateTime(_employee.OriginalHireDate))
                            MySQLQuery += ",OriginalHireDate=@OriginalHireDate"
                        End If

                        If _employee.AdjustedServiceDate <> "" Then
                            .Parameters.AddWithValue("@AdjustedServiceDate", Convert.ToDateTime(_employee.AdjustedServiceDate))
                            MySQLQuery += ",AdjustedServiceDate=@AdjustedServiceDate"
                        End If

                        If _employee.USCitizen <> "" Then
                            .Parameters.AddWithValue("@USCitizen", _employee.USCitizen)
                            MySQLQuery += ",USCitizen=@USCitizen"
                        End If

                        If _employee.Ethnicity <> "" Then
                            .Parameters.AddWithValue("@Ethnicity", _employee.Ethnicity)
                            MySQLQuery += ",Ethnicity=@Ethnicity"
                        End If

                        If _employee.Disabled <> "" Then
                            .Parameters.AddWithValue("@Disabled", _employee.Disabled)
                            MySQLQuery += ",Disabled=@Disabled"
                        End If

                        If _employee.DisabilityDesc <> "" Then
                            .Parameters.AddWithValue("@DisabilityDesc", _employee.DisabilityDesc)
                            MySQLQuery += ",DisabilityDesc=@DisabilityDesc"
                        End If

                        If _employee.OnFile <> "" Then
                            .Parameters.AddWithValue("@OnFile", _employee.OnFile)
                            MySQLQuery += ",OnFile=@OnFile"
                        End If

                        If _employee.WorkAuthExpireDate <> "" Then
                            .Parameters.AddWithValue("@WorkAuthExpireDate", Convert.ToDateTime(_employee.WorkAuthExpireDate))
                            MySQLQuery += ",WorkAuthExpireDate=@WorkAuthExpireDate"
                        End If

                        If _employee.USVeteran <> "" Then
                            .Parameters.AddWithValue("@USVeteran", _employee.USVeteran)
                            MySQLQuery += ",USVeteran=@USVeteran"
                        End If

                        If _employee.MilitaryStatus <> "" Then
                            .Parameters.AddWithValue("@MilitaryStatus", _employee.MilitaryStatus)
                            MySQLQuery += ",MilitaryStatus=@MilitaryStatus"
                        End If

                        If _employee.PayPeriod <> "" Then
                            .Parameters.AddWithValue("@PayPeriod", _employee.PayPeriod)
                            MySQLQuery += ",PayPeriod=@PayPeriod"
                        End If

                        If _employee.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _employee.ClassRef_ListID)
                            MySQLQuery += ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If _employee.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _employee.ClassRef_FullName)
                            MySQLQuery += ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        If _employee.ClearEarnings <> "" Then
                            .Parameters.AddWithValue("@ClearEarnings", Convert.ToBoolean(_employee.ClearEarnings))
                            MySQLQuery += ",ClearEarnings=@ClearEarnings"
                        End If

                        ' This flag is also converted with Convert.ToBoolean, so text other than
                        ' "True" or "False" stops the employee row in the same way as IsActive.
                        If _employee.IsUsingTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@IsUsingTimeDataToCreatePaychecks", Convert.ToBoolean(_employee.IsUsingTimeDataToCreatePaychecks))
                            MySQLQuery += ",IsUsingTimeDataToCreatePaychecks=@IsUsingTimeDataToCreatePaychecks"
                        End If

                        ' IsUsingTimeDataToCreatePaychecks just above is converted, but this value
                        ' is bound as its raw text. Any non-empty string therefore reaches the
                        ' statement.
                        If _employee.UseTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", _employee.UseTimeDataToCreatePaychecks)
                            MySQLQuery += ",UseTimeDataToCreatePaychecks=@UseTimeDataToCreatePaychecks"
                        End If

                        If _employee.SH_HoursAvailable <> "" Then
                            ' The sick-hours and vacation-hours fields (available, accrued,
                            ' maximum, used, accrual period) are bound as text without conversion.
                            ' Only the two accrual start dates and the two IsResetting flags are
                            ' converted.
                            .Parameters.AddWithValue("@SH_HoursAvailable", _employee.SH_HoursAvailable)
                            MySQLQuery += ",SH_HoursAvailable=@SH_HoursAvailable"
                        End If

                        If _employee.SH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualPeriod", _employee.SH_AccrualPeriod)
                            MySQLQuery += ",SH_AccrualPeriod=@SH_AccrualPeriod"
                        End If

                        If _employee.SH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAccrued", _employee.SH_HoursAccrued)
                            MySQLQuery += ",SH_HoursAccrued=@SH_HoursAccrued"
                        End If

                        If _employee.SH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@SH_MaximumHours", _employee.SH_MaximumHours)
                            MySQLQuery += ",SH_MaximumHours=@SH_MaximumHours"
                        End If

                        If _employee.SH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@SH_IsResettingHoursEachNewYear", Convert.ToBoolean(_employee.SH_IsResettingHoursEachNewYear))
                            MySQLQuery += ",SH_IsResettingHoursEachNewYear=@SH_IsResettingHoursEachNewYear"
                        End If

                        If _employee.SH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@SH_HoursUsed", _employee.SH_HoursUsed)
                            MySQLQuery += ",SH_HoursUsed=@SH_HoursUsed"
                        End If

                        If _employee.SH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualStartDate", Convert.ToDateTime(_employee.SH_AccrualStartDate))
                            MySQLQuery += ",SH_AccrualStartDate=@SH_AccrualStartDate"
                        End If

                        If _employee.VH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAvailable", _employee.VH_HoursAvailable)
                            MySQLQuery += ",VH_HoursAvailable=@VH_HoursAvailable"
                        End If

                        If _employee.VH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualPeriod", _employee.VH_AccrualPeriod)
                            MySQLQuery += ",VH_AccrualPeriod=@VH_AccrualPeriod"
                        End If

                        If _employee.VH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAccrued", _employee.VH_HoursAccrued)
                            MySQLQuery += ",VH_HoursAccrued=@VH_HoursAccrued"
                        End If

                        If _employee.VH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@VH_MaximumHours", _employee.VH_MaximumHours)
                            MySQLQuery += ",VH_MaximumHours=@VH_MaximumHours"
                        End If

                        If _employee.VH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.ToBoolean(_employee.VH_IsResettingHoursEachNewYear))
                            MySQLQuery += ",VH_IsResettingHoursEachNewYear=@VH_IsResettingHoursEachNewYear"
                        End If

                        If _employee.VH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@VH_HoursUsed", _employee.VH_HoursUsed)
                            MySQLQuery += ",VH_HoursUsed=@VH_HoursUsed"
                        End If

                        If _employee.VH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualStartDate", Convert.ToDateTime(_employee.VH_AccrualStartDate))
                            MySQLQuery += ",VH_AccrualStartDate=@VH_AccrualStartDate"
                        End If

                        If _employee.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", _employee.CustomField1)
                            MySQLQuery += ",CustomField1=@CustomField1"
                        End If

                        If _employee.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", _employee.CustomField2)
                            MySQLQuery += ",CustomField2=@CustomField2"
                        End If

                        If _employee.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", _employee.CustomField3)
                            MySQLQuery += ",CustomField3=@CustomField3"
                        End If

                        If _employee.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", _employee.CustomField4)
                            MySQLQuery += ",CustomField4=@CustomField4"
                        End If

                        If _employee.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", _employee.CustomField5)
                            MySQLQuery += ",CustomField5=@CustomField5"
                        End If

                        If _employee.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", _employee.CustomField6)
                            MySQLQuery += ",CustomField6=@CustomField6"
                        End If

                        If _employee.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", _employee.CustomField7)
                            MySQLQuery += ",CustomField7=@CustomField7"
                        End If

                        If _employee.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", _employee.CustomField8)
                            MySQLQuery += ",CustomField8=@CustomField8"
                        End If

                        If _employee.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", _employee.CustomField9)
                            MySQLQuery += ",CustomField9=@CustomField9"
                        End If

                        If _employee.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", _employee.CustomField10)
                            MySQLQuery += ",CustomField10=@CustomField10"
                        End If

                        If _employee.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", _employee.CustomField11)
                            MySQLQuery += ",CustomField11=@CustomField11"
                        End If

                        If _employee.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", _employee.CustomField12)
                            MySQLQuery += ",CustomField12=@CustomField12"
                        End If

                        If _employee.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", _employee.CustomField13)
                            MySQLQuery += ",CustomField13=@CustomField13"
                        End If

                        If _employee.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", _employee.CustomField14)
                            MySQLQuery += ",CustomField14=@CustomField14"
                        End If

                        If _employee.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", _employee.CustomField15)
                            MySQLQuery += ",CustomField15=@CustomField15"
                        End If

                        ' LSData is written as an empty string on every update, so whatever the
                        ' column held before is replaced each time an existing employee is
                        ' rewritten. The INSERT branch does not name this column at all, so new
                        ' rows get whatever the table defines for it.
                        .Parameters.AddWithValue("@LSData", "")

                        ' LSData is always appended, so the SET list is never empty. An employee
                        ' whose fields are all empty still yields "UPDATE employee Set
                        ' ,LSData=@LSData", which the next line turns into "UPDATE employee Set
                        ' LSData=@LSData".
                        MySQLQuery += ",LSData=@LSData"
                        ' Worked example: with TimeCreated empty and Name "A", the text "UPDATE
                        ' employee Set ,Name=@Name,LSData=@LSData" becomes "UPDATE employee Set
                        ' Name=@Name,LSData=@LSData". When TimeCreated is present the search text
                        ' does not occur and the query is left unchanged.
                        MySQLQuery = MySQLQuery.Replace("UPDATE employee Set ,", "UPDATE employee Set ")
                        ' UserData is appended after the replace. LSData always comes before it,
                        ' so its leading comma always follows a SET item. An empty UserData is
                        ' left out and the stored value is kept.
                        If _employee.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _employee.UserData)
                            MySQLQuery += ",UserData=@UserData"
                        End If

                        ' The WHERE clause uses the same ListID that the COUNT query looked up, so
                        ' the row that was checked and the row that is updated are matched on one
                        ' key.
                        .Parameters.AddWithValue("@ListID", If(_employee.ListID, ""))
                        ' With only Name and UserData filled in, the finished text is "UPDATE
                        ' employee Set Name=@Name,LSData=@LSData,UserData=@UserData WHERE
                        ' ListID=@ListID".
                        MySQLQuery += " WHERE ListID=@ListID"

                        ' Connection, type and text are assigned only after every field has been
                        ' examined, because the statement text is not complete until then.
                        ' oConnMySQL must already be open.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = MySQLQuery
                    End With

                    ' An exception here, such as one for a column the table does not have, goes to
                    ' the Catch. gRowsUpdated is then not advanced for this employee.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    ' Reached only when ExecuteNonQuery returns without throwing. This counts
                    ' statements run, not rows changed, because the affected-row count is not
                    ' read.
                    gRowsUpdated += 1
                Else
                    '=== Define SQL Insert statement
                    FieldNames = ""
                    FieldValues = ""
                    ' Only the opening parenthesis is written now. The column list, the VALUES
                    ' keyword and the placeholder list are joined onto it after every field has
                    ' been checked.
                    MySQLQuery = "INSERT INTO employee ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' ListID opens the column list and carries no leading comma. Every later
                        ' field appends ",Column" to FieldNames and ",@Column" to FieldValues in
                        ' the same step. This keeps the two lists the same length and in the same
                        ' order, which the VALUES clause depends on.
                        If _employee.ListID <> "" Then
                            ' ListID is the only column added without a leading comma, so a
                            ' non-empty ListID is what gives the column list its first entry. No
                            ' leading comma is trimmed in this branch.
                            .Parameters.AddWithValue("@ListID", _employee.ListID)
                            FieldNames += "ListID"
                            FieldValues += "@ListID"
                        End If

                        If _employee.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_employee.TimeCreated))
                            FieldNames += ",TimeCreated"
                            FieldValues += ",@TimeCreated"
                        End If

                        If _employee.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_employee.TimeModified))
                            FieldNames += ",TimeModified"
                            FieldValues += ",@TimeModified"
                        End If

                        If _employee.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _employee.EditSequence)
                            FieldNames += ",EditSequence"
                            FieldValues += ",@EditSequence"
                        End If

                        If _employee.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _employee.Name)
                            FieldNames += ",Name"
                            FieldValues += ",@Name"
                        End If

                        If _employee.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_employee.IsActive))
                            FieldNames += ",IsActive"
                            FieldValues += ",@IsActive"
                        End If

                        If _employee.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", _employee.Salutation)
                            FieldNames += ",Salutation"
                            FieldValues += ",@Salutation"
                        End If

                        If _employee.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", _employee.FirstName)
                            FieldNames += ",FirstName"
                            FieldValues += ",@FirstName"
                        End If

                        If _employee.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", _employee.MiddleName)
                            FieldNames += ",MiddleName"
                            FieldValues += ",@MiddleName"
                        End If

                        If _employee.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", _employee.LastName)
                            FieldNames += ",LastName"
                            FieldValues += ",@LastName"
                        End If

                        If _employee.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", _employee.Suffix)
                            FieldNames += ",Suffix"
                            FieldValues += ",@Suffix"
                        End If

                        If _employee.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", _employee.JobTitle)
                            FieldNames += ",JobTitle"
                            FieldValues += ",@JobTitle"
                        End If

                        If _employee.SupervisorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_ListID", _employee.SupervisorRef_ListID)
                            FieldNames += ",SupervisorRef_ListID"
                            FieldValues += ",@SupervisorRef_ListID"
                        End If

                        If _employee.SupervisorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_FullName", _employee.SupervisorRef_FullName)
                            FieldNames += ",SupervisorRef_FullName"
                            FieldValues += ",@SupervisorRef_FullName"
                        End If

                        If _employee.Department <> "" Then
                            .Parameters.AddWithValue("@Department", _employee.Department)
                            FieldNames += ",Department"
                            FieldValues += ",@Department"
                        End If

                        If _employee.Description <> "" Then
                            .Parameters.AddWithValue("@Description", _employee.Description)
                            FieldNames += ",Description"
                            FieldValues += ",@Description"
                        End If

                        If _employee.TargetBonus <> "" Then
                            .Parameters.AddWithValue("@TargetBonus", Convert.ToDecimal(_employee.TargetBonus, Globalization.CultureInfo.InvariantCulture))
                            FieldNames += ",TargetBonus"
                            FieldValues += ",@TargetBonus"
                        End If

                        If _employee.EmployeeAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr1", _employee.EmployeeAddress_Addr1)
                            FieldNames += ",EmployeeAddress_Addr1"
                            FieldValues += ",@EmployeeAddress_Addr1"
                        End If

                        If _employee.EmployeeAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr2", _employee.EmployeeAddress_Addr2)
                            FieldNames += ",EmployeeAddress_Addr2"
                            FieldValues += ",@EmployeeAddress_Addr2"
                        End If

                        If _employee.EmployeeAddress_City <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_City", _employee.EmployeeAddress_City)
                            FieldNames += ",EmployeeAddress_City"
                            FieldValues += ",@EmployeeAddress_City"
                        End If

                        If _employee.EmployeeAddress_State <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_State", _employee.EmployeeAddress_State)
                            FieldNames += ",EmployeeAddress_State"
                            FieldValues += ",@EmployeeAddress_State"
                        End If

                        If _employee.EmployeeAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_PostalCode", _employee.EmployeeAddress_PostalCode)
                            FieldNames += ",EmployeeAddress_PostalCode"
                            FieldValues += ",@EmployeeAddress_PostalCode"
                        End If

                        If _employee.EmployeeAddress_Country <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Country", _employee.EmployeeAddress_Country)
                            FieldNames += ",EmployeeAddress_Country"
                            FieldValues += ",@EmployeeAddress_Country"
                        End If

                        If _employee.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", _employee.PrintAs)
                            FieldNames += ",PrintAs"
                            FieldValues += ",@PrintAs"
                        End If

                        If _employee.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", _employee.Phone)
                            FieldNames += ",Phone"
                            FieldValues += ",@Phone"
                        End If

                        If _employee.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", _employee.Mobile)
                            FieldNames += ",Mobile"
                            FieldValues += ",@Mobile"
                        End If

                        If _employee.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", _employee.Pager)
                            FieldNames += ",Pager"
                            FieldValues += ",@Pager"
                        End If

                        If _employee.PagerPIN <> "" Then
                            .Parameters.AddWithValue("@PagerPIN", _employee.PagerPIN)
                            FieldNames += ",PagerPIN"
                            FieldValues += ",@PagerPIN"
                        End If

                        If _employee.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", _employee.AltPhone)
                            FieldNames += ",AltPhone"
                            FieldValues += ",@AltPhone"
                        End If

                        If _employee.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", _employee.Fax)
                            FieldNames += ",Fax"
                            FieldValues += ",@Fax"
                        End If

                        If _employee.SSN <> "" Then
                            .Parameters.AddWithValue("@SSN", _employee.SSN)
                            FieldNames += ",SSN"
                            FieldValues += ",@SSN"
                        End If

                        If _employee.Email <> "" Then
                            .Parameters.AddWithValue("@Email", _employee.Email)
                            FieldNames += ",Email"
                            FieldValues += ",@Email"
                        End If

                        If _employee.EmployeeType <> "" Then
                            .Parameters.AddWithValue("@EmployeeType", _employee.EmployeeType)
                            FieldNames += ",EmployeeType"
                            FieldValues += ",@EmployeeType"
                        End If

                        If _employee.Gender <> "" Then
                            .Parameters.AddWithValue("@Gender", _employee.Gender)
                            FieldNames += ",Gender"
                            FieldValues += ",@Gender"
                        End If

                        If _employee.HiredDate <> "" Then
                            .Parameters.AddWithValue("@HiredDate", Convert.ToDateTime(_employee.HiredDate))
                            FieldNames += ",HiredDate"
                            FieldValues += ",@HiredDate"
                        End If

                        If _employee.ReleasedDate <> "" Then
                            .Parameters.AddWithValue("@ReleasedDate", Convert.ToDateTime(_employee.ReleasedDate))
                            FieldNames += ",ReleasedDate"
                            FieldValues += ",@ReleasedDate"
                        End If

                        If _employee.BirthDate <> "" Then
                            .Parameters.AddWithValue("@BirthDate", Convert.ToDateTime(_employee.BirthDate))
                            FieldNames += ",BirthDate"
                            FieldValues += ",@BirthDate"
                        End If

                        If _employee.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", _employee.AccountNumber)
                            FieldNames += ",AccountNumber"
                            FieldValues += ",@AccountNumber"
                        End If

                        If _employee.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _employee.Notes)
                            FieldNames += ",Notes"
                            FieldValues += ",@Notes"
                        End If

                        If _employee.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", _employee.BillingRateRef_ListID)
                            FieldNames += ",BillingRateRef_ListID"
                            FieldValues += ",@BillingRateRef_ListID"
                        End If

                        If _employee.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", _employee.BillingRateRef_FullName)
                            FieldNames += ",BillingRateRef_FullName"
                            FieldValues += ",@BillingRateRef_FullName"
                        End If

                        If _employee.EmergContactPrimaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryName", _employee.EmergContactPrimaryName)
                            FieldNames += ",EmergContactPrimaryName"
                            FieldValues += ",@EmergContactPrimaryName"
                        End If

                        If _employee.EmergContactPrimaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryValue", _employee.EmergContactPrimaryValue)
                            FieldNames += ",EmergContactPrimaryValue"
                            FieldValues += ",@EmergContactPrimaryValue"
                        End If

                        If _employee.EmergContactPrimaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryRelation", _employee.EmergContactPrimaryRelation)
                            FieldNames += ",EmergContactPrimaryRelation"
                            FieldValues += ",@EmergContactPrimaryRelation"
                        End If

                        If _employee.EmergContactSecondaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryName", _employee.EmergContactSecondaryName)
                            FieldNames += ",EmergContactSecondaryName"
                            FieldValues += ",@EmergContactSecondaryName"
                        End If

                        If _employee.EmergContactSecondaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryValue", _employee.EmergContactSecondaryValue)
                            FieldNames += ",EmergContactSecondaryValue"
                            FieldValues += ",@EmergContactSecondaryValue"
                        End If

                        If _employee.EmergContactSecondaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryRelation", _employee.EmergContactSecondaryRelation)
                            FieldNames += ",EmergContactSecondaryRelation"
                            FieldValues += ",@EmergContactSecondaryRelation"
                        End If

                        If _employee.PartOrFullTime <> "" Then
                            .Parameters.AddWithValue("@PartOrFullTime", _employee.PartOrFullTime)
                            FieldNames += ",PartOrFullTime"
                            FieldValues += ",@PartOrFullTime"
                        End If

                        If _employee.Exempt <> "" Then
                            .Parameters.AddWithValue("@Exempt", _employee.Exempt)
                            FieldNames += ",Exempt"
                            FieldValues += ",@Exempt"
                        End If

                        If _employee.KeyEmployee <> "" Then
                            .Parameters.AddWithValue("@KeyEmployee", _employee.KeyEmployee)
                            FieldNames += ",KeyEmployee"
                            FieldValues += ",@KeyEmployee"
                        End If

                        If _employee.OriginalHireDate <> "" Then
                            .Parameters.AddWithValue("@OriginalHireDate", Convert.ToDateTime(_employee.OriginalHireDate))
                            FieldNames += ",OriginalHireDate"
                            FieldValues += ",@OriginalHireDate"
                        End If

                        If _employee.AdjustedServiceDate <> "" Then
                            .Parameters.AddWithValue("@AdjustedServiceDate", Convert.ToDateTime(_employee.AdjustedServiceDate))
                            FieldNames += ",AdjustedServiceDate"
                            FieldValues += ",@AdjustedServiceDate"
                        End If

                        If _employee.USCitizen <> "" Then
                            .Parameters.AddWithValue("@USCitizen", _employee.USCitizen)
                            FieldNames += ",USCitizen"
                            FieldValues += ",@USCitizen"
                        End If

                        If _employee.Ethnicity <> "" Then
                            .Parameters.AddWithValue("@Ethnicity", _employee.Ethnicity)
                            FieldNames += ",Ethnicity"
                            FieldValues += ",@Ethnicity"
                        End If

                        If _employee.Disabled <> "" Then
                            .Parameters.AddWithValue("@Disabled", _employee.Disabled)
                            FieldNames += ",Disabled"
                            FieldValues += ",@Disabled"
                        End If

                        If _employee.DisabilityDesc <> "" Then
                            .Parameters.AddWithValue("@DisabilityDesc", _employee.DisabilityDesc)
                            FieldNames += ",DisabilityDesc"
                            FieldValues += ",@DisabilityDesc"
                        End If

                        If _employee.OnFile <> "" Then
                            .Parameters.AddWithValue("@OnFile", _employee.OnFile)
                            FieldNames += ",OnFile"
                            FieldValues += ",@OnFile"
                        End If

                        If _employee.WorkAuthExpireDate <> "" Then
                            .Parameters.AddWithValue("@WorkAuthExpireDate", Convert.ToDateTime(_employee.WorkAuthExpireDate))
                            FieldNames += ",WorkAuthExpireDate"
                            FieldValues += ",@WorkAuthExpireDate"
                        End If

                        If _employee.USVeteran <> "" Then
                            .Parameters.AddWithValue("@USVeteran", _employee.USVeteran)
                            FieldNames += ",USVeteran"
                            FieldValues += ",@USVeteran"
                        End If

                        If _employee.MilitaryStatus <> "" Then
                            .Parameters.AddWithValue("@MilitaryStatus", _employee.MilitaryStatus)
                            FieldNames += ",MilitaryStatus"
                            FieldValues += ",@MilitaryStatus"
                        End If

                        If _employee.PayPeriod <> "" Then
                            .Parameters.AddWithValue("@PayPeriod", _employee.PayPeriod)
                            FieldNames += ",PayPeriod"
                            FieldValues += ",@PayPeriod"
                        End If

                        If _employee.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _employee.ClassRef_ListID)
                            FieldNames += ",ClassRef_ListID"
                            FieldValues += ",@ClassRef_ListID"
                        End If

                        If _employee.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _employee.ClassRef_FullName)
                            FieldNames += ",ClassRef_FullName"
                            FieldValues += ",@ClassRef_FullName"
                        End If

                        If _employee.ClearEarnings <> "" Then
                            .Parameters.AddWithValue("@ClearEarnings", Convert.ToBoolean(_employee.ClearEarnings))
                            FieldNames += ",ClearEarnings"
                            FieldValues += ",@ClearEarnings"
                        End If

                        If _employee.IsUsingTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@IsUsingTimeDataToCreatePaychecks", Convert.ToBoolean(_employee.IsUsingTimeDataToCreatePaychecks))
                            FieldNames += ",IsUsingTimeDataToCreatePaychecks"
                            FieldValues += ",@IsUsingTimeDataToCreatePaychecks"
                        End If

                        If _employee.UseTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", _employee.UseTimeDataToCreatePaychecks)
                            FieldNames += ",UseTimeDataToCreatePaychecks"
                            FieldValues += ",@UseTimeDataToCreatePaychecks"
                        End If

                        If _employee.SH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAvailable", _employee.SH_HoursAvailable)
                            FieldNames += ",SH_HoursAvailable"
                            FieldValues += ",@SH_HoursAvailable"
                        End If

                        If _employee.SH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualPeriod", _employee.SH_AccrualPeriod)
                            FieldNames += ",SH_AccrualPeriod"
                            FieldValues += ",@SH_AccrualPeriod"
                        End If

                        If _employee.SH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAccrued", _employee.SH_HoursAccrued)
                            FieldNames += ",SH_HoursAccrued"
                            FieldValues += ",@SH_HoursAccrued"
                        End If

                        If _employee.SH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@SH_MaximumHours", _employee.SH_MaximumHours)
                            FieldNames += ",SH_MaximumHours"
                            FieldValues += ",@SH_MaximumHours"
                        End If

                        If _employee.SH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@SH_IsResettingHoursEachNewYear", Convert.ToBoolean(_employee.SH_IsResettingHoursEachNewYear))
                            FieldNames += ",SH_IsResettingHoursEachNewYear"
                            FieldValues += ",@SH_IsResettingHoursEachNewYear"
                        End If

                        If _employee.SH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@SH_HoursUsed", _employee.SH_HoursUsed)
                            FieldNames += ",SH_HoursUsed"
                            FieldValues += ",@SH_HoursUsed"
                        End If

                        If _employee.SH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualStartDate", Convert.ToDateTime(_employee.SH_AccrualStartDate))
                            FieldNames += ",SH_AccrualStartDate"
                            FieldValues += ",@SH_AccrualStartDate"
                        End If

                        If _employee.VH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAvailable", _employee.VH_HoursAvailable)
                            FieldNames += ",VH_HoursAvailable"
                            FieldValues += ",@VH_HoursAvailable"
                        End If

                        If _employee.VH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualPeriod", _employee.VH_AccrualPeriod)
                            FieldNames += ",VH_AccrualPeriod"
                            FieldValues += ",@VH_AccrualPeriod"
                        End If

                        If _employee.VH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAccrued", _employee.VH_HoursAccrued)
                            FieldNames += ",VH_HoursAccrued"
                            FieldValues += ",@VH_HoursAccrued"
                        End If

                        If _employee.VH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@VH_MaximumHours", _employee.VH_MaximumHours)
                            FieldNames += ",VH_MaximumHours"
                            FieldValues += ",@VH_MaximumHours"
                        End If

                        If _employee.VH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.ToBoolean(_employee.VH_IsResettingHoursEachNewYear))
                            FieldNames += ",VH_IsResettingHoursEachNewYear"
                            FieldValues += ",@VH_IsResettingHoursEachNewYear"
                        End If

                        If _employee.VH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@VH_HoursUsed", _employee.VH_HoursUsed)
                            FieldNames += ",VH_HoursUsed"
                            FieldValues += ",@VH_HoursUsed"
                        End If

                        If _employee.VH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualStartDate", Convert.ToDateTime(_employee.VH_AccrualStartDate))
                            FieldNames += ",VH_AccrualStartDate"
                            FieldValues += ",@VH_AccrualStartDate"
                        End If

                        If _employee.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", _employee.CustomField1)
                            FieldNames += ",CustomField1"
                            FieldValues += ",@CustomField1"
                        End If

                        If _employee.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", _employee.CustomField2)
                            FieldNames += ",CustomField2"
                            FieldValues += ",@CustomField2"
                        End If

                        If _employee.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", _employee.CustomField3)
                            FieldNames += ",CustomField3"
                            FieldValues += ",@CustomField3"
                        End If

                        If _employee.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", _employee.CustomField4)
                            FieldNames += ",CustomField4"
                            FieldValues += ",@CustomField4"
                        End If

                        If _employee.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", _employee.CustomField5)
                            FieldNames += ",CustomField5"
                            FieldValues += ",@CustomField5"
                        End If

                        If _employee.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", _employee.CustomField6)
                            FieldNames += ",CustomField6"
                            FieldValues += ",@CustomField6"
                        End If

                        If _employee.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", _employee.CustomField7)
                            FieldNames += ",CustomField7"
                            FieldValues += ",@CustomField7"
                        End If

                        If _employee.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", _employee.CustomField8)
                            FieldNames += ",CustomField8"
                            FieldValues += ",@CustomField8"
                        End If

                        If _employee.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", _employee.CustomField9)
                            FieldNames += ",CustomField9"
                            FieldValues += ",@CustomField9"
                        End If

                        If _employee.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", _employee.CustomField10)
                            FieldNames += ",CustomField10"
                            FieldValues += ",@CustomField10"
                        End If

                        If _employee.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", _employee.CustomField11)
                            FieldNames += ",CustomField11"
                            FieldValues += ",@CustomField11"
                        End If

                        If _employee.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", _employee.CustomField12)
                            FieldNames += ",CustomField12"
                            FieldValues += ",@CustomField12"
                        End If

                        If _employee.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", _employee.CustomField13)
                            FieldNames += ",CustomField13"
                            FieldValues += ",@CustomField13"
                        End If

                        If _employee.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", _employee.CustomField14)
                            FieldNames += ",CustomField14"
                            FieldValues += ",@CustomField14"
                        End If

                        If _employee.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", _employee.CustomField15)
                            FieldNames += ",CustomField15"
                            FieldValues += ",@CustomField15"
                        End If

                        If _employee.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _employee.UserData)
                            FieldNames += ",UserData"
                            FieldValues += ",@UserData"
                        End If

                        ' Worked example: with only ListID, Name and IsActive filled in, the text
                        ' becomes "INSERT INTO employee ( ListID,Name,IsActive ) VALUES (
                        ' @ListID,@Name,@IsActive )". Columns left out take the table's default.
                        MySQLQuery += FieldNames & " ) VALUES ( " & FieldValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = MySQLQuery
                    End With

                    ' A failure here goes to the Catch, so gRowsAdded is unchanged and no row
                    ' exists for this employee.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    ' Like the update counter, this is reached only after the INSERT ran without
                    ' an exception.
                    gRowsAdded += 1

                End If
            Catch ex As Exception
                ' commandMySQL holds whichever command was assigned last: the COUNT lookup if that
                ' failed, otherwise the UPDATE or INSERT command. It is disposed here because a
                ' throw skips the Dispose that follows ExecuteNonQuery.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' MySQLQuery is reset to "" at the top of each pass. The logged text is therefore
                ' empty when the COUNT query itself fails, and otherwise holds the partly or fully
                ' built statement for this employee. On the insert path it is only "INSERT INTO
                ' employee ( " until the column lists are joined. Only parameter names appear in
                ' the text, never their values.
                glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & _employee.ListID & ". " & MySQLQuery & " " & ex.Message, gMyName, False)
                ' TableNameQB is passed for every error here and in the child passes, so child-row
                ' failures are reported under the same table name as failures on the employee row.
                NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "", Nothing)
            End Try
        Next

        '=== Processing the child records
        If gSupportSubTablesPopulate Then
            ' The child passes start only after every employee row has been attempted. They go
            ' over the whole input list, including employees whose own row failed above. Contacts
            ' are written for every employee first, then notes, then earnings.
            For Each _employee In _employeeList
                ' An employee with an empty contact list skips this block, so its stored
                ' contact rows are only deleted, in the Else below, and not replaced.
                If _employee.additionalContactList.Count > 0 Then
                    ' The Try wraps the delete and the whole inner loop. A failure on one contact
                    ' skips the remaining contacts of that employee, and the outer loop continues
                    ' with the next employee.
                    Try
                        ' Cancellation is checked only before each employee that has contacts, not
                        ' between individual contact rows.
                        If gCancel Then
                            ' The check runs before START TRANSACTION, so no transaction is open
                            ' for this employee when the method leaves here.
                            RaiseEvent CancelEvent()
                            ' Exit Sub here also skips the notes and earnings passes for every
                            ' employee. Contact rows already committed for earlier employees
                            ' remain.
                            Exit Sub
                        End If
                        ' Stored contact rows for this ListID are deleted before the new ones are
                        ' inserted. The table then holds the current list for this employee rather
                        ' than a merge with older rows.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The delete comes after START TRANSACTION, so it falls inside the block
                        ' that the COMMIT or the rollback in the Catch ends.
                        Call DeleteChildRecordFromDB("additionalcontactret", _employee.ListID)
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        ' recordSent and recordTotal restart for each employee. For an employee
                        ' with three contacts, progress reads 1/3, 2/3, 3/3 and then starts again
                        ' from 1 for the next employee.
                        Dim recordSent As Long = 0
                        ' The total is taken from the list before the loop, so the count of
                        ' progress events for each employee equals the size of its contact list.
                        Dim recordTotal As Long = _employee.additionalContactList.Count
                        ' Contacts are inserted one statement at a time, in list order.
                        For Each _additionalcontactret In _employee.additionalContactList
                            recordSent = recordSent + 1
                            RaiseEvent RecordEvent(recordSent, recordTotal)
                            ' Both lists are cleared for each contact because they still hold the
                            ' previous contact's or the employee insert's columns.
                            FieldNames = ""
                            FieldValues = ""
                            MySQLQuery = "INSERT INTO additionalcontactret ( "

                            ' A new command is created for each contact, so parameters from the
                            ' previous contact never carry over.
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' ContactName opens the column list without a leading comma, in
                                ' the same layout as the employee insert. Each later column adds
                                ' its name and placeholder together.
                                If _additionalcontactret.ContactName <> "" Then
                                    ' ContactName is the only contact column added without a
                                    ' leading comma, so the column list depends on ContactName
                                    ' being non-empty. This pass does not trim a leading comma.
                                    .Parameters.AddWithValue("@ContactName", _additionalcontactret.ContactName)
                                    FieldNames += "ContactName"
                                    FieldValues += "@ContactName"
                                End If

                                If _additionalcontactret.ContactValue <> "" Then
                                    .Parameters.AddWithValue("@ContactValue", _additionalcontactret.ContactValue)
                                    FieldNames += ",ContactValue"
                                    FieldValues += ",@ContactValue"
                                End If

                                ' PARENT_IDKEY is copied from the contact item and is not filled
                                ' in from _employee.ListID. An empty value leaves the column out.
                                If _additionalcontactret.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _additionalcontactret.PARENT_IDKEY)
                                    FieldNames += ",PARENT_IDKEY"
                                    FieldValues += ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means no sequence number, and the column is then
                                ' left out of the insert. Any other value is bound as its string
                                ' form, so 4 is sent as "4".
                                If _additionalcontactret.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _additionalcontactret.SeqNum.ToString)
                                    FieldNames += ",SeqNum"
                                    FieldValues += ",@SeqNum"
                                End If

                                ' Worked example: a contact with ContactName, ContactValue,
                                ' PARENT_IDKEY and SeqNum 2 gives "INSERT INTO
                                ' additionalcontactret (
                                ' ContactName,ContactValue,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @ContactName,@ContactValue,@PARENT_IDKEY,@SeqNum )".
                                MySQLQuery += FieldNames & " ) VALUES ( " & FieldValues & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = MySQLQuery
                            End With

                            ' Each insert runs as soon as it is built. A failure stops the loop
                            ' for this employee and sends control to the Catch.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' COMMIT is reached only after every contact of this employee was inserted
                        ' without an exception.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        ' The command of the failed contact is disposed here because the throw
                        ' skipped the Dispose inside the loop.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The log names the parent employee's ListID, not the child row, together
                        ' with the statement text as built when the error occurred.
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & _employee.ListID & ". " & MySQLQuery & " " & ex.Message, gMyName, False)
                        ' NewError gets an empty ListID and Nothing for the error list, so the
                        ' error record itself does not name the employee. Only the log entry above
                        ' does.
                        NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This call sits outside the Try, so an exception it throws is not caught in
                    ' this method and leaves it. It also runs after gCancel is set, because the
                    ' cancel check exists only in the other branch.
                    Call DeleteChildRecordFromDB("additionalcontactret", _employee.ListID)
                End If
            Next
            ' The notes pass starts only once contacts have been handled for every employee in the
            ' list.
            For Each _employee In _employeeList
                ' An employee with no notes skips this block, so its stored note rows are only
                ' deleted.
                If _employee.AdditionalNotesRetList.Count > 0 Then
                    Try
                        ' As in the contact pass, cancellation is seen only between employees that
                        ' have notes.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' A cancel here leaves contacts written for all employees and notes
                            ' only for those before this one. The earnings pass does not run.
                            Exit Sub
                        End If
                        ' Deleting before inserting makes the note rows for this ListID match the
                        ' current list instead of growing on each run.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' As in the contact pass, the delete sits inside the transaction block
                        ' opened just above.
                        Call DeleteChildRecordFromDB("additionalnotesret", _employee.ListID)
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        Dim recordSent As Long = 0
                        Dim recordTotal As Long = _employee.AdditionalNotesRetList.Count
                        For Each _additionalnotesret In _employee.AdditionalNotesRetList
                            recordSent = recordSent + 1
                            ' Progress restarts from 1 for each employee, as in the contact pass.
                            ' Only the status text raised before the loop tells the two passes
                            ' apart.
                            RaiseEvent RecordEvent(recordSent, recordTotal)
                            FieldNames = ""
                            FieldValues = ""
                            MySQLQuery = "INSERT INTO additionalnotesret ( "

                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' NoteID is the only note column added without a leading comma, so
                                ' the column list depends on a non-empty NoteID. No leading comma
                                ' is trimmed in this pass.
                                If _additionalnotesret.NoteID <> "" Then
                                    ' Integer.Parse throws on text that is not a whole number or
                                    ' lies outside the Int32 range, for example "12.0" or
                                    ' "3000000000". The remaining notes for this employee are then
                                    ' skipped.
                                    .Parameters.AddWithValue("@NoteID", Integer.Parse(_additionalnotesret.NoteID))
                                    FieldNames += "NoteID"
                                    FieldValues += "@NoteID"
                                End If

                                If _additionalnotesret.DateNote <> "" Then
                                    ' DateNote is parsed with the current culture, and a date it
                                    ' cannot read ends this employee's note pass through the Catch
                                    ' below.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(_additionalnotesret.DateNote))
                                    FieldNames += ",DateNote"
                                    FieldValues += ",@DateNote"
                                End If

                                If _additionalnotesret.Notes <> "" Then
                                    .Parameters.AddWithValue("@Notes", _additionalnotesret.Notes)
                                    FieldNames += ",Notes"
                                    FieldValues += ",@Notes"
                                End If

                                ' The parent key comes from the note item, not from
                                ' _employee.ListID.
                                If _additionalnotesret.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _additionalnotesret.PARENT_IDKEY)
                                    FieldNames += ",PARENT_IDKEY"
                                    FieldValues += ",@PARENT_IDKEY"
                                End If

                                ' -1 again marks an unset sequence number, and the column is
                                ' omitted in that case.
                                If _additionalnotesret.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _additionalnotesret.SeqNum.ToString)
                                    FieldNames += ",SeqNum"
                                    FieldValues += ",@SeqNum"
                                End If

                                ' Worked example: a note with NoteID "7", a DateNote and
                                ' PARENT_IDKEY gives "INSERT INTO additionalnotesret (
                                ' NoteID,DateNote,PARENT_IDKEY ) VALUES (
                                ' @NoteID,@DateNote,@PARENT_IDKEY )", with @NoteID bound as the
                                ' integer 7.
                                MySQLQuery += FieldNames & " ) VALUES ( " & FieldValues & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = MySQLQuery
                            End With

                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' COMMIT follows only when every note of this employee was inserted
                        ' without an exception.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback is issued before the log entry, so the transaction block is
                        ' closed even if logging itself throws.
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & _employee.ListID & ". " & MySQLQuery & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As in the contact pass, this delete is outside the Try and is not guarded by
                    ' gCancel.
                    Call DeleteChildRecordFromDB("additionalnotesret", _employee.ListID)
                End If
            Next
            ' Earnings are the last pass and run only after notes have been handled for every
            ' employee.
            For Each _employee In _employeeList
                ' An employee with no earnings skips this block, so any stored earnings rows for
                ' it are only deleted.
                If _employee.earningsList.Count > 0 Then
                    Try
                        ' Checked once per employee with earnings. A cancel raised during the
                        ' inner loop takes effect at the next such employee.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' A cancel here leaves contacts and notes written for all employees
                            ' and earnings only for those before this one.
                            Exit Sub
                        End If
                        ' Stored earnings rows for this ListID are removed first, so the new
                        ' inserts replace them rather than add to them.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The delete again falls inside the transaction block opened on the line
                        ' above.
                        Call DeleteChildRecordFromDB("earningsret", _employee.ListID)
                        RaiseEvent StatusEvent("Sending to database: Earnings")
                        Dim recordSent As Long = 0
                        Dim recordTotal As Long = _employee.earningsList.Count
                        For Each _earnings In _employee.earningsList
                            recordSent = recordSent + 1
                            RaiseEvent RecordEvent(recordSent, recordTotal)
                            FieldNames = ""
                            FieldValues = ""
                            MySQLQuery = "INSERT INTO earningsret ( "

                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' PayrollItemWageRef_ListID opens the column list without a
                                ' leading comma. Each later column adds its name and placeholder
                                ' in one step.
                                If _earnings.PayrollItemWageRef_ListID <> "" Then
                                    ' PayrollItemWageRef_ListID may be empty here. The trim before
                                    ' the join removes the comma that the next column would
                                    ' otherwise leave at the front.
                                    .Parameters.AddWithValue("@PayrollItemWageRef_ListID", _earnings.PayrollItemWageRef_ListID)
                                    FieldNames += "PayrollItemWageRef_ListID"
                                    FieldValues += "@PayrollItemWageRef_ListID"
                                End If

                                If _earnings.PayrollItemWageRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@PayrollItemWageRef_FullName", _earnings.PayrollItemWageRef_FullName)
                                    FieldNames += ",PayrollItemWageRef_FullName"
                                    FieldValues += ",@PayrollItemWageRef_FullName"
                                End If

                                If _earnings.Rate <> "" Then
                                    ' Rate and RatePercent are converted with the invariant culture,
                                    ' and text that does not parse stops the rest of this
                                    ' employee's earnings.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_earnings.Rate, Globalization.CultureInfo.InvariantCulture))
                                    FieldNames += ",Rate"
                                    FieldValues += ",@Rate"
                                End If

                                If _earnings.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(_earnings.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    FieldNames += ",RatePercent"
                                    FieldValues += ",@RatePercent"
                                End If

                                ' The parent key is read from the earnings item, not from
                                ' _employee.ListID.
                                If _earnings.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _earnings.PARENT_IDKEY)
                                    FieldNames += ",PARENT_IDKEY"
                                    FieldValues += ",@PARENT_IDKEY"
                                End If

                                ' -1 marks an unset sequence number. Any other value is sent as
                                ' its string form.
                                If _earnings.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _earnings.SeqNum.ToString)
                                    FieldNames += ",SeqNum"
                                    FieldValues += ",@SeqNum"
                                End If

                                ' Worked example: an earnings line with only
                                ' PayrollItemWageRef_ListID and Rate "15.25" gives "INSERT INTO
                                ' earningsret ( PayrollItemWageRef_ListID,Rate ) VALUES (
                                ' @PayrollItemWageRef_ListID,@Rate )", with @Rate bound as the
                                ' decimal 15.25 on any machine.
                                FieldNames = FieldNames.TrimStart(","c)
                                ' The placeholders are trimmed the same way, so both lists keep
                                ' the same number of entries in the same order.
                                FieldValues = FieldValues.TrimStart(","c)
                                MySQLQuery += FieldNames & " ) VALUES ( " & FieldValues & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = MySQLQuery
                            End With

                            ' A failed insert sends control to the Catch, and the remaining
                            ' earnings lines of this employee are skipped.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' COMMIT is reached only when every earnings line of this employee was
                        ' inserted without an exception.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The message carries the parent employee's ListID and the earnings
                        ' statement as far as it was built.
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & _employee.ListID & ". " & MySQLQuery & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete is outside the Try and runs whether or not gCancel is set, as in
                    ' the other two passes.
                    Call DeleteChildRecordFromDB("earningsret", _employee.ListID)
                End If
            Next
        End If
    End Sub

#End Region

#End Region

End Class
