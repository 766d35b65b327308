Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Employees

    ''' <summary>
    ''' Writes each employee to the SQL Server employee table. It updates the row when the ListID
    ''' already exists and inserts one otherwise. When gSupportSubTablesPopulate is set, it then
    ''' rewrites the additional contact, additional note and earnings child rows. Every command runs
    ''' on oConnSQL, which must already be open when this is called. A failure is logged per
    ''' employee and the loop carries on with the next one. A cancel returns at once and leaves
    ''' everything already written in place.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _employeeList As List(Of Employee))
        ' Declared outside the loop so the catch blocks can log the statement that was being built
        ' when the failure happened.
        Dim strSQL As String = ""
        ' Holds only the fixed COUNT query. It is rebuilt for each employee whose lookup runs and
        ' is not used again after the lookup.
        Dim selectSQL As String = ""
        ' paramList and paramValues are the column list and the matching parameter list of an
        ' INSERT. Both grow in the same order, so the Nth column pairs with the Nth parameter.
        Dim paramList As String = ""
        ' Both lists start as empty strings and only ever have text appended. Each insert below
        ' therefore works with a String, never Nothing, even when no column qualifies.
        Dim paramValues As String = ""
        ' Holds the boxed result of ExecuteScalar. It starts at 0, so the first record goes to the
        ' insert path when no lookup is made.
        Dim cnt As Object = 0

        ' Employees are written in list order, one command at a time, all on the same connection.
        ' An empty list writes nothing here, and the child passes below then have nothing to walk
        ' either.
        For Each _employee As Employee In _employeeList
            ' The lookup, every value conversion and the write all sit inside this Try. An
            ' exception from any of them abandons only the current employee. The next pass of the
            ' loop starts clean, apart from cnt and commandSQL, which keep their last values.
            Try
                ' Cancel is checked before each employee, so an employee that has started is
                ' always finished. A cancel here also skips every child table pass below.
                If gCancel Then
                    ' Handlers of CancelEvent run before the Return. The Return leaves from inside
                    ' the Try, and there is no Finally, so nothing else here runs. gRowsAdded and
                    ' gRowsUpdated keep the counts reached up to the previous employee.
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' Counted before any database work, so the progress figure includes records that
                ' go on to fail.
                gRecordSent += 1
                ' Reset so a failure in the lookup below is logged with an empty statement instead
                ' of the previous employee's SQL.
                strSQL = ""

                ' Every employee raises the same status text. Only the RecordEvent that follows
                ' tells one employee from the next.
                RaiseEvent StatusEvent("Sending to database: Employee")

                ' Progress is reported as records sent over gtotalRecord, for example 25 of 200.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup runs only when gSupportUserDataField is set, gAppendData
                ' is empty or a refresh is writing.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The query counts rows rather than fetching one. A new ListID gives 0, and a
                    ' ListID already stored twice gives 2, which still takes the update path.
                    selectSQL = "SELECT COUNT(*) FROM employee WHERE ListID = @ListID"
                    ' commandSQL is not declared in this method, so it is state of the class. The
                    ' lookup, both write paths, all child passes and every catch block reuse it.
                    ' Each step assigns a fresh SqlCommand to it before use.
                    commandSQL = New SqlCommand(selectSQL, oConnSQL)
                    ' A Nothing ListID is sent as an empty string. SqlClient treats a parameter
                    ' whose value is Nothing as not supplied, and the query would fail.
                    commandSQL.Parameters.AddWithValue("@ListID", If(_employee.ListID, ""))
                    ' COUNT(*) comes back as a boxed Integer. The comparison below is late-bound
                    ' because cnt is an Object.
                    cnt = commandSQL.ExecuteScalar()
                    ' The command is disposed as soon as the count is read, and cnt keeps the
                    ' value. When the lookup is skipped for a later employee, cnt still holds the
                    ' last count read, or 0 if no lookup has run.
                    commandSQL.Dispose()
                End If

                ' Any count above zero takes the update path, including a duplicate ListID. The
                ' UPDATE then changes every row that has that ListID.
                If cnt > 0 Then
                    ' Only fields with a non-empty value are written. A value that is empty in the
                    ' record therefore leaves the stored column unchanged rather than clearing it.
                    strSQL = "UPDATE employee Set "

                    ' The connection is attached only after the text is built, at the end of this
                    ' With block.
                    commandSQL = New SqlCommand()
                    ' Each conditional block below both adds a parameter and appends its own
                    ' clause. The text and the parameter collection therefore always name the same
                    ' set of columns, whatever subset of fields is filled.
                    With commandSQL
                        .Parameters.Clear()

                        ' This is the only clause with no leading comma. Each later clause appends
                        ' ",Column=@Column", so TimeCreated has to stay the first clause.
                        If _employee.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture and throws
                            ' FormatException on text it cannot read. The whole employee then
                            ' falls into the catch and is not written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_employee.TimeCreated))
                            ' Only the clause text is fixed. The value travels as a parameter, so
                            ' field content never becomes part of the SQL text and cannot alter
                            ' the statement.
                            strSQL = strSQL & "TimeCreated=@TimeCreated"
                        End If

                        ' In Visual Basic a Nothing string compares equal to "", so a field that
                        ' is Nothing fails each of these tests. Its column is left out, exactly as
                        ' for an empty field.
                        If _employee.TimeModified <> "" Then
                            ' This uses the same culture-dependent parse as TimeCreated. A failure
                            ' here abandons the whole employee even when TimeCreated parsed,
                            ' because nothing has been sent to the database yet.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_employee.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If

                        If _employee.EditSequence <> "" Then
                            ' EditSequence is stored as the text received, with no parse, so any
                            ' characters it holds reach the column unchanged.
                            .Parameters.AddWithValue("@EditSequence", _employee.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If

                        If _employee.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _employee.Name)
                            ' The test only checks for empty text, so a Name made of spaces counts
                            ' as filled and is written as spaces.
                            strSQL = strSQL & ",Name=@Name"
                        End If

                        If _employee.IsActive <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False" in any
                            ' letter case. Other text, such as "1", throws and the employee is
                            ' skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_employee.IsActive))
                            ' AddWithValue infers SqlDbType.Bit from the Boolean, so the value
                            ' reaches SQL Server as a bit, not as the text "True" or "False".
                            strSQL = strSQL & ",IsActive=@IsActive"
                        End If

                        If _employee.Salutation <> "" Then
                            ' AddWithValue infers NVarChar from a String value. Any conversion to
                            ' a different column type is left to SQL Server when the statement
                            ' runs.
                            .Parameters.AddWithValue("@Salutation", _employee.Salutation)
                            strSQL = strSQL & ",Salutation=@Salutation"
                        End If

                        If _employee.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", _employee.FirstName)
                            ' FirstName, MiddleName and LastName are each written on their own.
                            ' Nothing here combines them into Name or checks them against it.
                            strSQL = strSQL & ",FirstName=@FirstName"
                        End If

                        If _employee.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", _employee.MiddleName)
                            strSQL = strSQL & ",MiddleName=@MiddleName"
                        End If

                        If _employee.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", _employee.LastName)
                            strSQL = strSQL & ",LastName=@LastName"
                        End If

                        If _employee.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", _employee.Suffix)
                            strSQL = strSQL & ",Suffix=@Suffix"
                        End If

                        If _employee.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", _employee.JobTitle)
                            strSQL = strSQL & ",JobTitle=@JobTitle"
                        End If

                        If _employee.SupervisorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_ListID", _employee.SupervisorRef_ListID)
                            ' The supervisor ListID and FullName are tested separately. An update
                            ' that carries only one of them changes that column and keeps the
                            ' other as stored.
                            strSQL = strSQL & ",SupervisorRef_ListID=@SupervisorRef_ListID"
                        End If

                        If _employee.SupervisorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_FullName", _employee.SupervisorRef_FullName)
                            strSQL = strSQL & ",SupervisorRef_FullName=@SupervisorRef_FullName"
                        End If

                        If _employee.Department <> "" Then
                            .Parameters.AddWithValue("@Department", _employee.Department)
                            strSQL = strSQL & ",Department=@Department"
                        End If

                        If _employee.Description <> "" Then
                            .Parameters.AddWithValue("@Description", _employee.Description)
                            strSQL = strSQL & ",Description=@Description"
                        End If

                        ' The parse allows group separators. "1,250.00" becomes 1250.00, and a
                        ' comma meant as a decimal mark is read as a group separator, so "12,5"
                        ' becomes 125.
                        If _employee.TargetBonus <> "" Then
                            ' Convert.ToDecimal parses with the invariant culture's separators. An
                            ' unreadable amount, or one outside the Decimal range, throws and
                            ' skips the employee.
                            .Parameters.AddWithValue("@TargetBonus", Convert.ToDecimal(_employee.TargetBonus, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",TargetBonus=@TargetBonus"
                        End If

                        If _employee.EmployeeAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr1", _employee.EmployeeAddress_Addr1)
                            ' The six address parts are independent. A record with only a new City
                            ' updates City and leaves Addr1, Addr2, State, PostalCode and Country
                            ' as stored.
                            strSQL = strSQL & ",EmployeeAddress_Addr1=@EmployeeAddress_Addr1"
                        End If

                        If _employee.EmployeeAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr2", _employee.EmployeeAddress_Addr2)
                            strSQL = strSQL & ",EmployeeAddress_Addr2=@EmployeeAddress_Addr2"
                        End If

                        If _employee.EmployeeAddress_City <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_City", _employee.EmployeeAddress_City)
                            strSQL = strSQL & ",EmployeeAddress_City=@EmployeeAddress_City"
                        End If

                        If _employee.EmployeeAddress_State <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_State", _employee.EmployeeAddress_State)
                            strSQL = strSQL & ",EmployeeAddress_State=@EmployeeAddress_State"
                        End If

                        If _employee.EmployeeAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_PostalCode", _employee.EmployeeAddress_PostalCode)
                            strSQL = strSQL & ",EmployeeAddress_PostalCode=@EmployeeAddress_PostalCode"
                        End If

                        If _employee.EmployeeAddress_Country <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Country", _employee.EmployeeAddress_Country)
                            strSQL = strSQL & ",EmployeeAddress_Country=@EmployeeAddress_Country"
                        End If

                        If _employee.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", _employee.PrintAs)
                            strSQL = strSQL & ",PrintAs=@PrintAs"
                        End If

                        If _employee.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", _employee.Phone)
                            ' Phone, Mobile, Pager, PagerPIN, AltPhone and Fax are stored as the
                            ' text received, with no check of their format here.
                            strSQL = strSQL & ",Phone=@Phone"
                        End If

                        If _employee.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", _employee.Mobile)
                            strSQL = strSQL & ",Mobile=@Mobile"
                        End If

                        If _employee.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", _employee.Pager)
                            strSQL = strSQL & ",Pager=@Pager"
                        End If

                        If _employee.PagerPIN <> "" Then
                            .Parameters.AddWithValue("@PagerPIN", _employee.PagerPIN)
                            strSQL = strSQL & ",PagerPIN=@PagerPIN"
                        End If

                        If _employee.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", _employee.AltPhone)
                            strSQL = strSQL & ",AltPhone=@AltPhone"
                        End If

                        If _employee.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", _employee.Fax)
                            strSQL = strSQL & ",Fax=@Fax"
                        End If

                        If _employee.SSN <> "" Then
                            .Parameters.AddWithValue("@SSN", _employee.SSN)
                            strSQL = strSQL & ",SSN=@SSN"
                        End If

                        If _employee.Email <> "" Then
                            .Parameters.AddWithValue("@Email", _employee.Email)
                            ' Email is sent as received. No pattern check is made before the
                            ' write.
                            strSQL = strSQL & ",Email=@Email"
                        End If

                        If _employee.EmployeeType <> "" Then
                            .Parameters.AddWithValue("@EmployeeType", _employee.EmployeeType)
                            strSQL = strSQL & ",EmployeeType=@EmployeeType"
                        End If

                        If _employee.Gender <> "" Then
                            .Parameters.AddWithValue("@Gender", _employee.Gender)
                            strSQL = strSQL & ",Gender=@Gender"
                        End If

                        If _employee.HiredDate <> "" Then
                            ' HiredDate, ReleasedDate and BirthDate are parsed with the current
                            ' culture. The same text can give different dates, or fail, on
                            ' machines with different regional settings.
                            .Parameters.AddWithValue("@HiredDate", Convert.ToDateTime(_employee.HiredDate))
                            strSQL = strSQL & ",HiredDate=@HiredDate"
                        End If

                        If _employee.ReleasedDate <> "" Then
                            .Parameters.AddWithValue("@ReleasedDate", Convert.ToDateTime(_employee.ReleasedDate))
                            strSQL = strSQL & ",ReleasedDate=@ReleasedDate"
                        End If

                        If _employee.BirthDate <> "" Then
                            .Parameters.AddWithValue("@BirthDate", Convert.ToDateTime(_employee.BirthDate))
                            strSQL = strSQL & ",BirthDate=@BirthDate"
                        End If

                        If _employee.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", _employee.AccountNumber)
                            strSQL = strSQL & ",AccountNumber=@AccountNumber"
                        End If

                        If _employee.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _employee.Notes)
                            ' This is the employee row's own Notes column. The additionalnotesret
                            ' pass further down writes a separate Notes column for each note.
                            strSQL = strSQL & ",Notes=@Notes"
                        End If

                        If _employee.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", _employee.BillingRateRef_ListID)
                            ' The billing rate ListID and FullName are tested separately, so
                            ' either can change without the other.
                            strSQL = strSQL & ",BillingRateRef_ListID=@BillingRateRef_ListID"
                        End If

                        If _employee.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", _employee.BillingRateRef_FullName)
                            strSQL = strSQL & ",BillingRateRef_FullName=@BillingRateRef_FullName"
                        End If

                        If _employee.EmergContactPrimaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryName", _employee.EmergContactPrimaryName)
                            ' The primary and secondary emergency contact fields are all optional.
                            ' An update with only a new primary name keeps the stored value and
                            ' relation.
                            strSQL = strSQL & ",EmergContactPrimaryName=@EmergContactPrimaryName"
                        End If

                        If _employee.EmergContactPrimaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryValue", _employee.EmergContactPrimaryValue)
                            strSQL = strSQL & ",EmergContactPrimaryValue=@EmergContactPrimaryValue"
                        End If

                        If _employee.EmergContactPrimaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryRelation", _employee.EmergContactPrimaryRelation)
                            strSQL = strSQL & ",EmergContactPrimaryRelation=@EmergContactPrimaryRelation"
                        End If

                        If _employee.EmergContactSecondaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryName", _employee.EmergContactSecondaryName)
                            strSQL = strSQL & ",EmergContactSecondaryName=@EmergContactSecondaryName"
                        End If

                        If _employee.EmergContactSecondaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryValue", _employee.EmergContactSecondaryValue)
                            strSQL = strSQL & ",EmergContactSecondaryValue=@EmergContactSecondaryValue"
                        End If

                        If _employee.EmergContactSecondaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryRelation", _employee.EmergContactSecondaryRelation)
                            strSQL = strSQL & ",EmergContactSecondaryRelation=@EmergContactSecondaryRelation"
                        End If

                        If _employee.PartOrFullTime <> "" Then
                            .Parameters.AddWithValue("@PartOrFullTime", _employee.PartOrFullTime)
                            ' PartOrFullTime is sent as text with no conversion, so SQL Server
                            ' sees exactly the string received.
                            strSQL = strSQL & ",PartOrFullTime=@PartOrFullTime"
                        End If

                        ' Exempt, KeyEmployee and the other flag-like fields below are sent as
                        ' text with no conversion here. SQL Server converts them to the column
                        ' type, and a failed conversion raises an exception that the catch below
                        ' records.
                        If _employee.Exempt <> "" Then
                            .Parameters.AddWithValue("@Exempt", _employee.Exempt)
                            strSQL = strSQL & ",Exempt=@Exempt"
                        End If

                        If _employee.KeyEmployee <> "" Then
                            .Parameters.AddWithValue("@KeyEmployee", _employee.KeyEmployee)
                            strSQL = strSQL & ",KeyEmployee=@KeyEmployee"
                        End If

                        If _employee.OriginalHireDate <> "" Then
                            ' OriginalHireDate and AdjustedServiceDate use the same
                            ' culture-dependent date parse as the other dates. Either one failing
                            ' abandons the employee.
                            .Parameters.AddWithValue("@OriginalHireDate", Convert.ToDateTime(_employee.OriginalHireDate))
                            strSQL = strSQL & ",OriginalHireDate=@OriginalHireDate"
                        End If

                        If _employee.AdjustedServiceDate <> "" Then
                            .Parameters.AddWithValue("@AdjustedServiceDate", Convert.ToDateTime(_employee.AdjustedServiceDate))
                            strSQL = strSQL & ",AdjustedServiceDate=@AdjustedServiceDate"
                        End If

                        If _employee.USCitizen <> "" Then
                            .Parameters.AddWithValue("@USCitizen", _employee.USCitizen)
                            ' USCitizen, like Exempt and KeyEmployee, is passed as text. SQL
                            ' Server converts it when the statement runs.
                            strSQL = strSQL & ",USCitizen=@USCitizen"
                        End If

                        If _employee.Ethnicity <> "" Then
                            .Parameters.AddWithValue("@Ethnicity", _employee.Ethnicity)
                            strSQL = strSQL & ",Ethnicity=@Ethnicity"
                        End If

                        If _employee.Disabled <> "" Then
                            .Parameters.AddWithValue("@Disabled", _employee.Disabled)
                            strSQL = strSQL & ",Disabled=@Disabled"
                        End If

                        If _employee.DisabilityDesc <> "" Then
                            .Parameters.AddWithValue("@DisabilityDesc", _employee.DisabilityDesc)
                            strSQL = strSQL & ",DisabilityDesc=@DisabilityDesc"
                        End If

                        If _employee.OnFile <> "" Then
                            .Parameters.AddWithValue("@OnFile", _employee.OnFile)
                            strSQL = strSQL & ",OnFile=@OnFile"
                        End If

                        If _employee.WorkAuthExpireDate <> "" Then
                            ' A WorkAuthExpireDate that cannot be parsed throws before the UPDATE
                            ' text is complete. The catch then logs the partly built strSQL.
                            .Parameters.AddWithValue("@WorkAuthExpireDate", Convert.ToDateTime(_employee.WorkAuthExpireDate))
                            strSQL = strSQL & ",WorkAuthExpireDate=@WorkAuthExpireDate"
                        End If

                        If _employee.USVeteran <> "" Then
                            .Parameters.AddWithValue("@USVeteran", _employee.USVeteran)
                            strSQL = strSQL & ",USVeteran=@USVeteran"
                        End If

                        If _employee.MilitaryStatus <> "" Then
                            .Parameters.AddWithValue("@MilitaryStatus", _employee.MilitaryStatus)
                            strSQL = strSQL & ",MilitaryStatus=@MilitaryStatus"
                        End If

                        If _employee.PayPeriod <> "" Then
                            .Parameters.AddWithValue("@PayPeriod", _employee.PayPeriod)
                            ' PayPeriod is stored as the text received.
                            strSQL = strSQL & ",PayPeriod=@PayPeriod"
                        End If

                        If _employee.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _employee.ClassRef_ListID)
                            ' The class ListID and FullName are written independently, like the
                            ' other reference pairs.
                            strSQL = strSQL & ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If _employee.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _employee.ClassRef_FullName)
                            strSQL = strSQL & ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        If _employee.ClearEarnings <> "" Then
                            ' This follows the same Convert.ToBoolean rule as IsActive. The
                            ' earnings pass below does not read this flag: it clears and rewrites
                            ' earnings rows based only on whether earningsList has items.
                            .Parameters.AddWithValue("@ClearEarnings", Convert.ToBoolean(_employee.ClearEarnings))
                            strSQL = strSQL & ",ClearEarnings=@ClearEarnings"
                        End If

                        If _employee.IsUsingTimeDataToCreatePaychecks <> "" Then
                            ' These two similar fields take different paths.
                            ' IsUsingTimeDataToCreatePaychecks is converted to a Boolean here,
                            ' while UseTimeDataToCreatePaychecks below is sent as text, and only
                            ' the first can throw before the database sees it.
                            .Parameters.AddWithValue("@IsUsingTimeDataToCreatePaychecks", Convert.ToBoolean(_employee.IsUsingTimeDataToCreatePaychecks))
                            strSQL = strSQL & ",IsUsingTimeDataToCreatePaychecks=@IsUsingTimeDataToCreatePaychecks"
                        End If

                        If _employee.UseTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", _employee.UseTimeDataToCreatePaychecks)
                            strSQL = strSQL & ",UseTimeDataToCreatePaychecks=@UseTimeDataToCreatePaychecks"
                        End If

                        ' Hour figures are passed as text as well, and any conversion is left to
                        ' SQL Server. Only the reset flags and accrual start dates are converted
                        ' in this code.
                        If _employee.SH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAvailable", _employee.SH_HoursAvailable)
                            strSQL = strSQL & ",SH_HoursAvailable=@SH_HoursAvailable"
                        End If

                        If _employee.SH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualPeriod", _employee.SH_AccrualPeriod)
                            ' The accrual period is sent as text, with no check of its allowed
                            ' values.
                            strSQL = strSQL & ",SH_AccrualPeriod=@SH_AccrualPeriod"
                        End If

                        If _employee.SH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAccrued", _employee.SH_HoursAccrued)
                            strSQL = strSQL & ",SH_HoursAccrued=@SH_HoursAccrued"
                        End If

                        If _employee.SH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@SH_MaximumHours", _employee.SH_MaximumHours)
                            strSQL = strSQL & ",SH_MaximumHours=@SH_MaximumHours"
                        End If

                        If _employee.SH_IsResettingHoursEachNewYear <> "" Then
                            ' In the SH group only this reset flag is converted. "true" and
                            ' "FALSE" pass, while "yes" or "1" throws and abandons the employee.
                            .Parameters.AddWithValue("@SH_IsResettingHoursEachNewYear", Convert.ToBoolean(_employee.SH_IsResettingHoursEachNewYear))
                            strSQL = strSQL & ",SH_IsResettingHoursEachNewYear=@SH_IsResettingHoursEachNewYear"
                        End If

                        If _employee.SH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@SH_HoursUsed", _employee.SH_HoursUsed)
                            strSQL = strSQL & ",SH_HoursUsed=@SH_HoursUsed"
                        End If

                        If _employee.SH_AccrualStartDate <> "" Then
                            ' The accrual start date is parsed with the current culture, as the
                            ' other dates are.
                            .Parameters.AddWithValue("@SH_AccrualStartDate", Convert.ToDateTime(_employee.SH_AccrualStartDate))
                            strSQL = strSQL & ",SH_AccrualStartDate=@SH_AccrualStartDate"
                        End If

                        If _employee.VH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAvailable", _employee.VH_HoursAvailable)
                            ' The VH group mirrors the SH group field for field. It applies the
                            ' same conversions to the same kinds of fields, so a rule changed in
                            ' one group usually has to change in the other too.
                            strSQL = strSQL & ",VH_HoursAvailable=@VH_HoursAvailable"
                        End If

                        If _employee.VH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualPeriod", _employee.VH_AccrualPeriod)
                            strSQL = strSQL & ",VH_AccrualPeriod=@VH_AccrualPeriod"
                        End If

                        If _employee.VH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAccrued", _employee.VH_HoursAccrued)
                            strSQL = strSQL & ",VH_HoursAccrued=@VH_HoursAccrued"
                        End If

                        If _employee.VH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@VH_MaximumHours", _employee.VH_MaximumHours)
                            strSQL = strSQL & ",VH_MaximumHours=@VH_MaximumHours"
                        End If

                        If _employee.VH_IsResettingHoursEachNewYear <> "" Then
                            ' The VH reset flag follows the same Boolean rule as the SH one.
                            .Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.ToBoolean(_employee.VH_IsResettingHoursEachNewYear))
                            strSQL = strSQL & ",VH_IsResettingHoursEachNewYear=@VH_IsResettingHoursEachNewYear"
                        End If

                        If _employee.VH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@VH_HoursUsed", _employee.VH_HoursUsed)
                            strSQL = strSQL & ",VH_HoursUsed=@VH_HoursUsed"
                        End If

                        If _employee.VH_AccrualStartDate <> "" Then
                            ' The VH accrual start date takes the same culture-dependent parse.
                            .Parameters.AddWithValue("@VH_AccrualStartDate", Convert.ToDateTime(_employee.VH_AccrualStartDate))
                            strSQL = strSQL & ",VH_AccrualStartDate=@VH_AccrualStartDate"
                        End If

                        If _employee.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", _employee.CustomField1)
                            ' CustomField1 to CustomField15 are plain text. Each is written only
                            ' when non-empty, so a custom field cannot be cleared through this
                            ' path.
                            strSQL = strSQL & ",CustomField1=@CustomField1"
                        End If

                        If _employee.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", _employee.CustomField2)
                            strSQL = strSQL & ",CustomField2=@CustomField2"
                        End If

                        If _employee.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", _employee.CustomField3)
                            strSQL = strSQL & ",CustomField3=@CustomField3"
                        End If

                        If _employee.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", _employee.CustomField4)
                            strSQL = strSQL & ",CustomField4=@CustomField4"
                        End If

                        If _employee.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", _employee.CustomField5)
                            strSQL = strSQL & ",CustomField5=@CustomField5"
                        End If

                        If _employee.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", _employee.CustomField6)
                            strSQL = strSQL & ",CustomField6=@CustomField6"
                        End If

                        If _employee.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", _employee.CustomField7)
                            strSQL = strSQL & ",CustomField7=@CustomField7"
                        End If

                        If _employee.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", _employee.CustomField8)
                            strSQL = strSQL & ",CustomField8=@CustomField8"
                        End If

                        If _employee.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", _employee.CustomField9)
                            strSQL = strSQL & ",CustomField9=@CustomField9"
                        End If

                        If _employee.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", _employee.CustomField10)
                            ' CustomField10 onward follow the same pattern. Parameter names match
                            ' the column names one to one.
                            strSQL = strSQL & ",CustomField10=@CustomField10"
                        End If

                        If _employee.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", _employee.CustomField11)
                            strSQL = strSQL & ",CustomField11=@CustomField11"
                        End If

                        If _employee.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", _employee.CustomField12)
                            strSQL = strSQL & ",CustomField12=@CustomField12"
                        End If

                        If _employee.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", _employee.CustomField13)
                            strSQL = strSQL & ",CustomField13=@CustomField13"
                        End If

                        If _employee.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", _employee.CustomField14)
                            strSQL = strSQL & ",CustomField14=@CustomField14"
                        End If

                        If _employee.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", _employee.CustomField15)
                            strSQL = strSQL & ",CustomField15=@CustomField15"
                        End If

                        ' Unlike the other columns, LSData is written on every update, always as
                        ' an empty string, so any stored value is reset. The insert path never
                        ' sets it.
                        .Parameters.AddWithValue("@LSData", "")
                        strSQL = strSQL & ",LSData=@LSData"
                        ' When TimeCreated is empty, the text at this point starts "UPDATE
                        ' employee Set ,TimeModified=...". The Replace turns it into "UPDATE
                        ' employee Set TimeModified=...". LSData guarantees at least one clause,
                        ' so the text after Set is never empty.
                        strSQL = strSQL.Replace("UPDATE employee Set ,", "UPDATE employee Set ")

                        If _employee.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _employee.UserData)
                            ' UserData is appended after the Replace, which by then only matters
                            ' at the start of the text. It is written whenever it is non-empty,
                            ' whatever gSupportUserDataField holds.
                            strSQL = strSQL & ",UserData=@UserData"
                        End If

                        ' The row is matched on ListID, the same key the lookup counted. With
                        ' TimeCreated, Name and ListID set, the text is "UPDATE employee Set
                        ' TimeCreated=@TimeCreated,Name=@Name,LSData=@LSData WHERE
                        ' ListID=@ListID".
                        .Parameters.AddWithValue("@ListID", If(_employee.ListID, ""))
                        ' The WHERE clause is the last text appended, so every SET clause above,
                        ' UserData included, comes before it.
                        strSQL = strSQL & " WHERE ListID=@ListID"

                        ' The connection is attached only here, after the text is complete. No
                        ' transaction object is attached, so the parent write stands on its own.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With

                    ' The number of rows affected is not checked. gRowsUpdated counts statements
                    ' that ran without an error.
                    commandSQL.ExecuteNonQuery()
                    ' On success the command is disposed here. When the write throws, the catch
                    ' disposes it instead.
                    commandSQL.Dispose()
                    ' gRowsUpdated is qualified with GlobalVariable, while gRecordSent above is
                    ' not. Both are counters outside this class.
                    GlobalVariable.gRowsUpdated += 1

                Else ' Inserting record

                    ' Both lists are reset for each employee because the same variables are reused
                    ' by the child table passes.
                    paramList = ""
                    ' Resetting paramValues together with paramList keeps the two lists the same
                    ' length. A leftover entry in just one would pair columns with the wrong
                    ' parameters.
                    paramValues = ""
                    ' The opening parenthesis is followed by a space, so the full text reads
                    ' "INSERT INTO employee ( ListID,... )".
                    strSQL = "INSERT INTO employee ( "
                    ' A new command is created for each insert, so no parameter from the lookup or
                    ' an earlier employee is carried over.
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()


                        ' ListID is the only column added without a leading comma, so it has to
                        ' stay the first one.
                        If _employee.ListID <> "" Then
                            ' The update path wraps ListID in If(…, ""), but this one does not
                            ' need to. A Nothing ListID already fails the test above and the
                            ' column is left out.
                            .Parameters.AddWithValue("@ListID", _employee.ListID)
                            ' Column names and parameter names are appended in the same step. For
                            ' example, ListID then Name gives "ListID,Name" and "@ListID,@Name".
                            paramList = paramList & "ListID"
                            paramValues = paramValues & "@ListID"
                        End If

                        If _employee.TimeCreated <> "" Then
                            ' From here on, each block matches its update twin in its test and
                            ' conversion. A value that fails on the update path fails here too.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_employee.TimeCreated))
                            paramList = paramList & ",TimeCreated"
                            paramValues = paramValues & ",@TimeCreated"
                        End If

                        If _employee.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_employee.TimeModified))
                            paramList = paramList & ",TimeModified"
                            paramValues = paramValues & ",@TimeModified"
                        End If

                        If _employee.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _employee.EditSequence)
                            paramList = paramList & ",EditSequence"
                            paramValues = paramValues & ",@EditSequence"
                        End If

                        If _employee.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _employee.Name)
                            paramList = paramList & ",Name"
                            paramValues = paramValues & ",@Name"
                        End If

                        If _employee.IsActive <> "" Then
                            ' The same Convert.ToBoolean rule applies as on the update path. Text
                            ' other than True or False abandons the insert for this employee.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_employee.IsActive))
                            paramList = paramList & ",IsActive"
                            paramValues = paramValues & ",@IsActive"
                        End If

                        If _employee.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", _employee.Salutation)
                            paramList = paramList & ",Salutation"
                            paramValues = paramValues & ",@Salutation"
                        End If

                        If _employee.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", _employee.FirstName)
                            paramList = paramList & ",FirstName"
                            paramValues = paramValues & ",@FirstName"
                        End If

                        If _employee.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", _employee.MiddleName)
                            paramList = paramList & ",MiddleName"
                            paramValues = paramValues & ",@MiddleName"
                        End If

                        If _employee.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", _employee.LastName)
                            paramList = paramList & ",LastName"
                            paramValues = paramValues & ",@LastName"
                        End If

                        If _employee.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", _employee.Suffix)
                            paramList = paramList & ",Suffix"
                            paramValues = paramValues & ",@Suffix"
                        End If

                        If _employee.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", _employee.JobTitle)
                            paramList = paramList & ",JobTitle"
                            paramValues = paramValues & ",@JobTitle"
                        End If

                        If _employee.SupervisorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_ListID", _employee.SupervisorRef_ListID)
                            paramList = paramList & ",SupervisorRef_ListID"
                            paramValues = paramValues & ",@SupervisorRef_ListID"
                        End If

                        If _employee.SupervisorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_FullName", _employee.SupervisorRef_FullName)
                            paramList = paramList & ",SupervisorRef_FullName"
                            paramValues = paramValues & ",@SupervisorRef_FullName"
                        End If

                        If _employee.Department <> "" Then
                            .Parameters.AddWithValue("@Department", _employee.Department)
                            paramList = paramList & ",Department"
                            paramValues = paramValues & ",@Department"
                        End If

                        If _employee.Description <> "" Then
                            .Parameters.AddWithValue("@Description", _employee.Description)
                            paramList = paramList & ",Description"
                            paramValues = paramValues & ",@Description"
                        End If

                        If _employee.TargetBonus <> "" Then
                            ' This is the same invariant Decimal parse as the update. "2,000"
                            ' gives 2000, and a value beyond the Decimal range throws.
                            .Parameters.AddWithValue("@TargetBonus", Convert.ToDecimal(_employee.TargetBonus, Globalization.CultureInfo.InvariantCulture))
                            paramList = paramList & ",TargetBonus"
                            paramValues = paramValues & ",@TargetBonus"
                        End If

                        If _employee.EmployeeAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr1", _employee.EmployeeAddress_Addr1)
                            paramList = paramList & ",EmployeeAddress_Addr1"
                            paramValues = paramValues & ",@EmployeeAddress_Addr1"
                        End If

                        If _employee.EmployeeAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr2", _employee.EmployeeAddress_Addr2)
                            paramList = paramList & ",EmployeeAddress_Addr2"
                            paramValues = paramValues & ",@EmployeeAddress_Addr2"
                        End If

                        If _employee.EmployeeAddress_City <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_City", _employee.EmployeeAddress_City)
                            paramList = paramList & ",EmployeeAddress_City"
                            paramValues = paramValues & ",@EmployeeAddress_City"
                        End If

                        If _employee.EmployeeAddress_State <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_State", _employee.EmployeeAddress_State)
                            paramList = paramList & ",EmployeeAddress_State"
                            paramValues = paramValues & ",@EmployeeAddress_State"
                        End If

                        If _employee.EmployeeAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_PostalCode", _employee.EmployeeAddress_PostalCode)
                            paramList = paramList & ",EmployeeAddress_PostalCode"
                            paramValues = paramValues & ",@EmployeeAddress_PostalCode"
                        End If

                        If _employee.EmployeeAddress_Country <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Country", _employee.EmployeeAddress_Country)
                            paramList = paramList & ",EmployeeAddress_Country"
                            paramValues = paramValues & ",@EmployeeAddress_Country"
                        End If

                        If _employee.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", _employee.PrintAs)
                            paramList = paramList & ",PrintAs"
                            paramValues = paramValues & ",@PrintAs"
                        End If

                        If _employee.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", _employee.Phone)
                            paramList = paramList & ",Phone"
                            paramValues = paramValues & ",@Phone"
                        End If

                        If _employee.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", _employee.Mobile)
                            paramList = paramList & ",Mobile"
                            paramValues = paramValues & ",@Mobile"
                        End If

                        If _employee.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", _employee.Pager)
                            paramList = paramList & ",Pager"
                            paramValues = paramValues & ",@Pager"
                        End If

                        If _employee.PagerPIN <> "" Then
                            .Parameters.AddWithValue("@PagerPIN", _employee.PagerPIN)
                            paramList = paramList & ",PagerPIN"
                            paramValues = paramValues & ",@PagerPIN"
                        End If

                        If _employee.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", _employee.AltPhone)
                            paramList = paramList & ",AltPhone"
                            paramValues = paramValues & ",@AltPhone"
                        End If

                        If _employee.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", _employee.Fax)
                            paramList = paramList & ",Fax"
                            paramValues = paramValues & ",@Fax"
                        End If

                        If _employee.SSN <> "" Then
                            ' SSN is passed only as a parameter. Its value appears in the
                            ' parameter collection and never in the INSERT text.
                            .Parameters.AddWithValue("@SSN", _employee.SSN)
                            paramList = paramList & ",SSN"
                            paramValues = paramValues & ",@SSN"
                        End If

                        If _employee.Email <> "" Then
                            .Parameters.AddWithValue("@Email", _employee.Email)
                            paramList = paramList & ",Email"
                            paramValues = paramValues & ",@Email"
                        End If

                        If _employee.EmployeeType <> "" Then
                            .Parameters.AddWithValue("@EmployeeType", _employee.EmployeeType)
                            paramList = paramList & ",EmployeeType"
                            paramValues = paramValues & ",@EmployeeType"
                        End If

                        If _employee.Gender <> "" Then
                            .Parameters.AddWithValue("@Gender", _employee.Gender)
                            paramList = paramList & ",Gender"
                            paramValues = paramValues & ",@Gender"
                        End If

                        If _employee.HiredDate <> "" Then
                            ' HiredDate, ReleasedDate and BirthDate go in as DateTime parameters
                            ' after the culture-dependent parse.
                            .Parameters.AddWithValue("@HiredDate", Convert.ToDateTime(_employee.HiredDate))
                            paramList = paramList & ",HiredDate"
                            paramValues = paramValues & ",@HiredDate"
                        End If

                        If _employee.ReleasedDate <> "" Then
                            .Parameters.AddWithValue("@ReleasedDate", Convert.ToDateTime(_employee.ReleasedDate))
                            paramList = paramList & ",ReleasedDate"
                            paramValues = paramValues & ",@ReleasedDate"
                        End If

                        If _employee.BirthDate <> "" Then
                            .Parameters.AddWithValue("@BirthDate", Convert.ToDateTime(_employee.BirthDate))
                            paramList = paramList & ",BirthDate"
                            paramValues = paramValues & ",@BirthDate"
                        End If

                        If _employee.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", _employee.AccountNumber)
                            paramList = paramList & ",AccountNumber"
                            paramValues = paramValues & ",@AccountNumber"
                        End If

                        If _employee.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _employee.Notes)
                            paramList = paramList & ",Notes"
                            paramValues = paramValues & ",@Notes"
                        End If

                        If _employee.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", _employee.BillingRateRef_ListID)
                            paramList = paramList & ",BillingRateRef_ListID"
                            paramValues = paramValues & ",@BillingRateRef_ListID"
                        End If

                        If _employee.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", _employee.BillingRateRef_FullName)
                            paramList = paramList & ",BillingRateRef_FullName"
                            paramValues = paramValues & ",@BillingRateRef_FullName"
                        End If

                        If _employee.EmergContactPrimaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryName", _employee.EmergContactPrimaryName)
                            paramList = paramList & ",EmergContactPrimaryName"
                            paramValues = paramValues & ",@EmergContactPrimaryName"
                        End If

                        If _employee.EmergContactPrimaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryValue", _employee.EmergContactPrimaryValue)
                            paramList = paramList & ",EmergContactPrimaryValue"
                            paramValues = paramValues & ",@EmergContactPrimaryValue"
                        End If

                        If _employee.EmergContactPrimaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryRelation", _employee.EmergContactPrimaryRelation)
                            paramList = paramList & ",EmergContactPrimaryRelation"
                            paramValues = paramValues & ",@EmergContactPrimaryRelation"
                        End If

                        If _employee.EmergContactSecondaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryName", _employee.EmergContactSecondaryName)
                            paramList = paramList & ",EmergContactSecondaryName"
                            paramValues = paramValues & ",@EmergContactSecondaryName"
                        End If

                        If _employee.EmergContactSecondaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryValue", _employee.EmergContactSecondaryValue)
                            paramList = paramList & ",EmergContactSecondaryValue"
                            paramValues = paramValues & ",@EmergContactSecondaryValue"
                        End If

                        If _employee.EmergContactSecondaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryRelation", _employee.EmergContactSecondaryRelation)
                            paramList = paramList & ",EmergContactSecondaryRelation"
                            paramValues = paramValues & ",@EmergContactSecondaryRelation"
                        End If

                        If _employee.PartOrFullTime <> "" Then
                            .Parameters.AddWithValue("@PartOrFullTime", _employee.PartOrFullTime)
                            paramList = paramList & ",PartOrFullTime"
                            paramValues = paramValues & ",@PartOrFullTime"
                        End If

                        If _employee.Exempt <> "" Then
                            ' Exempt, KeyEmployee and the other flag-like fields go in as text, as
                            ' they do on the update path.
                            .Parameters.AddWithValue("@Exempt", _employee.Exempt)
                            paramList = paramList & ",Exempt"
                            paramValues = paramValues & ",@Exempt"
                        End If

                        If _employee.KeyEmployee <> "" Then
                            .Parameters.AddWithValue("@KeyEmployee", _employee.KeyEmployee)
                            paramList = paramList & ",KeyEmployee"
                            paramValues = paramValues & ",@KeyEmployee"
                        End If

                        If _employee.OriginalHireDate <> "" Then
                            .Parameters.AddWithValue("@OriginalHireDate", Convert.ToDateTime(_employee.OriginalHireDate))
                            paramList = paramList & ",OriginalHireDate"
                            paramValues = paramValues & ",@OriginalHireDate"
                        End If

                        If _employee.AdjustedServiceDate <> "" Then
                            .Parameters.AddWithValue("@AdjustedServiceDate", Convert.ToDateTime(_employee.AdjustedServiceDate))
                            paramList = paramList & ",AdjustedServiceDate"
                            paramValues = paramValues & ",@AdjustedServiceDate"
                        End If

                        If _employee.USCitizen <> "" Then
                            .Parameters.AddWithValue("@USCitizen", _employee.USCitizen)
                            paramList = paramList & ",USCitizen"
                            paramValues = paramValues & ",@USCitizen"
                        End If

                        If _employee.Ethnicity <> "" Then
                            .Parameters.AddWithValue("@Ethnicity", _employee.Ethnicity)
                            paramList = paramList & ",Ethnicity"
                            paramValues = paramValues & ",@Ethnicity"
                        End If

                        If _employee.Disabled <> "" Then
                            .Parameters.AddWithValue("@Disabled", _employee.Disabled)
                            paramList = paramList & ",Disabled"
                            paramValues = paramValues & ",@Disabled"
                        End If

                        If _employee.DisabilityDesc <> "" Then
                            .Parameters.AddWithValue("@DisabilityDesc", _employee.DisabilityDesc)
                            paramList = paramList & ",DisabilityDesc"
                            paramValues = paramValues & ",@DisabilityDesc"
                        End If

                        If _employee.OnFile <> "" Then
                            .Parameters.AddWithValue("@OnFile", _employee.OnFile)
                            paramList = paramList & ",OnFile"
                            paramValues = paramValues & ",@OnFile"
                        End If

                        If _employee.WorkAuthExpireDate <> "" Then
                            .Parameters.AddWithValue("@WorkAuthExpireDate", Convert.ToDateTime(_employee.WorkAuthExpireDate))
                            paramList = paramList & ",WorkAuthExpireDate"
                            paramValues = paramValues & ",@WorkAuthExpireDate"
                        End If

                        If _employee.USVeteran <> "" Then
                            .Parameters.AddWithValue("@USVeteran", _employee.USVeteran)
                            paramList = paramList & ",USVeteran"
                            paramValues = paramValues & ",@USVeteran"
                        End If

                        If _employee.MilitaryStatus <> "" Then
                            .Parameters.AddWithValue("@MilitaryStatus", _employee.MilitaryStatus)
                            paramList = paramList & ",MilitaryStatus"
                            paramValues = paramValues & ",@MilitaryStatus"
                        End If

                        If _employee.PayPeriod <> "" Then
                            .Parameters.AddWithValue("@PayPeriod", _employee.PayPeriod)
                            paramList = paramList & ",PayPeriod"
                            paramValues = paramValues & ",@PayPeriod"
                        End If

                        If _employee.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _employee.ClassRef_ListID)
                            paramList = paramList & ",ClassRef_ListID"
                            paramValues = paramValues & ",@ClassRef_ListID"
                        End If

                        If _employee.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _employee.ClassRef_FullName)
                            paramList = paramList & ",ClassRef_FullName"
                            paramValues = paramValues & ",@ClassRef_FullName"
                        End If

                        If _employee.ClearEarnings <> "" Then
                            ' An unreadable ClearEarnings stops this employee's insert before any
                            ' statement runs.
                            .Parameters.AddWithValue("@ClearEarnings", Convert.ToBoolean(_employee.ClearEarnings))
                            paramList = paramList & ",ClearEarnings"
                            paramValues = paramValues & ",@ClearEarnings"
                        End If

                        If _employee.IsUsingTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@IsUsingTimeDataToCreatePaychecks", Convert.ToBoolean(_employee.IsUsingTimeDataToCreatePaychecks))
                            paramList = paramList & ",IsUsingTimeDataToCreatePaychecks"
                            paramValues = paramValues & ",@IsUsingTimeDataToCreatePaychecks"
                        End If

                        If _employee.UseTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", _employee.UseTimeDataToCreatePaychecks)
                            paramList = paramList & ",UseTimeDataToCreatePaychecks"
                            paramValues = paramValues & ",@UseTimeDataToCreatePaychecks"
                        End If

                        If _employee.SH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAvailable", _employee.SH_HoursAvailable)
                            paramList = paramList & ",SH_HoursAvailable"
                            paramValues = paramValues & ",@SH_HoursAvailable"
                        End If

                        If _employee.SH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualPeriod", _employee.SH_AccrualPeriod)
                            paramList = paramList & ",SH_AccrualPeriod"
                            paramValues = paramValues & ",@SH_AccrualPeriod"
                        End If

                        If _employee.SH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAccrued", _employee.SH_HoursAccrued)
                            paramList = paramList & ",SH_HoursAccrued"
                            paramValues = paramValues & ",@SH_HoursAccrued"
                        End If

                        If _employee.SH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@SH_MaximumHours", _employee.SH_MaximumHours)
                            paramList = paramList & ",SH_MaximumHours"
                            paramValues = paramValues & ",@SH_MaximumHours"
                        End If

                        If _employee.SH_IsResettingHoursEachNewYear <> "" Then
                            ' The SH and VH reset flags are the only Boolean conversions in the
                            ' accrual groups.
                            .Parameters.AddWithValue("@SH_IsResettingHoursEachNewYear", Convert.ToBoolean(_employee.SH_IsResettingHoursEachNewYear))
                            paramList = paramList & ",SH_IsResettingHoursEachNewYear"
                            paramValues = paramValues & ",@SH_IsResettingHoursEachNewYear"
                        End If

                        If _employee.SH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@SH_HoursUsed", _employee.SH_HoursUsed)
                            paramList = paramList & ",SH_HoursUsed"
                            paramValues = paramValues & ",@SH_HoursUsed"
                        End If

                        If _employee.SH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualStartDate", Convert.ToDateTime(_employee.SH_AccrualStartDate))
                            paramList = paramList & ",SH_AccrualStartDate"
                            paramValues = paramValues & ",@SH_AccrualStartDate"
                        End If

                        If _employee.VH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAvailable", _employee.VH_HoursAvailable)
                            paramList = paramList & ",VH_HoursAvailable"
                            paramValues = paramValues & ",@VH_HoursAvailable"
                        End If

                        If _employee.VH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualPeriod", _employee.VH_AccrualPeriod)
                            paramList = paramList & ",VH_AccrualPeriod"
                            paramValues = paramValues & ",@VH_AccrualPeriod"
                        End If

                        If _employee.VH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAccrued", _employee.VH_HoursAccrued)
                            paramList = paramList & ",VH_HoursAccrued"
                            paramValues = paramValues & ",@VH_HoursAccrued"
                        End If

                        If _employee.VH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@VH_MaximumHours", _employee.VH_MaximumHours)
                            paramList = paramList & ",VH_MaximumHours"
                            paramValues = paramValues & ",@VH_MaximumHours"
                        End If

                        If _employee.VH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.ToBoolean(_employee.VH_IsResettingHoursEachNewYear))
                            paramList = paramList & ",VH_IsResettingHoursEachNewYear"
                            paramValues = paramValues & ",@VH_IsResettingHoursEachNewYear"
                        End If

                        If _employee.VH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@VH_HoursUsed", _employee.VH_HoursUsed)
                            paramList = paramList & ",VH_HoursUsed"
                            paramValues = paramValues & ",@VH_HoursUsed"
                        End If

                        If _employee.VH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualStartDate", Convert.ToDateTime(_employee.VH_AccrualStartDate))
                            paramList = paramList & ",VH_AccrualStartDate"
                            paramValues = paramValues & ",@VH_AccrualStartDate"
                        End If

                        If _employee.CustomField1 <> "" Then
                            ' Custom fields left empty are not listed, so those columns take the
                            ' table's default on insert.
                            .Parameters.AddWithValue("@CustomField1", _employee.CustomField1)
                            paramList = paramList & ",CustomField1"
                            paramValues = paramValues & ",@CustomField1"
                        End If

                        If _employee.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", _employee.CustomField2)
                            paramList = paramList & ",CustomField2"
                            paramValues = paramValues & ",@CustomField2"
                        End If

                        If _employee.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", _employee.CustomField3)
                            paramList = paramList & ",CustomField3"
                            paramValues = paramValues & ",@CustomField3"
                        End If

                        If _employee.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", _employee.CustomField4)
                            paramList = paramList & ",CustomField4"
                            paramValues = paramValues & ",@CustomField4"
                        End If

                        If _employee.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", _employee.CustomField5)
                            paramList = paramList & ",CustomField5"
                            paramValues = paramValues & ",@CustomField5"
                        End If

                        If _employee.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", _employee.CustomField6)
                            paramList = paramList & ",CustomField6"
                            paramValues = paramValues & ",@CustomField6"
                        End If

                        If _employee.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", _employee.CustomField7)
                            paramList = paramList & ",CustomField7"
                            paramValues = paramValues & ",@CustomField7"
                        End If

                        If _employee.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", _employee.CustomField8)
                            paramList = paramList & ",CustomField8"
                            paramValues = paramValues & ",@CustomField8"
                        End If

                        If _employee.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", _employee.CustomField9)
                            paramList = paramList & ",CustomField9"
                            paramValues = paramValues & ",@CustomField9"
                        End If

                        If _employee.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", _employee.CustomField10)
                            paramList = paramList & ",CustomField10"
                            paramValues = paramValues & ",@CustomField10"
                        End If

                        If _employee.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", _employee.CustomField11)
                            paramList = paramList & ",CustomField11"
                            paramValues = paramValues & ",@CustomField11"
                        End If

                        If _employee.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", _employee.CustomField12)
                            paramList = paramList & ",CustomField12"
                            paramValues = paramValues & ",@CustomField12"
                        End If

                        If _employee.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", _employee.CustomField13)
                            paramList = paramList & ",CustomField13"
                            paramValues = paramValues & ",@CustomField13"
                        End If

                        If _employee.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", _employee.CustomField14)
                            paramList = paramList & ",CustomField14"
                            paramValues = paramValues & ",@CustomField14"
                        End If

                        If _employee.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", _employee.CustomField15)
                            paramList = paramList & ",CustomField15"
                            paramValues = paramValues & ",@CustomField15"
                        End If

                        If _employee.UserData <> "" Then
                            ' UserData is the last optional column. Unlike the update, the insert
                            ' never lists LSData, so that column starts with its default.
                            .Parameters.AddWithValue("@UserData", _employee.UserData)
                            paramList = paramList & ",UserData"
                            paramValues = paramValues & ",@UserData"
                        End If

                        ' With only ListID and Name set, this gives "INSERT INTO employee (
                        ' ListID,Name ) VALUES ( @ListID,@Name )". Columns left out take their
                        ' table defaults.
                        strSQL = strSQL + paramList + " ) VALUES ( " + paramValues + " )"

                        ' As on the update path, the connection is set only after the text is
                        ' complete, with no transaction attached.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL

                    End With

                    ' The returned row count is not read. Success is judged only by the absence of
                    ' an exception.
                    commandSQL.ExecuteNonQuery()
                    ' The command is disposed before the counter is raised. An exception from
                    ' ExecuteNonQuery skips both, and the catch disposes the command instead.
                    commandSQL.Dispose()
                    ' gRowsAdded counts only inserts that ran without an error.
                    GlobalVariable.gRowsAdded += 1

                End If

            Catch ex As Exception
                ' If a Convert call threw while the text was being built, the command disposed
                ' here is one that was never executed.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The logged statement holds only column and parameter names, never the values, so
                ' fields such as SSN do not reach the log. A Nothing ListID concatenates as an
                ' empty string here.
                glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & _employee.ListID & ". " & strSQL & " " & ex.Message, gMyName, False)
                ' After the failure is recorded, the loop goes on to the next employee, and this
                ' employee has no new or changed row in employee.
                NewError(TableNameQB, "Populating Sql Server db", ex.Message, "", Nothing)
            End Try
        Next

        ' The child passes start only after every employee has been attempted. They go through the
        ' whole list again, once per child table, whatever happened to each employee's own row.
        If gSupportSubTablesPopulate Then
            ' cnt2 and childCount are shared by all three child passes and reset for each
            ' employee. RecordEvent therefore shows progress within one employee's children, not
            ' across the list.
            Dim cnt2 As Long = 0
            ' childCount is set from the current employee's list before its inserts start and is
            ' not changed during them.
            Dim childCount As Long = 0
            'Child tables
            'Additional Contact Ret table


            For Each _employee As Employee In _employeeList
                ' An employee with no additional contacts gets only the delete, so contact rows
                ' already stored for it are removed and none are inserted.
                If _employee.additionalContactList.Count > 0 Then

                    'update child table
                    Try
                        ' Checked once per employee and before the delete below. A cancel
                        ' therefore never stops between clearing an employee's contacts and
                        ' inserting the new ones.
                        If gCancel Then
                            ' A cancel here also stops the notes and earnings passes for every
                            ' employee. Contacts already committed for earlier employees stay in
                            ' place.
                            RaiseEvent CancelEvent()
                            ' This Return leaves the method before BEGIN TRANSACTION for this
                            ' employee, so no transaction is left open by it.
                            Return
                        End If

                        'delete previous child transactions
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' The ListID is passed as it stands. Unlike the parent lookup, no
                        ' empty-string substitute is made for Nothing here.
                        DeleteChildRecordFromDB("additionalcontactret", _employee.ListID)

                        ' This is raised once per employee that has contacts, after its old rows
                        ' have been deleted.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        ' Progress restarts for each employee. An employee with 3 contacts reports
                        ' 1 of 3, 2 of 3, then 3 of 3.
                        cnt2 = 0
                        ' The total is this employee's contact count, the denominator for the
                        ' RecordEvent calls below.
                        childCount = _employee.additionalContactList.Count

                        ' All inserts for one employee share the Try above. If one fails, the rest
                        ' of that employee's contacts are skipped, and the delete and the ones
                        ' already inserted are rolled back with the employee's transaction.
                        For Each _additionalContact As AdditionalContact In _employee.additionalContactList

                            cnt2 += 1
                            RaiseEvent RecordEvent(cnt2, childCount)

                            ' Each contact gets fresh lists, its own INSERT text and its own
                            ' command, so nothing from the previous contact's statement carries
                            ' over.
                            paramList = ""
                            paramValues = ""
                            strSQL = "INSERT INTO additionalcontactret ( "
                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()

                                ' ContactName is the only column added without a leading comma, so
                                ' it has to stay the first one.
                                If _additionalContact.ContactName <> "" Then
                                    ' A contact with no name leaves ContactName out of the column
                                    ' list.
                                    .Parameters.AddWithValue("@ContactName", _additionalContact.ContactName)
                                    paramList = paramList & "ContactName"
                                    paramValues = paramValues & "@ContactName"
                                End If

                                ' A ContactValue that is empty or Nothing is left out, so that
                                ' column takes its table default.
                                If _additionalContact.ContactValue <> "" Then
                                    .Parameters.AddWithValue("@ContactValue", _additionalContact.ContactValue)
                                    paramList = paramList & ",ContactValue"
                                    paramValues = paramValues & ",@ContactValue"
                                End If

                                'This code defines the relationship with the "parent" table record.
                                If _additionalContact.PARENT_IDKEY <> "" Then
                                    ' The link to the employee comes from the contact's own
                                    ' PARENT_IDKEY, not from _employee.ListID, which the delete
                                    ' above uses.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _additionalContact.PARENT_IDKEY)
                                    paramList = paramList & ",PARENT_IDKEY"
                                    paramValues = paramValues & ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 leaves the column out of the insert. Any other
                                ' value is sent as its text, for example 2 as "2".
                                If _additionalContact.SeqNum <> -1 Then
                                    ' The number goes in as an NVarChar parameter, and SQL Server
                                    ' converts the text to the column's type.
                                    .Parameters.AddWithValue("@SeqNum", _additionalContact.SeqNum.ToString)
                                    paramList = paramList & ",SeqNum"
                                    paramValues = paramValues & ",@SeqNum"
                                End If

                                ' With a name and a value only, this gives "INSERT INTO
                                ' additionalcontactret ( ContactName,ContactValue ) VALUES (
                                ' @ContactName,@ContactValue )".
                                strSQL = strSQL + paramList + " ) VALUES ( " + paramValues + " )"

                                ' The command gets no SqlTransaction object. The only transaction
                                ' steps in view are the BEGIN and COMMIT texts sent through
                                ' ExecSQLServerTxnText.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = strSQL

                            End With

                            ' The row count is ignored here, as in the parent writes.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' The commit is reached only when every contact for this employee has been
                        ' inserted. It covers the delete and all the inserts together.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        ' When the failure came from the delete or the COMMIT, the command
                        ' disposed here may be one already disposed after a successful insert.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The statement logged is the child insert that failed. The pass then
                        ' moves on to the next employee.
                        RollbackSQLServerTxn()
                        ' If BEGIN TRANSACTION, the delete or the COMMIT failed, strSQL still
                        ' holds the last statement built before it. That may belong to a previous
                        ' employee, so the logged text need not be the one that failed.
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & _employee.ListID & ". " & strSQL & " " & ex.Message, gMyName, False)
                        ' The error record uses the same arguments as the parent catch, so
                        ' child-table failures differ from parent ones only in the log line above.
                        NewError(TableNameQB, "Populating Sql Server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete runs outside any Try and outside a transaction. An exception
                    ' from it leaves the method and ends every remaining pass. The cancel flag is
                    ' read only on the branch above, so this delete runs whatever gCancel holds.
                    DeleteChildRecordFromDB("additionalcontactret", _employee.ListID)
                End If
            Next

            ' The notes pass starts only after the contacts pass has walked the whole list. A
            ' cancel here leaves every employee's contacts already written.
            For Each _employee As Employee In _employeeList
                ' An employee with no additional notes gets only the delete, so its stored note
                ' rows are removed.
                If _employee.AdditionalNotesRetList.Count > 0 Then

                    'update child table
                    Try
                        ' Checked before the delete, so a cancel never falls between clearing this
                        ' employee's notes and inserting the new ones.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' Returning here skips the earnings pass entirely, while contacts and
                            ' earlier employees' notes stay committed.
                            Return
                        End If

                        'delete previous child transactions
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' Old note rows for this ListID are removed inside the same transaction as
                        ' the new inserts.
                        DeleteChildRecordFromDB("additionalnotesret", _employee.ListID)

                        ' The status text is raised once per employee that has notes.
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                        ' Progress counts within this employee's notes only, restarting at 1 for
                        ' each employee.
                        cnt2 = 0
                        ' The total for the RecordEvent calls is this employee's note count only.
                        childCount = _employee.AdditionalNotesRetList.Count

                        ' One failing note ends the inserts for this employee's remaining notes,
                        ' and the delete and the notes inserted before it are rolled back.
                        For Each _additionalNotesRet As AdditionalNotesRet In _employee.AdditionalNotesRetList

                            cnt2 += 1
                            RaiseEvent RecordEvent(cnt2, childCount)

                            ' Both lists are cleared for every note, so the column and parameter
                            ' positions of one note never mix with the previous one.
                            paramList = ""
                            paramValues = ""
                            strSQL = "INSERT INTO additionalnotesret ( "
                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()

                                ' NoteID is the only column added without a leading comma, so it
                                ' has to stay the first one.
                                If _additionalNotesRet.NoteID <> "" Then
                                    ' Integer.Parse throws on text that is not a whole number or
                                    ' lies outside the Int32 range, above 2147483647. That ends
                                    ' this employee's notes.
                                    .Parameters.AddWithValue("@NoteID", Integer.Parse(_additionalNotesRet.NoteID))
                                    ' The parsed Integer goes in as an Int parameter, so "007" is
                                    ' stored as 7.
                                    paramList = paramList & "NoteID"
                                    paramValues = paramValues & "@NoteID"
                                End If

                                ' A note with an empty DateNote simply leaves the column out. Only
                                ' a non-empty date that cannot be read throws.
                                If _additionalNotesRet.DateNote <> "" Then
                                    ' The note date is parsed with the current culture, and
                                    ' unreadable text ends this employee's notes.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(_additionalNotesRet.DateNote))
                                    paramList = paramList & ",DateNote"
                                    paramValues = paramValues & ",@DateNote"
                                End If

                                If _additionalNotesRet.Notes <> "" Then
                                    ' This writes the note's own text into additionalnotesret,
                                    ' separate from the employee's Notes column.
                                    .Parameters.AddWithValue("@Notes", _additionalNotesRet.Notes)
                                    paramList = paramList & ",Notes"
                                    paramValues = paramValues & ",@Notes"
                                End If

                                'This code defines the relationship with the "parent" table record.
                                If _additionalNotesRet.PARENT_IDKEY <> "" Then
                                    ' As with contacts, the parent link comes from the note's
                                    ' PARENT_IDKEY, not from the ListID used in the delete.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _additionalNotesRet.PARENT_IDKEY)
                                    paramList = paramList & ",PARENT_IDKEY"
                                    paramValues = paramValues & ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 leaves the column out. Any other value goes as
                                ' its text and is converted by SQL Server.
                                If _additionalNotesRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _additionalNotesRet.SeqNum.ToString)
                                    paramList = paramList & ",SeqNum"
                                    paramValues = paramValues & ",@SeqNum"
                                End If

                                ' With NoteID and Notes set, this gives "INSERT INTO
                                ' additionalnotesret ( NoteID,Notes ) VALUES ( @NoteID,@Notes )".
                                strSQL = strSQL + paramList + " ) VALUES ( " + paramValues + " )"

                                ' As in the other passes, no transaction object is set on the
                                ' command.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = strSQL

                            End With

                            ' The notes for one employee go in one by one, in list order.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' Only after the last note succeeds does this commit make the delete and
                        ' the new notes permanent together.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        ' The command disposed here is the last one assigned. It may be a note
                        ' command that never ran, when Integer.Parse or the date parse threw.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The rollback comes before the log entry, so the database is asked to
                        ' undo this employee's note changes before the failure is recorded.
                        RollbackSQLServerTxn()
                        ' A failure from the delete or the commit logs whatever strSQL last held,
                        ' which may be an earlier note's INSERT.
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & _employee.ListID & ". " & strSQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql Server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Like the contacts Else, this delete has no Try, no transaction and no cancel
                    ' check. An exception from it ends the method.
                    DeleteChildRecordFromDB("additionalnotesret", _employee.ListID)
                End If
            Next

            ' Earnings form the last pass. It runs only after both the contacts and notes passes
            ' have walked the whole list.
            For Each _employee As Employee In _employeeList
                ' An employee with no earnings gets only the delete, so its stored earnings rows
                ' are removed.
                If _employee.earningsList.Count > 0 Then

                    'update child table
                    Try
                        ' Checked before the delete, so a cancel never falls between clearing this
                        ' employee's earnings and inserting the new ones.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' A cancel here leaves contacts and notes written for all employees,
                            ' and earnings written for those handled before it.
                            Return
                        End If

                        'delete previous child transactions
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' Old earnings rows are removed inside the transaction, so a failed insert
                        ' restores them through the rollback.
                        DeleteChildRecordFromDB("earningsret", _employee.ListID)

                        ' The status text is raised once per employee with earnings.
                        RaiseEvent StatusEvent("Sending to database: Earnings")

                        ' Progress counts within this employee's earnings only, restarting at 1
                        ' for each employee.
                        cnt2 = 0
                        ' Progress is counted against this employee's earnings lines only.
                        childCount = _employee.earningsList.Count

                        ' One failing earnings line ends the inserts for this employee's remaining
                        ' lines, and the delete and the lines inserted before it are rolled back.
                        For Each _earnings As Earnings In _employee.earningsList

                            cnt2 += 1
                            RaiseEvent RecordEvent(cnt2, childCount)

                            paramList = ""
                            paramValues = ""
                            ' Each earnings line gets fresh lists and its own INSERT text.
                            strSQL = "INSERT INTO earningsret ( "
                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()

                                ' PayrollItemWageRef_ListID is the only column added without a
                                ' leading comma, so it has to stay the first one.
                                If _earnings.PayrollItemWageRef_ListID <> "" Then
                                    ' When this value is empty, the next column added starts with
                                    ' a comma. The TrimStart further down removes it.
                                    .Parameters.AddWithValue("@PayrollItemWageRef_ListID", _earnings.PayrollItemWageRef_ListID)
                                    paramList = paramList & "PayrollItemWageRef_ListID"
                                    paramValues = paramValues & "@PayrollItemWageRef_ListID"
                                End If

                                If _earnings.PayrollItemWageRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@PayrollItemWageRef_FullName", _earnings.PayrollItemWageRef_FullName)
                                    paramList = paramList & ",PayrollItemWageRef_FullName"
                                    paramValues = paramValues & ",@PayrollItemWageRef_FullName"
                                End If

                                ' With invariant parsing, "1,500.25" is read as 1500.25 and "7,5"
                                ' as 75, because the comma is taken as a group separator.
                                If _earnings.Rate <> "" Then
                                    ' Rate and RatePercent are parsed as Decimal with the invariant
                                    ' culture. Unreadable text ends this employee's earnings.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_earnings.Rate, Globalization.CultureInfo.InvariantCulture))
                                    paramList = paramList & ",Rate"
                                    paramValues = paramValues & ",@Rate"
                                End If

                                If _earnings.RatePercent <> "" Then
                                    ' RatePercent follows the same Decimal rule. A line may carry
                                    ' Rate, RatePercent, both or neither.
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(_earnings.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    paramList = paramList & ",RatePercent"
                                    paramValues = paramValues & ",@RatePercent"
                                End If

                                'This code defines the relationship with the "parent" table record.
                                If _earnings.PARENT_IDKEY <> "" Then
                                    ' The parent link comes from the earnings line's own
                                    ' PARENT_IDKEY.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _earnings.PARENT_IDKEY)
                                    paramList = paramList & ",PARENT_IDKEY"
                                    paramValues = paramValues & ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 keeps the column out of the insert.
                                If _earnings.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _earnings.SeqNum.ToString)
                                    paramList = paramList & ",SeqNum"
                                    paramValues = paramValues & ",@SeqNum"
                                End If

                                ' With a wage ListID and a rate set, this gives "INSERT INTO
                                ' earningsret ( PayrollItemWageRef_ListID,Rate ) VALUES (
                                ' @PayrollItemWageRef_ListID,@Rate )".
                                paramList = paramList.TrimStart(","c)
                                ' Both lists are trimmed the same way, so columns and parameters
                                ' stay paired. With only Rate and SeqNum, ",Rate,SeqNum" becomes
                                ' "Rate,SeqNum". TrimStart removes every leading comma, not just
                                ' one.
                                paramValues = paramValues.TrimStart(","c)
                                ' The statement is assembled only after both lists are trimmed, so
                                ' the text never starts "( ,".
                                strSQL = strSQL + paramList + " ) VALUES ( " + paramValues + " )"

                                ' No transaction object is set here either. Grouping depends on
                                ' the BEGIN and COMMIT texts around the loop.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = strSQL

                            End With

                            ' The row count is ignored. An exception is the only sign of failure.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' This commit covers the delete and every earnings line inserted for this
                        ' employee.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        ' The disposed command may be a line that never ran, when a Decimal parse
                        ' threw while it was being built.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' Rolling back restores this employee's earlier earnings rows, removed by
                        ' the delete at the start of the transaction.
                        RollbackSQLServerTxn()
                        ' If the delete or the commit failed, strSQL shows the last INSERT built
                        ' before it, not the failing step.
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & _employee.ListID & ". " & strSQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql Server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete is outside any Try and any transaction, like the other Else
                    ' deletes. An exception from it ends the method with no log entry from here.
                    DeleteChildRecordFromDB("earningsret", _employee.ListID)
                End If
            Next

        End If

    End Sub



End Class
