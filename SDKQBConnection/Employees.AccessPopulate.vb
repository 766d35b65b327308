Imports System.Data
Imports System.Data.OleDb
Imports System.Globalization.CultureInfo
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Imports MySql.Data.MySqlClient
Imports QBSDKConnector
Imports QBSDKConnector.Module_SDKCore

Partial Public Class Employees

#Region "Access Populate"

    ''' <summary>
    ''' Writes each employee to the Access table employee through oConnAccess, which must already be
    ''' open for the commands to execute. A row with the same ListID is updated; otherwise a new row
    ''' is inserted. When gSupportSubTablesPopulate is set, the method then replaces each employee's
    ''' rows in additionalcontactret, additionalnotesret and earningsret. Only non-empty fields are
    ''' sent. A failing record is logged and skipped, and the loop continues.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _employeeList As List(Of Employee))

        ' This is reused for different things: first the count query text, then the column list of
        ' an insert.
        Dim SQLstring As String = ""
        ' dynamicSQLstring holds the statement for whatever is being written at the moment, either
        ' one employee row or one child row. Each catch in this method appends it to the log
        ' entry. After a failure, the log therefore shows the text as far as it had been built
        ' when the exception was raised.
        Dim dynamicSQLstring As String = ""
        ' valueString collects the VALUES placeholders of an INSERT, in the same order as the
        ' column names gathered in SQLstring. The update path never reads it. Every insert empties
        ' it before use, so nothing from one statement carries into the next.
        Dim valueString As String = ""
        ' This is declared outside the loop, so it starts at 0 once and carries over from one
        ' employee to the next.
        Dim result As Object = 0

        ' main table first creating sql 
        For Each myEmployee In _employeeList

            ' Each employee gets its own Try, which covers the count query and the update or
            ' insert that follows. An exception anywhere in that span is handled for this employee
            ' alone. The For Each then moves on, and the shared strings and command are rebuilt
            ' from scratch for the next employee.
            Try

                ' Cancellation is checked once per employee, before any database work for it. A
                ' statement already sent is allowed to finish. Exit Sub also skips all three
                ' child-table passes.
                If gCancel Then

                    ' Listeners receive CancelEvent before the method returns. Employees handled
                    ' earlier in this run keep whatever was written for them, because nothing here
                    ' reverses statements that already ran.
                    RaiseEvent CancelEvent()
                    Exit Sub

                End If

                ' If we get to this point add 1 to processed count
                gRecordSent = gRecordSent + 1
                ' This is reset for each employee. If the count query or a conversion fails, the
                ' logged text is only what was built for this employee, not the previous
                ' employee's statement.
                dynamicSQLstring = ""

                ' The status text is fixed and identical for every employee. Progress per record
                ' is carried by the RecordEvent on the next line.
                RaiseEvent StatusEvent("Sending to database: Employee")
                ' gRecordSent was incremented just above, so the number reported already includes
                ' the employee about to be written. Example: if gRecordSent starts the run at 0,
                ' the first employee reports 1 against gtotalRecord, and the last reports the full
                ' count.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only when gSupportUserDataField is set, gAppendData
                ' is empty or a refresh is writing. Otherwise result is not touched for this
                ' employee.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then

                    ' The Access provider fills placeholders by position. The single @ListID
                    ' marker in this query is therefore matched by the one parameter added below,
                    ' not by its name.
                    SQLstring = "SELECT COUNT(*) FROM employee WHERE ListID = @ListID"
                    ' The command is kept in the shared commandAccess field rather than in a local
                    ' variable. The same field later holds the update or insert command, and each
                    ' catch disposes whatever object the field points to when the exception
                    ' arrives.
                    commandAccess = New System.Data.OleDb.OleDbCommand(SQLstring, oConnAccess)
                    ' If turns a Nothing ListID into an empty string. The lookup then still gets a
                    ' value and counts rows stored with an empty ListID.
                    commandAccess.Parameters.AddWithValue("@ListID", If(myEmployee.ListID, ""))
                    ' COUNT(*) always returns a single row, so result is a number here: 0 when no
                    ' row with this ListID is stored.
                    result = commandAccess.ExecuteScalar
                    ' The count command is disposed as soon as its scalar has been read, before
                    ' the update or insert command takes its place in the same field.
                    commandAccess.Dispose()

                End If


                ' If the existence check above was skipped, result still holds the count read for
                ' the previous employee, or 0 for the first one. That value, not a fresh lookup,
                ' decides between update and insert here.
                If result > 0 Then

                    ' A field whose value is empty is left out of the SET list, so the stored
                    ' column keeps its previous value. An empty incoming value can never clear a
                    ' column through this statement.
                    dynamicSQLstring = "UPDATE employee Set "

                    ' The update command starts with no connection and no text. Both are filled in
                    ' only after every parameter has been added, just before the statement runs.
                    commandAccess = New System.Data.OleDb.OleDbCommand
                    With commandAccess
                        ' Each block below adds its parameter and its placeholder text in the same
                        ' step. This keeps the parameter order equal to the placeholder order,
                        ' which OleDb needs because it matches values by position. Example: with
                        ' TimeCreated, Name and ListID filled, the text is "UPDATE employee Set
                        ' TimeCreated=@TimeCreated,Name=@Name,LSData=@LSData WHERE
                        ' ListID=@ListID", with four parameters in that same order.
                        .Parameters.Clear()

                        ' Only TimeCreated is appended without a leading comma, and every later
                        ' assignment brings its own. That is why this block has to stay first in
                        ' the SET list.
                        If myEmployee.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current thread culture. Text it
                            ' cannot read throws, which sends the whole employee to the catch
                            ' below with nothing written for it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myEmployee.TimeCreated))
                            ' Passing a DateTime rather than the raw text makes AddWithValue
                            ' create a date-typed parameter, so the column receives a date value
                            ' and not a string.
                            dynamicSQLstring = dynamicSQLstring & "TimeCreated=@TimeCreated"
                        End If

                        ' The <> "" test uses Visual Basic string comparison, where Nothing equals
                        ' "". A field that is Nothing is therefore skipped exactly like an empty
                        ' one, here and in every test of this form in the method.
                        If myEmployee.TimeModified <> "" Then
                            ' If this conversion throws, the parameters already added for this
                            ' employee are dropped together with the command. A partial UPDATE is
                            ' never sent for the record.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(myEmployee.TimeModified))
                            dynamicSQLstring = dynamicSQLstring & ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is stored as the received text with no conversion, so its
                        ' format is whatever the incoming employee carried.
                        If myEmployee.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", myEmployee.EditSequence)
                            dynamicSQLstring = dynamicSQLstring & ",EditSequence=@EditSequence"
                        End If

                        ' Text fields such as Name are passed to AddWithValue as String values,
                        ' which OleDb binds as variable-length Unicode string parameters.
                        If myEmployee.Name <> "" Then
                            .Parameters.AddWithValue("@Name", myEmployee.Name)
                            dynamicSQLstring = dynamicSQLstring & ",Name=@Name"
                        End If

                        ' The IsActive test only checks for emptiness. The content is first
                        ' validated by Convert.ToBoolean inside the block, and that conversion is
                        ' what can throw.
                        If myEmployee.IsActive <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case. Other text, such as "1" or "Yes", throws, and the
                            ' employee is skipped by the catch.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(myEmployee.IsActive))
                            ' After Convert.ToBoolean the parameter is a Boolean, so the column
                            ' receives a true or false value rather than the words True or False.
                            dynamicSQLstring = dynamicSQLstring & ",IsActive=@IsActive"
                        End If

                        If myEmployee.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", myEmployee.Salutation)
                            dynamicSQLstring = dynamicSQLstring & ",Salutation=@Salutation"
                        End If

                        If myEmployee.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", myEmployee.FirstName)
                            dynamicSQLstring = dynamicSQLstring & ",FirstName=@FirstName"
                        End If

                        If myEmployee.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", myEmployee.MiddleName)
                            dynamicSQLstring = dynamicSQLstring & ",MiddleName=@MiddleName"
                        End If

                        If myEmployee.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", myEmployee.LastName)
                            dynamicSQLstring = dynamicSQLstring & ",LastName=@LastName"
                        End If

                        If myEmployee.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", myEmployee.Suffix)
                            dynamicSQLstring = dynamicSQLstring & ",Suffix=@Suffix"
                        End If

                        If myEmployee.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", myEmployee.JobTitle)
                            dynamicSQLstring = dynamicSQLstring & ",JobTitle=@JobTitle"
                        End If

                        If myEmployee.SupervisorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_ListID", myEmployee.SupervisorRef_ListID)
                            dynamicSQLstring = dynamicSQLstring & ",SupervisorRef_ListID=@SupervisorRef_ListID"
                        End If

                        If myEmployee.SupervisorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_FullName", myEmployee.SupervisorRef_FullName)
                            dynamicSQLstring = dynamicSQLstring & ",SupervisorRef_FullName=@SupervisorRef_FullName"
                        End If

                        If myEmployee.Department <> "" Then
                            .Parameters.AddWithValue("@Department", myEmployee.Department)
                            dynamicSQLstring = dynamicSQLstring & ",Department=@Department"
                        End If

                        If myEmployee.Description <> "" Then
                            .Parameters.AddWithValue("@Description", myEmployee.Description)
                            dynamicSQLstring = dynamicSQLstring & ",Description=@Description"
                        End If

                        If myEmployee.TargetBonus <> "" Then
                            ' Convert.ToDecimal uses the invariant culture's decimal and group
                            ' separators. The same text therefore gives the same number on
                            ' machines with different regional settings.
                            .Parameters.AddWithValue("@TargetBonus", Convert.ToDecimal(myEmployee.TargetBonus, Globalization.CultureInfo.InvariantCulture))
                            ' TargetBonus reaches the database as a Decimal parameter, which keeps
                            ' the exact digits of the text. Example: "1500.25" is bound as the
                            ' decimal 1500.25, with no binary floating-point rounding on the way.
                            dynamicSQLstring = dynamicSQLstring & ",TargetBonus=@TargetBonus"
                        End If

                        ' The six address fields are independent. Any subset can be present, and
                        ' each one that is empty keeps its stored value on update.
                        If myEmployee.EmployeeAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr1", myEmployee.EmployeeAddress_Addr1)
                            dynamicSQLstring = dynamicSQLstring & ",EmployeeAddress_Addr1=@EmployeeAddress_Addr1"
                        End If

                        If myEmployee.EmployeeAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr2", myEmployee.EmployeeAddress_Addr2)
                            dynamicSQLstring = dynamicSQLstring & ",EmployeeAddress_Addr2=@EmployeeAddress_Addr2"
                        End If

                        If myEmployee.EmployeeAddress_City <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_City", myEmployee.EmployeeAddress_City)
                            dynamicSQLstring = dynamicSQLstring & ",EmployeeAddress_City=@EmployeeAddress_City"
                        End If

                        If myEmployee.EmployeeAddress_State <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_State", myEmployee.EmployeeAddress_State)
                            dynamicSQLstring = dynamicSQLstring & ",EmployeeAddress_State=@EmployeeAddress_State"
                        End If

                        If myEmployee.EmployeeAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_PostalCode", myEmployee.EmployeeAddress_PostalCode)
                            dynamicSQLstring = dynamicSQLstring & ",EmployeeAddress_PostalCode=@EmployeeAddress_PostalCode"
                        End If

                        If myEmployee.EmployeeAddress_Country <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Country", myEmployee.EmployeeAddress_Country)
                            dynamicSQLstring = dynamicSQLstring & ",EmployeeAddress_Country=@EmployeeAddress_Country"
                        End If

                        If myEmployee.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", myEmployee.PrintAs)
                            dynamicSQLstring = dynamicSQLstring & ",PrintAs=@PrintAs"
                        End If

                        If myEmployee.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", myEmployee.Phone)
                            dynamicSQLstring = dynamicSQLstring & ",Phone=@Phone"
                        End If

                        If myEmployee.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", myEmployee.Mobile)
                            dynamicSQLstring = dynamicSQLstring & ",Mobile=@Mobile"
                        End If

                        If myEmployee.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", myEmployee.Pager)
                            dynamicSQLstring = dynamicSQLstring & ",Pager=@Pager"
                        End If

                        If myEmployee.PagerPIN <> "" Then
                            .Parameters.AddWithValue("@PagerPIN", myEmployee.PagerPIN)
                            dynamicSQLstring = dynamicSQLstring & ",PagerPIN=@PagerPIN"
                        End If

                        If myEmployee.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", myEmployee.AltPhone)
                            dynamicSQLstring = dynamicSQLstring & ",AltPhone=@AltPhone"
                        End If

                        If myEmployee.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", myEmployee.Fax)
                            dynamicSQLstring = dynamicSQLstring & ",Fax=@Fax"
                        End If

                        ' SSN is bound as the received text, with no reformatting or validation on
                        ' this side.
                        If myEmployee.SSN <> "" Then
                            .Parameters.AddWithValue("@SSN", myEmployee.SSN)
                            dynamicSQLstring = dynamicSQLstring & ",SSN=@SSN"
                        End If

                        If myEmployee.Email <> "" Then
                            .Parameters.AddWithValue("@Email", myEmployee.Email)
                            dynamicSQLstring = dynamicSQLstring & ",Email=@Email"
                        End If

                        If myEmployee.EmployeeType <> "" Then
                            .Parameters.AddWithValue("@EmployeeType", myEmployee.EmployeeType)
                            dynamicSQLstring = dynamicSQLstring & ",EmployeeType=@EmployeeType"
                        End If

                        If myEmployee.Gender <> "" Then
                            .Parameters.AddWithValue("@Gender", myEmployee.Gender)
                            dynamicSQLstring = dynamicSQLstring & ",Gender=@Gender"
                        End If

                        ' HiredDate, ReleasedDate and BirthDate each go through the same DateTime
                        ' conversion as TimeCreated. One unreadable date among them is enough to
                        ' skip the whole employee, even when every other field is valid.
                        If myEmployee.HiredDate <> "" Then
                            .Parameters.AddWithValue("@HiredDate", Convert.ToDateTime(myEmployee.HiredDate))
                            dynamicSQLstring = dynamicSQLstring & ",HiredDate=@HiredDate"
                        End If

                        If myEmployee.ReleasedDate <> "" Then
                            .Parameters.AddWithValue("@ReleasedDate", Convert.ToDateTime(myEmployee.ReleasedDate))
                            dynamicSQLstring = dynamicSQLstring & ",ReleasedDate=@ReleasedDate"
                        End If

                        If myEmployee.BirthDate <> "" Then
                            .Parameters.AddWithValue("@BirthDate", Convert.ToDateTime(myEmployee.BirthDate))
                            dynamicSQLstring = dynamicSQLstring & ",BirthDate=@BirthDate"
                        End If

                        If myEmployee.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", myEmployee.AccountNumber)
                            dynamicSQLstring = dynamicSQLstring & ",AccountNumber=@AccountNumber"
                        End If

                        ' Notes here is the employee's own notes column, bound as a single text
                        ' value. The separate notes list is written later to additionalnotesret in
                        ' its own pass.
                        If myEmployee.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", myEmployee.Notes)
                            dynamicSQLstring = dynamicSQLstring & ",Notes=@Notes"
                        End If

                        ' The BillingRateRef pair, like the SupervisorRef and ClassRef pairs, is
                        ' written as two independent text columns. Either half can be updated
                        ' without the other.
                        If myEmployee.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", myEmployee.BillingRateRef_ListID)
                            dynamicSQLstring = dynamicSQLstring & ",BillingRateRef_ListID=@BillingRateRef_ListID"
                        End If

                        If myEmployee.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", myEmployee.BillingRateRef_FullName)
                            dynamicSQLstring = dynamicSQLstring & ",BillingRateRef_FullName=@BillingRateRef_FullName"
                        End If

                        ' The six emergency-contact fields are separate columns of the employee
                        ' row itself, written only when non-empty. They are unrelated to the
                        ' additionalcontactret child table filled later.
                        If myEmployee.EmergContactPrimaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryName", myEmployee.EmergContactPrimaryName)
                            dynamicSQLstring = dynamicSQLstring & ",EmergContactPrimaryName=@EmergContactPrimaryName"
                        End If

                        If myEmployee.EmergContactPrimaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryValue", myEmployee.EmergContactPrimaryValue)
                            dynamicSQLstring = dynamicSQLstring & ",EmergContactPrimaryValue=@EmergContactPrimaryValue"
                        End If

                        If myEmployee.EmergContactPrimaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryRelation", myEmployee.EmergContactPrimaryRelation)
                            dynamicSQLstring = dynamicSQLstring & ",EmergContactPrimaryRelation=@EmergContactPrimaryRelation"
                        End If

                        If myEmployee.EmergContactSecondaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryName", myEmployee.EmergContactSecondaryName)
                            dynamicSQLstring = dynamicSQLstring & ",EmergContactSecondaryName=@EmergContactSecondaryName"
                        End If

                        If myEmployee.EmergContactSecondaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryValue", myEmployee.EmergContactSecondaryValue)
                            dynamicSQLstring = dynamicSQLstring & ",EmergContactSecondaryValue=@EmergContactSecondaryValue"
                        End If

                        If myEmployee.EmergContactSecondaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryRelation", myEmployee.EmergContactSecondaryRelation)
                            dynamicSQLstring = dynamicSQLstring & ",EmergContactSecondaryRelation=@EmergContactSecondaryRelation"
                        End If

                        If myEmployee.PartOrFullTime <> "" Then
                            .Parameters.AddWithValue("@PartOrFullTime", myEmployee.PartOrFullTime)
                            dynamicSQLstring = dynamicSQLstring & ",PartOrFullTime=@PartOrFullTime"
                        End If

                        If myEmployee.Exempt <> "" Then
                            ' Unlike IsActive and the other Convert.ToBoolean fields, this value
                            ' and the similar flags below are bound as the received text, without
                            ' conversion.
                            .Parameters.AddWithValue("@Exempt", myEmployee.Exempt)
                            dynamicSQLstring = dynamicSQLstring & ",Exempt=@Exempt"
                        End If

                        If myEmployee.KeyEmployee <> "" Then
                            .Parameters.AddWithValue("@KeyEmployee", myEmployee.KeyEmployee)
                            dynamicSQLstring = dynamicSQLstring & ",KeyEmployee=@KeyEmployee"
                        End If

                        ' Every block after the first can be moved without harm, because each one
                        ' appends its placeholder and its parameter in the same step. Only the
                        ' TimeCreated block depends on its position, since it adds no leading
                        ' comma.
                        If myEmployee.OriginalHireDate <> "" Then
                            .Parameters.AddWithValue("@OriginalHireDate", Convert.ToDateTime(myEmployee.OriginalHireDate))
                            dynamicSQLstring = dynamicSQLstring & ",OriginalHireDate=@OriginalHireDate"
                        End If

                        If myEmployee.AdjustedServiceDate <> "" Then
                            .Parameters.AddWithValue("@AdjustedServiceDate", Convert.ToDateTime(myEmployee.AdjustedServiceDate))
                            dynamicSQLstring = dynamicSQLstring & ",AdjustedServiceDate=@AdjustedServiceDate"
                        End If

                        If myEmployee.USCitizen <> "" Then
                            .Parameters.AddWithValue("@USCitizen", myEmployee.USCitizen)
                            dynamicSQLstring = dynamicSQLstring & ",USCitizen=@USCitizen"
                        End If

                        If myEmployee.Ethnicity <> "" Then
                            .Parameters.AddWithValue("@Ethnicity", myEmployee.Ethnicity)
                            dynamicSQLstring = dynamicSQLstring & ",Ethnicity=@Ethnicity"
                        End If

                        If myEmployee.Disabled <> "" Then
                            .Parameters.AddWithValue("@Disabled", myEmployee.Disabled)
                            dynamicSQLstring = dynamicSQLstring & ",Disabled=@Disabled"
                        End If

                        If myEmployee.DisabilityDesc <> "" Then
                            .Parameters.AddWithValue("@DisabilityDesc", myEmployee.DisabilityDesc)
                            dynamicSQLstring = dynamicSQLstring & ",DisabilityDesc=@DisabilityDesc"
                        End If

                        If myEmployee.OnFile <> "" Then
                            .Parameters.AddWithValue("@OnFile", myEmployee.OnFile)
                            dynamicSQLstring = dynamicSQLstring & ",OnFile=@OnFile"
                        End If

                        ' WorkAuthExpireDate is converted like the other dates, so unreadable text
                        ' here also skips the whole employee.
                        If myEmployee.WorkAuthExpireDate <> "" Then
                            .Parameters.AddWithValue("@WorkAuthExpireDate", Convert.ToDateTime(myEmployee.WorkAuthExpireDate))
                            dynamicSQLstring = dynamicSQLstring & ",WorkAuthExpireDate=@WorkAuthExpireDate"
                        End If

                        If myEmployee.USVeteran <> "" Then
                            .Parameters.AddWithValue("@USVeteran", myEmployee.USVeteran)
                            dynamicSQLstring = dynamicSQLstring & ",USVeteran=@USVeteran"
                        End If

                        If myEmployee.MilitaryStatus <> "" Then
                            .Parameters.AddWithValue("@MilitaryStatus", myEmployee.MilitaryStatus)
                            dynamicSQLstring = dynamicSQLstring & ",MilitaryStatus=@MilitaryStatus"
                        End If

                        If myEmployee.PayPeriod <> "" Then
                            .Parameters.AddWithValue("@PayPeriod", myEmployee.PayPeriod)
                            dynamicSQLstring = dynamicSQLstring & ",PayPeriod=@PayPeriod"
                        End If

                        If myEmployee.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", myEmployee.ClassRef_ListID)
                            dynamicSQLstring = dynamicSQLstring & ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If myEmployee.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", myEmployee.ClassRef_FullName)
                            dynamicSQLstring = dynamicSQLstring & ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        ' ClearEarnings, IsUsingTimeDataToCreatePaychecks and the two
                        ' IsResettingHoursEachNewYear fields are converted to Boolean as IsActive
                        ' is. UseTimeDataToCreatePaychecks, just below, stays text.
                        If myEmployee.ClearEarnings <> "" Then
                            .Parameters.AddWithValue("@ClearEarnings", Convert.ToBoolean(myEmployee.ClearEarnings))
                            dynamicSQLstring = dynamicSQLstring & ",ClearEarnings=@ClearEarnings"
                        End If

                        If myEmployee.IsUsingTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@IsUsingTimeDataToCreatePaychecks", Convert.ToBoolean(myEmployee.IsUsingTimeDataToCreatePaychecks))
                            dynamicSQLstring = dynamicSQLstring & ",IsUsingTimeDataToCreatePaychecks=@IsUsingTimeDataToCreatePaychecks"
                        End If

                        If myEmployee.UseTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", myEmployee.UseTimeDataToCreatePaychecks)
                            dynamicSQLstring = dynamicSQLstring & ",UseTimeDataToCreatePaychecks=@UseTimeDataToCreatePaychecks"
                        End If

                        ' The hour fields are bound as text, with no numeric conversion on this
                        ' side.
                        If myEmployee.SH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAvailable", myEmployee.SH_HoursAvailable)
                            dynamicSQLstring = dynamicSQLstring & ",SH_HoursAvailable=@SH_HoursAvailable"
                        End If

                        If myEmployee.SH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualPeriod", myEmployee.SH_AccrualPeriod)
                            dynamicSQLstring = dynamicSQLstring & ",SH_AccrualPeriod=@SH_AccrualPeriod"
                        End If

                        If myEmployee.SH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAccrued", myEmployee.SH_HoursAccrued)
                            dynamicSQLstring = dynamicSQLstring & ",SH_HoursAccrued=@SH_HoursAccrued"
                        End If

                        If myEmployee.SH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@SH_MaximumHours", myEmployee.SH_MaximumHours)
                            dynamicSQLstring = dynamicSQLstring & ",SH_MaximumHours=@SH_MaximumHours"
                        End If

                        If myEmployee.SH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@SH_IsResettingHoursEachNewYear", Convert.ToBoolean(myEmployee.SH_IsResettingHoursEachNewYear))
                            dynamicSQLstring = dynamicSQLstring & ",SH_IsResettingHoursEachNewYear=@SH_IsResettingHoursEachNewYear"
                        End If

                        If myEmployee.SH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@SH_HoursUsed", myEmployee.SH_HoursUsed)
                            dynamicSQLstring = dynamicSQLstring & ",SH_HoursUsed=@SH_HoursUsed"
                        End If

                        ' Within the SH_ group, only this start date and the
                        ' IsResettingHoursEachNewYear flag are converted. An unreadable start date
                        ' throws like any other date field.
                        If myEmployee.SH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualStartDate", Convert.ToDateTime(myEmployee.SH_AccrualStartDate))
                            dynamicSQLstring = dynamicSQLstring & ",SH_AccrualStartDate=@SH_AccrualStartDate"
                        End If

                        ' The VH_ blocks mirror the SH_ blocks field for field, with the same
                        ' conversions: text for the hour and period fields, Boolean for the reset
                        ' flag, DateTime for the start date.
                        If myEmployee.VH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAvailable", myEmployee.VH_HoursAvailable)
                            dynamicSQLstring = dynamicSQLstring & ",VH_HoursAvailable=@VH_HoursAvailable"
                        End If

                        If myEmployee.VH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualPeriod", myEmployee.VH_AccrualPeriod)
                            dynamicSQLstring = dynamicSQLstring & ",VH_AccrualPeriod=@VH_AccrualPeriod"
                        End If

                        If myEmployee.VH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAccrued", myEmployee.VH_HoursAccrued)
                            dynamicSQLstring = dynamicSQLstring & ",VH_HoursAccrued=@VH_HoursAccrued"
                        End If

                        If myEmployee.VH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@VH_MaximumHours", myEmployee.VH_MaximumHours)
                            dynamicSQLstring = dynamicSQLstring & ",VH_MaximumHours=@VH_MaximumHours"
                        End If

                        If myEmployee.VH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.ToBoolean(myEmployee.VH_IsResettingHoursEachNewYear))
                            dynamicSQLstring = dynamicSQLstring & ",VH_IsResettingHoursEachNewYear=@VH_IsResettingHoursEachNewYear"
                        End If

                        If myEmployee.VH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@VH_HoursUsed", myEmployee.VH_HoursUsed)
                            dynamicSQLstring = dynamicSQLstring & ",VH_HoursUsed=@VH_HoursUsed"
                        End If

                        If myEmployee.VH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualStartDate", Convert.ToDateTime(myEmployee.VH_AccrualStartDate))
                            dynamicSQLstring = dynamicSQLstring & ",VH_AccrualStartDate=@VH_AccrualStartDate"
                        End If

                        ' The fifteen custom fields are plain text, each written only when
                        ' non-empty. An update can therefore change some custom fields and leave
                        ' the others as stored.
                        If myEmployee.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", myEmployee.CustomField1)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField1=@CustomField1"
                        End If
                        If myEmployee.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", myEmployee.CustomField2)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField2=@CustomField2"
                        End If
                        If myEmployee.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", myEmployee.CustomField3)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField3=@CustomField3"
                        End If
                        If myEmployee.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", myEmployee.CustomField4)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField4=@CustomField4"
                        End If
                        If myEmployee.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", myEmployee.CustomField5)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField5=@CustomField5"
                        End If
                        If myEmployee.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", myEmployee.CustomField6)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField6=@CustomField6"
                        End If
                        If myEmployee.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", myEmployee.CustomField7)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField7=@CustomField7"
                        End If
                        If myEmployee.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", myEmployee.CustomField8)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField8=@CustomField8"
                        End If
                        If myEmployee.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", myEmployee.CustomField9)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField9=@CustomField9"
                        End If
                        If myEmployee.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", myEmployee.CustomField10)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField10=@CustomField10"
                        End If
                        If myEmployee.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", myEmployee.CustomField11)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField11=@CustomField11"
                        End If
                        If myEmployee.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", myEmployee.CustomField12)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField12=@CustomField12"
                        End If
                        If myEmployee.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", myEmployee.CustomField13)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField13=@CustomField13"
                        End If
                        If myEmployee.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", myEmployee.CustomField14)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField14=@CustomField14"
                        End If
                        If myEmployee.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", myEmployee.CustomField15)
                            dynamicSQLstring = dynamicSQLstring & ",CustomField15=@CustomField15"
                        End If

                        ' LSData is written as an empty string on every update, whatever was
                        ' stored there before. The insert path leaves this column out.
                        .Parameters.AddWithValue("@LSData", "")
                        ' This assignment is appended unconditionally, so the SET list always
                        ' holds at least one column, even when every optional field above was
                        ' empty.
                        dynamicSQLstring = dynamicSQLstring & ",LSData=@LSData"
                        ' This handles the case where TimeCreated was empty. Example: with only
                        ' Name filled, the text so far is "UPDATE employee Set
                        ' ,Name=@Name,LSData=@LSData", and the Replace turns it into "UPDATE
                        ' employee Set Name=@Name,LSData=@LSData". When TimeCreated is present the
                        ' pattern is not found and the text is unchanged.
                        dynamicSQLstring = dynamicSQLstring.Replace("UPDATE employee Set ,", "UPDATE employee Set ")

                        ' UserData is appended after that clean-up. LSData always comes before it,
                        ' so its leading comma always follows an existing assignment, as in
                        ' ",LSData=@LSData,UserData=@UserData".
                        If myEmployee.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", myEmployee.UserData)
                            dynamicSQLstring = dynamicSQLstring & ",UserData=@UserData"
                        End If

                        ' OleDb binds parameters by the order in which they were added, not by
                        ' their names. ListID is therefore added last, so it lines up with the
                        ' WHERE placeholder at the end of the statement. Moving this block above
                        ' any SET block would bind the key value to a column instead.
                        .Parameters.AddWithValue("@ListID", If(myEmployee.ListID, ""))
                        ' The WHERE key is the same value the count query used, including the
                        ' empty string that replaces a Nothing ListID.
                        dynamicSQLstring = dynamicSQLstring & " WHERE ListID=@ListID"

                        ' Connection and text are assigned after the parameters. The order only
                        ' has to be complete before ExecuteNonQuery.
                        .Connection = oConnAccess
                        ' CommandType.Text makes the provider run the string as an SQL statement
                        ' instead of treating it as a table or procedure name.
                        .CommandType = CommandType.Text
                        .CommandText = dynamicSQLstring

                    End With

                    ' This runs only after the full statement and parameter list exist. An
                    ' exception here goes to the catch, which disposes the command, so the counter
                    ' below is skipped for this employee.
                    commandAccess.ExecuteNonQuery()
                    ' Disposing right after execution releases the command before the counters
                    ' change. The next employee creates its own command in the same field.
                    commandAccess.Dispose()

                    ' The affected-row count is not checked. Any update that runs without an error
                    ' counts as one, even if its WHERE matched no row.
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    ' SQLstring still holds the count query text at this point, so it is emptied
                    ' before being reused as the column list.
                    SQLstring = ""
                    ' Both lists are rebuilt from nothing for each insert. Leftover text from an
                    ' earlier employee would put columns and placeholders out of step with the
                    ' parameters.
                    valueString = ""
                    ' The statement opens with the table name and bracket. The column list and the
                    ' VALUES part are added in one step at the end, once both lists are complete.
                    dynamicSQLstring = "INSERT INTO employee ( "

                    ' A new command is created for the insert, separate from the count command
                    ' disposed earlier, and it is filled in the same order as the update:
                    ' parameters first, then connection and text.
                    commandAccess = New System.Data.OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' ListID is the only column and placeholder added without a leading comma,
                        ' so it must stay first in both lists. Both lists grow in step with the
                        ' parameters, which keeps positional binding correct. Example: with ListID
                        ' and Name filled, the text is "INSERT INTO employee ( ListID,Name )
                        ' VALUES ( @ListID,@Name )", with the parameters in that order.
                        If myEmployee.ListID <> "" Then
                            ' Here ListID is bound only when it is non-empty. The update path, by
                            ' contrast, always binds it for its WHERE clause.
                            .Parameters.AddWithValue("@ListID", myEmployee.ListID)
                            SQLstring = SQLstring & "ListID"
                            valueString = valueString & "@ListID"
                        End If

                        If myEmployee.TimeCreated <> "" Then
                            ' Each field is converted with the same function on both paths. An
                            ' employee whose text fails conversion fails in the same way whether
                            ' it would be updated or inserted.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myEmployee.TimeCreated))
                            SQLstring = SQLstring & ",TimeCreated"
                            valueString = valueString & ",@TimeCreated"
                        End If

                        If myEmployee.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(myEmployee.TimeModified))
                            SQLstring = SQLstring & ",TimeModified"
                            valueString = valueString & ",@TimeModified"
                        End If

                        If myEmployee.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", myEmployee.EditSequence)
                            SQLstring = SQLstring & ",EditSequence"
                            valueString = valueString & ",@EditSequence"
                        End If

                        If myEmployee.Name <> "" Then
                            .Parameters.AddWithValue("@Name", myEmployee.Name)
                            SQLstring = SQLstring & ",Name"
                            valueString = valueString & ",@Name"
                        End If

                        If myEmployee.IsActive <> "" Then
                            ' IsActive is sent as a Boolean on insert just as on update, so both
                            ' paths store the same kind of value for the same input.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(myEmployee.IsActive))
                            SQLstring = SQLstring & ",IsActive"
                            valueString = valueString & ",@IsActive"
                        End If

                        If myEmployee.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", myEmployee.Salutation)
                            SQLstring = SQLstring & ",Salutation"
                            valueString = valueString & ",@Salutation"
                        End If

                        If myEmployee.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", myEmployee.FirstName)
                            SQLstring = SQLstring & ",FirstName"
                            valueString = valueString & ",@FirstName"
                        End If

                        If myEmployee.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", myEmployee.MiddleName)
                            SQLstring = SQLstring & ",MiddleName"
                            valueString = valueString & ",@MiddleName"
                        End If

                        If myEmployee.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", myEmployee.LastName)
                            SQLstring = SQLstring & ",LastName"
                            valueString = valueString & ",@LastName"
                        End If

                        If myEmployee.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", myEmployee.Suffix)
                            SQLstring = SQLstring & ",Suffix"
                            valueString = valueString & ",@Suffix"
                        End If

                        If myEmployee.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", myEmployee.JobTitle)
                            SQLstring = SQLstring & ",JobTitle"
                            valueString = valueString & ",@JobTitle"
                        End If

                        If myEmployee.SupervisorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_ListID", myEmployee.SupervisorRef_ListID)
                            SQLstring = SQLstring & ",SupervisorRef_ListID"
                            valueString = valueString & ",@SupervisorRef_ListID"
                        End If

                        If myEmployee.SupervisorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_FullName", myEmployee.SupervisorRef_FullName)
                            SQLstring = SQLstring & ",SupervisorRef_FullName"
                            valueString = valueString & ",@SupervisorRef_FullName"
                        End If

                        If myEmployee.Department <> "" Then
                            .Parameters.AddWithValue("@Department", myEmployee.Department)
                            SQLstring = SQLstring & ",Department"
                            valueString = valueString & ",@Department"
                        End If

                        If myEmployee.Description <> "" Then
                            .Parameters.AddWithValue("@Description", myEmployee.Description)
                            SQLstring = SQLstring & ",Description"
                            valueString = valueString & ",@Description"
                        End If

                        If myEmployee.TargetBonus <> "" Then
                            ' TargetBonus is read with the invariant culture here too, so an
                            ' inserted row and an updated row get the same number from the same
                            ' text.
                            .Parameters.AddWithValue("@TargetBonus", Convert.ToDecimal(myEmployee.TargetBonus, Globalization.CultureInfo.InvariantCulture))
                            SQLstring = SQLstring & ",TargetBonus"
                            valueString = valueString & ",@TargetBonus"
                        End If

                        If myEmployee.EmployeeAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr1", myEmployee.EmployeeAddress_Addr1)
                            SQLstring = SQLstring & ",EmployeeAddress_Addr1"
                            valueString = valueString & ",@EmployeeAddress_Addr1"
                        End If

                        If myEmployee.EmployeeAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr2", myEmployee.EmployeeAddress_Addr2)
                            SQLstring = SQLstring & ",EmployeeAddress_Addr2"
                            valueString = valueString & ",@EmployeeAddress_Addr2"
                        End If

                        If myEmployee.EmployeeAddress_City <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_City", myEmployee.EmployeeAddress_City)
                            SQLstring = SQLstring & ",EmployeeAddress_City"
                            valueString = valueString & ",@EmployeeAddress_City"
                        End If

                        If myEmployee.EmployeeAddress_State <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_State", myEmployee.EmployeeAddress_State)
                            SQLstring = SQLstring & ",EmployeeAddress_State"
                            valueString = valueString & ",@EmployeeAddress_State"
                        End If

                        If myEmployee.EmployeeAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_PostalCode", myEmployee.EmployeeAddress_PostalCode)
                            SQLstring = SQLstring & ",EmployeeAddress_PostalCode"
                            valueString = valueString & ",@EmployeeAddress_PostalCode"
                        End If

                        If myEmployee.EmployeeAddress_Country <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Country", myEmployee.EmployeeAddress_Country)
                            SQLstring = SQLstring & ",EmployeeAddress_Country"
                            valueString = valueString & ",@EmployeeAddress_Country"
                        End If

                        If myEmployee.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", myEmployee.PrintAs)
                            SQLstring = SQLstring & ",PrintAs"
                            valueString = valueString & ",@PrintAs"
                        End If

                        If myEmployee.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", myEmployee.Phone)
                            SQLstring = SQLstring & ",Phone"
                            valueString = valueString & ",@Phone"
                        End If

                        If myEmployee.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", myEmployee.Mobile)
                            SQLstring = SQLstring & ",Mobile"
                            valueString = valueString & ",@Mobile"
                        End If

                        If myEmployee.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", myEmployee.Pager)
                            SQLstring = SQLstring & ",Pager"
                            valueString = valueString & ",@Pager"
                        End If

                        If myEmployee.PagerPIN <> "" Then
                            .Parameters.AddWithValue("@PagerPIN", myEmployee.PagerPIN)
                            SQLstring = SQLstring & ",PagerPIN"
                            valueString = valueString & ",@PagerPIN"
                        End If

                        If myEmployee.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", myEmployee.AltPhone)
                            SQLstring = SQLstring & ",AltPhone"
                            valueString = valueString & ",@AltPhone"
                        End If

                        If myEmployee.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", myEmployee.Fax)
                            SQLstring = SQLstring & ",Fax"
                            valueString = valueString & ",@Fax"
                        End If

                        ' The insert binds SSN as received text, matching the update path.
                        If myEmployee.SSN <> "" Then
                            .Parameters.AddWithValue("@SSN", myEmployee.SSN)
                            SQLstring = SQLstring & ",SSN"
                            valueString = valueString & ",@SSN"
                        End If

                        If myEmployee.Email <> "" Then
                            .Parameters.AddWithValue("@Email", myEmployee.Email)
                            SQLstring = SQLstring & ",Email"
                            valueString = valueString & ",@Email"
                        End If

                        If myEmployee.EmployeeType <> "" Then
                            .Parameters.AddWithValue("@EmployeeType", myEmployee.EmployeeType)
                            SQLstring = SQLstring & ",EmployeeType"
                            valueString = valueString & ",@EmployeeType"
                        End If

                        If myEmployee.Gender <> "" Then
                            .Parameters.AddWithValue("@Gender", myEmployee.Gender)
                            SQLstring = SQLstring & ",Gender"
                            valueString = valueString & ",@Gender"
                        End If

                        If myEmployee.HiredDate <> "" Then
                            .Parameters.AddWithValue("@HiredDate", Convert.ToDateTime(myEmployee.HiredDate))
                            SQLstring = SQLstring & ",HiredDate"
                            valueString = valueString & ",@HiredDate"
                        End If

                        If myEmployee.ReleasedDate <> "" Then
                            .Parameters.AddWithValue("@ReleasedDate", Convert.ToDateTime(myEmployee.ReleasedDate))
                            SQLstring = SQLstring & ",ReleasedDate"
                            valueString = valueString & ",@ReleasedDate"
                        End If

                        If myEmployee.BirthDate <> "" Then
                            .Parameters.AddWithValue("@BirthDate", Convert.ToDateTime(myEmployee.BirthDate))
                            SQLstring = SQLstring & ",BirthDate"
                            valueString = valueString & ",@BirthDate"
                        End If

                        If myEmployee.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", myEmployee.AccountNumber)
                            SQLstring = SQLstring & ",AccountNumber"
                            valueString = valueString & ",@AccountNumber"
                        End If

                        If myEmployee.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", myEmployee.Notes)
                            SQLstring = SQLstring & ",Notes"
                            valueString = valueString & ",@Notes"
                        End If

                        If myEmployee.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", myEmployee.BillingRateRef_ListID)
                            SQLstring = SQLstring & ",BillingRateRef_ListID"
                            valueString = valueString & ",@BillingRateRef_ListID"
                        End If

                        If myEmployee.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", myEmployee.BillingRateRef_FullName)
                            SQLstring = SQLstring & ",BillingRateRef_FullName"
                            valueString = valueString & ",@BillingRateRef_FullName"
                        End If

                        If myEmployee.EmergContactPrimaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryName", myEmployee.EmergContactPrimaryName)
                            SQLstring = SQLstring & ",EmergContactPrimaryName"
                            valueString = valueString & ",@EmergContactPrimaryName"
                        End If

                        If myEmployee.EmergContactPrimaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryValue", myEmployee.EmergContactPrimaryValue)
                            SQLstring = SQLstring & ",EmergContactPrimaryValue"
                            valueString = valueString & ",@EmergContactPrimaryValue"
                        End If

                        If myEmployee.EmergContactPrimaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryRelation", myEmployee.EmergContactPrimaryRelation)
                            SQLstring = SQLstring & ",EmergContactPrimaryRelation"
                            valueString = valueString & ",@EmergContactPrimaryRelation"
                        End If

                        If myEmployee.EmergContactSecondaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryName", myEmployee.EmergContactSecondaryName)
                            SQLstring = SQLstring & ",EmergContactSecondaryName"
                            valueString = valueString & ",@EmergContactSecondaryName"
                        End If

                        If myEmployee.EmergContactSecondaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryValue", myEmployee.EmergContactSecondaryValue)
                            SQLstring = SQLstring & ",EmergContactSecondaryValue"
                            valueString = valueString & ",@EmergContactSecondaryValue"
                        End If

                        If myEmployee.EmergContactSecondaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryRelation", myEmployee.EmergContactSecondaryRelation)
                            SQLstring = SQLstring & ",EmergContactSecondaryRelation"
                            valueString = valueString & ",@EmergContactSecondaryRelation"
                        End If

                        If myEmployee.PartOrFullTime <> "" Then
                            .Parameters.AddWithValue("@PartOrFullTime", myEmployee.PartOrFullTime)
                            SQLstring = SQLstring & ",PartOrFullTime"
                            valueString = valueString & ",@PartOrFullTime"
                        End If

                        ' Exempt, KeyEmployee, USCitizen, Disabled, OnFile and USVeteran are
                        ' stored as the received text on both paths, with no Boolean conversion.
                        If myEmployee.Exempt <> "" Then
                            .Parameters.AddWithValue("@Exempt", myEmployee.Exempt)
                            SQLstring = SQLstring & ",Exempt"
                            valueString = valueString & ",@Exempt"
                        End If

                        If myEmployee.KeyEmployee <> "" Then
                            .Parameters.AddWithValue("@KeyEmployee", myEmployee.KeyEmployee)
                            SQLstring = SQLstring & ",KeyEmployee"
                            valueString = valueString & ",@KeyEmployee"
                        End If

                        If myEmployee.OriginalHireDate <> "" Then
                            .Parameters.AddWithValue("@OriginalHireDate", Convert.ToDateTime(myEmployee.OriginalHireDate))
                            SQLstring = SQLstring & ",OriginalHireDate"
                            valueString = valueString & ",@OriginalHireDate"
                        End If

                        If myEmployee.AdjustedServiceDate <> "" Then
                            .Parameters.AddWithValue("@AdjustedServiceDate", Convert.ToDateTime(myEmployee.AdjustedServiceDate))
                            SQLstring = SQLstring & ",AdjustedServiceDate"
                            valueString = valueString & ",@AdjustedServiceDate"
                        End If

                        If myEmployee.USCitizen <> "" Then
                            .Parameters.AddWithValue("@USCitizen", myEmployee.USCitizen)
                            SQLstring = SQLstring & ",USCitizen"
                            valueString = valueString & ",@USCitizen"
                        End If

                        If myEmployee.Ethnicity <> "" Then
                            .Parameters.AddWithValue("@Ethnicity", myEmployee.Ethnicity)
                            SQLstring = SQLstring & ",Ethnicity"
                            valueString = valueString & ",@Ethnicity"
                        End If

                        If myEmployee.Disabled <> "" Then
                            .Parameters.AddWithValue("@Disabled", myEmployee.Disabled)
                            SQLstring = SQLstring & ",Disabled"
                            valueString = valueString & ",@Disabled"
                        End If

                        If myEmployee.DisabilityDesc <> "" Then
                            .Parameters.AddWithValue("@DisabilityDesc", myEmployee.DisabilityDesc)
                            SQLstring = SQLstring & ",DisabilityDesc"
                            valueString = valueString & ",@DisabilityDesc"
                        End If

                        If myEmployee.OnFile <> "" Then
                            .Parameters.AddWithValue("@OnFile", myEmployee.OnFile)
                            SQLstring = SQLstring & ",OnFile"
                            valueString = valueString & ",@OnFile"
                        End If

                        If myEmployee.WorkAuthExpireDate <> "" Then
                            .Parameters.AddWithValue("@WorkAuthExpireDate", Convert.ToDateTime(myEmployee.WorkAuthExpireDate))
                            SQLstring = SQLstring & ",WorkAuthExpireDate"
                            valueString = valueString & ",@WorkAuthExpireDate"
                        End If

                        If myEmployee.USVeteran <> "" Then
                            .Parameters.AddWithValue("@USVeteran", myEmployee.USVeteran)
                            SQLstring = SQLstring & ",USVeteran"
                            valueString = valueString & ",@USVeteran"
                        End If

                        If myEmployee.MilitaryStatus <> "" Then
                            .Parameters.AddWithValue("@MilitaryStatus", myEmployee.MilitaryStatus)
                            SQLstring = SQLstring & ",MilitaryStatus"
                            valueString = valueString & ",@MilitaryStatus"
                        End If

                        If myEmployee.PayPeriod <> "" Then
                            .Parameters.AddWithValue("@PayPeriod", myEmployee.PayPeriod)
                            SQLstring = SQLstring & ",PayPeriod"
                            valueString = valueString & ",@PayPeriod"
                        End If

                        If myEmployee.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", myEmployee.ClassRef_ListID)
                            SQLstring = SQLstring & ",ClassRef_ListID"
                            valueString = valueString & ",@ClassRef_ListID"
                        End If

                        If myEmployee.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", myEmployee.ClassRef_FullName)
                            SQLstring = SQLstring & ",ClassRef_FullName"
                            valueString = valueString & ",@ClassRef_FullName"
                        End If

                        If myEmployee.ClearEarnings <> "" Then
                            ' The same fields that are converted to Boolean on update are
                            ' converted on insert, in the same order relative to the text fields.
                            .Parameters.AddWithValue("@ClearEarnings", Convert.ToBoolean(myEmployee.ClearEarnings))
                            SQLstring = SQLstring & ",ClearEarnings"
                            valueString = valueString & ",@ClearEarnings"
                        End If

                        If myEmployee.IsUsingTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@IsUsingTimeDataToCreatePaychecks", Convert.ToBoolean(myEmployee.IsUsingTimeDataToCreatePaychecks))
                            SQLstring = SQLstring & ",IsUsingTimeDataToCreatePaychecks"
                            valueString = valueString & ",@IsUsingTimeDataToCreatePaychecks"
                        End If

                        If myEmployee.UseTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", myEmployee.UseTimeDataToCreatePaychecks)
                            SQLstring = SQLstring & ",UseTimeDataToCreatePaychecks"
                            valueString = valueString & ",@UseTimeDataToCreatePaychecks"
                        End If

                        If myEmployee.SH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAvailable", myEmployee.SH_HoursAvailable)
                            SQLstring = SQLstring & ",SH_HoursAvailable"
                            valueString = valueString & ",@SH_HoursAvailable"
                        End If

                        If myEmployee.SH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualPeriod", myEmployee.SH_AccrualPeriod)
                            SQLstring = SQLstring & ",SH_AccrualPeriod"
                            valueString = valueString & ",@SH_AccrualPeriod"
                        End If

                        If myEmployee.SH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAccrued", myEmployee.SH_HoursAccrued)
                            SQLstring = SQLstring & ",SH_HoursAccrued"
                            valueString = valueString & ",@SH_HoursAccrued"
                        End If

                        If myEmployee.SH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@SH_MaximumHours", myEmployee.SH_MaximumHours)
                            SQLstring = SQLstring & ",SH_MaximumHours"
                            valueString = valueString & ",@SH_MaximumHours"
                        End If

                        If myEmployee.SH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@SH_IsResettingHoursEachNewYear", Convert.ToBoolean(myEmployee.SH_IsResettingHoursEachNewYear))
                            SQLstring = SQLstring & ",SH_IsResettingHoursEachNewYear"
                            valueString = valueString & ",@SH_IsResettingHoursEachNewYear"
                        End If

                        If myEmployee.SH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@SH_HoursUsed", myEmployee.SH_HoursUsed)
                            SQLstring = SQLstring & ",SH_HoursUsed"
                            valueString = valueString & ",@SH_HoursUsed"
                        End If

                        If myEmployee.SH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualStartDate", Convert.ToDateTime(myEmployee.SH_AccrualStartDate))
                            SQLstring = SQLstring & ",SH_AccrualStartDate"
                            valueString = valueString & ",@SH_AccrualStartDate"
                        End If

                        If myEmployee.VH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAvailable", myEmployee.VH_HoursAvailable)
                            SQLstring = SQLstring & ",VH_HoursAvailable"
                            valueString = valueString & ",@VH_HoursAvailable"
                        End If

                        If myEmployee.VH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualPeriod", myEmployee.VH_AccrualPeriod)
                            SQLstring = SQLstring & ",VH_AccrualPeriod"
                            valueString = valueString & ",@VH_AccrualPeriod"
                        End If

                        If myEmployee.VH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAccrued", myEmployee.VH_HoursAccrued)
                            SQLstring = SQLstring & ",VH_HoursAccrued"
                            valueString = valueString & ",@VH_HoursAccrued"
                        End If

                        If myEmployee.VH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@VH_MaximumHours", myEmployee.VH_MaximumHours)
                            SQLstring = SQLstring & ",VH_MaximumHours"
                            valueString = valueString & ",@VH_MaximumHours"
                        End If

                        If myEmployee.VH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.ToBoolean(myEmployee.VH_IsResettingHoursEachNewYear))
                            SQLstring = SQLstring & ",VH_IsResettingHoursEachNewYear"
                            valueString = valueString & ",@VH_IsResettingHoursEachNewYear"
                        End If

                        If myEmployee.VH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@VH_HoursUsed", myEmployee.VH_HoursUsed)
                            SQLstring = SQLstring & ",VH_HoursUsed"
                            valueString = valueString & ",@VH_HoursUsed"
                        End If

                        If myEmployee.VH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualStartDate", Convert.ToDateTime(myEmployee.VH_AccrualStartDate))
                            SQLstring = SQLstring & ",VH_AccrualStartDate"
                            valueString = valueString & ",@VH_AccrualStartDate"
                        End If

                        ' Each custom field adds one column, one placeholder and one parameter
                        ' only when present. An employee with no custom values adds none of the
                        ' fifteen.
                        If myEmployee.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", myEmployee.CustomField1)
                            SQLstring = SQLstring & ",CustomField1"
                            valueString = valueString & ",@CustomField1"
                        End If
                        If myEmployee.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", myEmployee.CustomField2)
                            SQLstring = SQLstring & ",CustomField2"
                            valueString = valueString & ",@CustomField2"
                        End If
                        If myEmployee.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", myEmployee.CustomField3)
                            SQLstring = SQLstring & ",CustomField3"
                            valueString = valueString & ",@CustomField3"
                        End If
                        If myEmployee.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", myEmployee.CustomField4)
                            SQLstring = SQLstring & ",CustomField4"
                            valueString = valueString & ",@CustomField4"
                        End If
                        If myEmployee.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", myEmployee.CustomField5)
                            SQLstring = SQLstring & ",CustomField5"
                            valueString = valueString & ",@CustomField5"
                        End If
                        If myEmployee.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", myEmployee.CustomField6)
                            SQLstring = SQLstring & ",CustomField6"
                            valueString = valueString & ",@CustomField6"
                        End If
                        If myEmployee.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", myEmployee.CustomField7)
                            SQLstring = SQLstring & ",CustomField7"
                            valueString = valueString & ",@CustomField7"
                        End If
                        If myEmployee.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", myEmployee.CustomField8)
                            SQLstring = SQLstring & ",CustomField8"
                            valueString = valueString & ",@CustomField8"
                        End If
                        If myEmployee.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", myEmployee.CustomField9)
                            SQLstring = SQLstring & ",CustomField9"
                            valueString = valueString & ",@CustomField9"
                        End If
                        If myEmployee.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", myEmployee.CustomField10)
                            SQLstring = SQLstring & ",CustomField10"
                            valueString = valueString & ",@CustomField10"
                        End If
                        If myEmployee.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", myEmployee.CustomField11)
                            SQLstring = SQLstring & ",CustomField11"
                            valueString = valueString & ",@CustomField11"
                        End If
                        If myEmployee.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", myEmployee.CustomField12)
                            SQLstring = SQLstring & ",CustomField12"
                            valueString = valueString & ",@CustomField12"
                        End If
                        If myEmployee.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", myEmployee.CustomField13)
                            SQLstring = SQLstring & ",CustomField13"
                            valueString = valueString & ",@CustomField13"
                        End If
                        If myEmployee.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", myEmployee.CustomField14)
                            SQLstring = SQLstring & ",CustomField14"
                            valueString = valueString & ",@CustomField14"
                        End If
                        If myEmployee.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", myEmployee.CustomField15)
                            SQLstring = SQLstring & ",CustomField15"
                            ' Every optional block keeps the same pairing as ListID: one column,
                            ' one placeholder, one parameter, all added together.
                            valueString = valueString & ",@CustomField15"
                        End If

                        ' employee has no JM and no LSData to insert

                        If myEmployee.UserData <> "" Then
                            ' UserData is the last optional column, so when present it closes both
                            ' lists. When it is absent, the lists end at the last non-empty field
                            ' above.
                            .Parameters.AddWithValue("@UserData", myEmployee.UserData)
                            SQLstring = SQLstring & ",UserData"
                            valueString = valueString & ",@UserData"
                        End If

                        ' The column list and the value list are joined only here, after every
                        ' optional block has run. This puts each placeholder in VALUES at the same
                        ' index as its column and as its parameter.
                        dynamicSQLstring = dynamicSQLstring & SQLstring & " ) VALUES ( " & valueString & " )"

                        ' The insert uses the same open Access connection as the count query and
                        ' the updates.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = dynamicSQLstring
                    End With

                    ' As with the update, an exception here skips the counter, and the catch
                    ' disposes the command and handles the record.
                    commandAccess.ExecuteNonQuery()
                    ' The insert command is disposed before gRowsAdded changes, so a failure while
                    ' executing never reaches the counter.
                    commandAccess.Dispose()

                    ' This counts only inserts that ran without an error, while gRecordSent counts
                    ' every employee attempted, including failed ones.
                    gRowsAdded = gRowsAdded + 1

                End If

            Catch ex As Exception
                ' commandAccess may refer to the command that failed, or to one already disposed
                ' earlier for this employee. Calling Dispose again on a disposed command has no
                ' further effect. The Nothing check covers a failure before any command has been
                ' assigned to the shared field.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()

                ' The logged SQL holds placeholders only, not the bound values, and ListID
                ' identifies the record. After logging, the loop goes on with the next employee.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & myEmployee.ListID & ". " & dynamicSQLstring & " " & ex.Message, gMyName, False)
                ' The error list gets only the exception message, without the statement text.
                NewError(TableNameQB, "Populating Access", ex.Message)

            End Try

        Next

        ' The child passes start only after every employee has gone through the main loop. Any
        ' employee row that was written is therefore already stored before its child rows go in.
        ' The passes also run for employees whose main row failed, because they walk the same full
        ' list.
        If gSupportSubTablesPopulate Then

            ' This loop walks the same employee list a second time, handling each employee's
            ' contacts once, in list order.
            For Each myEmployee In _employeeList

                ' An employee with an empty contact list skips this block. Any contact rows
                ' stored for it earlier are only cleared, in the Else below.
                If myEmployee.additionalContactList.Count > 0 Then

                    ' The Try covers the delete and every insert for one employee, so a failing
                    ' contact row stops only that employee's contact list. The loop then continues
                    ' with the next employee.
                    Try
                        ' In the child passes, cancellation is checked only for employees that
                        ' have child rows. It is checked once before the delete, never between
                        ' single inserts.
                        If gCancel Then

                            ' Raising CancelEvent here tells listeners the run stopped during the
                            ' child passes, after the main table was finished.
                            RaiseEvent CancelEvent()
                            ' Leaving at this point stops the contact pass and prevents the notes
                            ' and earnings passes from running for any employee.
                            Exit Sub

                        End If

                        ' Old child rows are removed before the new set is inserted, so a repeated
                        ' run replaces the list instead of doubling it. The delete and the inserts
                        ' are separate statements. If an insert throws, the deleted rows stay
                        ' gone, and only the rows inserted before the error remain for this
                        ' employee.
                        DeleteChildRecordFromDB("additionalcontactret", myEmployee.ListID)

                        ' The status switches to the contact table once per employee that has
                        ' contacts, just before its rows are sent.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        ' These counters are local and restart for each employee. RecordEvent here
                        ' reports progress within one employee's list, not across all employees.
                        ' Example: three contacts report 1 of 3, 2 of 3 and 3 of 3, then the next
                        ' employee starts again at 1.
                        Dim rowcnt As Long = 0
                        ' totalrows is fixed from the list count before the loop starts, and
                        ' RecordEvent reports against it.
                        Dim totalrows As Long = myEmployee.additionalContactList.Count

                        ' Each contact becomes one INSERT statement, run before the next contact
                        ' is read.
                        For Each mychild In myEmployee.additionalContactList

                            ' rowcnt is incremented before reporting, so the first row of the list
                            ' reports 1.
                            rowcnt = rowcnt + 1
                            RaiseEvent RecordEvent(rowcnt, totalrows)

                            ' The lists are emptied for every child row, because each row builds
                            ' its own statement.
                            SQLstring = ""
                            valueString = ""

                            dynamicSQLstring = "INSERT INTO additionalcontactret ( "

                            ' A new command is created for each child row and disposed after it
                            ' runs, so no parameters carry over from one row to the next.
                            commandAccess = New System.Data.OleDb.OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' ContactName opens both lists without a comma, so this block must
                                ' stay first in the list.
                                If mychild.ContactName <> "" Then
                                    ' ContactName and ContactValue are bound as the received text.
                                    .Parameters.AddWithValue("@ContactName", mychild.ContactName)
                                    SQLstring = SQLstring & "ContactName"
                                    valueString = valueString & "@ContactName"
                                End If

                                If mychild.ContactValue <> "" Then
                                    .Parameters.AddWithValue("@ContactValue", mychild.ContactValue)
                                    SQLstring = SQLstring & ",ContactValue"
                                    valueString = valueString & ",@ContactValue"
                                End If

                                ' The parent key written here comes from the child item. The
                                ' delete above used myEmployee.ListID.
                                If mychild.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", mychild.PARENT_IDKEY)
                                    SQLstring = SQLstring & ",PARENT_IDKEY"
                                    valueString = valueString & ",@PARENT_IDKEY"
                                End If

                                ' -1 marks a missing sequence number. Any other value, including 0
                                ' and negatives, is written, and it is bound as text.
                                If mychild.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", mychild.SeqNum.ToString)
                                    ' The SeqNum block adds its column, placeholder and parameter
                                    ' together, like the blocks above, so its position in the
                                    ' statement matches its parameter.
                                    SQLstring = SQLstring & ",SeqNum"
                                    valueString = valueString & ",@SeqNum"
                                End If

                                ' As with the employee insert, columns and placeholders are joined
                                ' only after every optional block has run, keeping their order
                                ' equal to the parameter order.
                                dynamicSQLstring = dynamicSQLstring & SQLstring & " ) VALUES ( " & valueString & " )"
                                ' Each child insert runs on the same connection as the employee
                                ' statements, after that employee's old rows were deleted.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = dynamicSQLstring
                            End With

                            ' A failure on any row ends this employee's contact pass at the catch.
                            ' The rows inserted before it remain.
                            commandAccess.ExecuteNonQuery()
                            ' The command for this row is released before the next contact builds
                            ' its own.
                            commandAccess.Dispose()

                        Next

                    Catch ex As Exception
                        ' The command disposed here is the one for the row that failed. Commands
                        ' for rows already written were disposed after they ran.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()

                        ' The logged statement is the last one built, which is the one that failed
                        ' or the one being built when a conversion threw.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & myEmployee.ListID & ". " & dynamicSQLstring & " " & ex.Message, gMyName, False)
                        ' NewError receives the table name, a fixed stage label and the exception
                        ' message, the same three values as in the main loop's catch.
                        NewError(TableNameQB, "Populating Access", ex.Message)

                    End Try

                Else
                    ' With no contacts in the incoming list, the stored contacts for this ListID
                    ' are removed, so the table reflects the empty list. This path does not check
                    ' for cancellation.
                    DeleteChildRecordFromDB("additionalcontactret", myEmployee.ListID)
                End If

            Next

            ' The notes pass starts only after the contact pass has finished for every employee. A
            ' cancel here leaves contacts complete, notes partly written and earnings untouched.
            For Each myEmployee In _employeeList

                ' An empty notes list only deletes the stored notes for this employee.
                If myEmployee.AdditionalNotesRetList.Count > 0 Then

                    ' The Try covers one employee's notes, from the delete through the last
                    ' insert. A failure ends only this employee's notes.
                    Try
                        If gCancel Then

                            ' A cancel here comes after every contact row has been handled. Notes
                            ' already written for earlier employees stay.
                            RaiseEvent CancelEvent()
                            ' Returning from the method here also prevents the earnings pass from
                            ' running for any employee.
                            Exit Sub

                        End If

                        ' The old notes are deleted before the new ones are inserted, with the
                        ' same partial-failure result as for contacts.
                        DeleteChildRecordFromDB("additionalnotesret", myEmployee.ListID)
                        ' The status changes to the notes table once per employee that has notes.
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                        Dim rowcnt As Long = 0
                        ' The notes total is taken from this employee's list alone, so RecordEvent
                        ' restarts its count for each employee.
                        Dim totalrows As Long = myEmployee.AdditionalNotesRetList.Count

                        ' Each note becomes its own INSERT, in list order.
                        For Each mychild In myEmployee.AdditionalNotesRetList

                            rowcnt = rowcnt + 1
                            RaiseEvent RecordEvent(rowcnt, totalrows)

                            SQLstring = ""
                            valueString = ""
                            dynamicSQLstring = "INSERT INTO additionalnotesret ( "

                            ' As with contacts, each note gets a fresh command, so its parameter
                            ' list starts empty.
                            commandAccess = New System.Data.OleDb.OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' NoteID opens both lists without a comma, so this block must stay
                                ' first in the list.
                                If mychild.NoteID <> "" Then
                                    ' Integer.Parse throws on non-numeric text or on a value
                                    ' outside the Int32 range. This ends the notes pass for this
                                    ' employee at the catch.
                                    .Parameters.AddWithValue("@NoteID", Integer.Parse(mychild.NoteID))
                                    ' Because NoteID is bound as an Integer, the provider receives
                                    ' a number rather than text. Integer.Parse accepts surrounding
                                    ' spaces and a leading sign, so " 42" becomes 42.
                                    SQLstring = SQLstring & "NoteID"
                                    valueString = valueString & "@NoteID"
                                End If

                                If mychild.DateNote <> "" Then
                                    ' DateNote is parsed with the current culture, as the employee
                                    ' dates are.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(mychild.DateNote))
                                    ' A DateNote that cannot be read throws after NoteID was
                                    ' already added to this command. The command is discarded, so
                                    ' the row is not inserted.
                                    SQLstring = SQLstring & ",DateNote"
                                    valueString = valueString & ",@DateNote"
                                End If

                                If mychild.Notes <> "" Then
                                    ' The note text is bound as received, with no trimming or
                                    ' length handling on this side.
                                    .Parameters.AddWithValue("@Notes", mychild.Notes)
                                    SQLstring = SQLstring & ",Notes"
                                    valueString = valueString & ",@Notes"
                                End If

                                If mychild.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is written only when the child item carries
                                    ' one.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", mychild.PARENT_IDKEY)
                                    SQLstring = SQLstring & ",PARENT_IDKEY"
                                    valueString = valueString & ",@PARENT_IDKEY"
                                End If

                                ' -1 marks a missing sequence number. Any other value is written,
                                ' and it is bound as text.
                                If mychild.SeqNum <> -1 Then
                                    ' The sequence number is turned into text before binding, so
                                    ' it reaches the provider as a string, whatever the column
                                    ' type.
                                    .Parameters.AddWithValue("@SeqNum", mychild.SeqNum.ToString)
                                    SQLstring = SQLstring & ",SeqNum"
                                    valueString = valueString & ",@SeqNum"
                                End If

                                ' Columns and placeholders are joined only now, keeping their
                                ' order equal to the order in which the parameters were added.
                                dynamicSQLstring = dynamicSQLstring & SQLstring & " ) VALUES ( " & valueString & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = dynamicSQLstring
                            End With

                            ' A failure here ends this employee's notes at the catch. The notes
                            ' inserted before it remain.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Next

                    Catch ex As Exception
                        ' The command disposed here is the one for the note that failed.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()

                        ' The log entry names the employee's ListID and the note statement that
                        ' was last built, followed by the exception message.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & myEmployee.ListID & ". " & dynamicSQLstring & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message)

                    End Try

                Else
                    ' An employee with no notes has its stored notes deleted. This path does not
                    ' check for cancellation.
                    DeleteChildRecordFromDB("additionalnotesret", myEmployee.ListID)
                End If

            Next

            ' The earnings pass runs last, after the notes for every employee. A cancel here
            ' leaves both earlier passes complete.
            For Each myEmployee In _employeeList

                ' An empty earnings list only deletes the stored earnings rows for this
                ' employee.
                If myEmployee.earningsList.Count > 0 Then

                    ' The Try covers one employee's earnings, from the delete through the last
                    ' insert.
                    Try
                        If gCancel Then

                            ' A cancel here comes after the contact and notes passes have finished
                            ' for every employee.
                            RaiseEvent CancelEvent()
                            Exit Sub

                        End If

                        ' The old earnings rows are deleted before the new ones are inserted. If
                        ' an insert fails, only the rows written before it remain.
                        DeleteChildRecordFromDB("earningsret", myEmployee.ListID)
                        ' The status switches to earnings once per employee that has earnings
                        ' rows.
                        RaiseEvent StatusEvent("Sending to database: Earnings")

                        Dim rowcnt As Long = 0
                        ' The earnings total counts only this employee's rows.
                        Dim totalrows As Long = myEmployee.earningsList.Count

                        ' Each earnings item becomes one INSERT, run in list order.
                        For Each mychild In myEmployee.earningsList

                            rowcnt = rowcnt + 1
                            RaiseEvent RecordEvent(rowcnt, totalrows)

                            SQLstring = ""
                            valueString = ""
                            dynamicSQLstring = "INSERT INTO earningsret ( "

                            ' Each earnings row gets a fresh command, so its parameter list starts
                            ' empty.
                            commandAccess = New System.Data.OleDb.OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' PayrollItemWageRef_ListID opens both lists without a comma, so
                                ' this block must stay first in the list.
                                If mychild.PayrollItemWageRef_ListID <> "" Then
                                    ' The wage reference pair is bound as two text values, each
                                    ' written only when non-empty.
                                    .Parameters.AddWithValue("@PayrollItemWageRef_ListID", mychild.PayrollItemWageRef_ListID)
                                    SQLstring = SQLstring & "PayrollItemWageRef_ListID"
                                    valueString = valueString & "@PayrollItemWageRef_ListID"
                                End If

                                If mychild.PayrollItemWageRef_FullName <> "" Then
                                    ' When the ListID half above was empty, this column arrives
                                    ' with a leading comma. The TrimStart below removes it.
                                    .Parameters.AddWithValue("@PayrollItemWageRef_FullName", mychild.PayrollItemWageRef_FullName)
                                    SQLstring = SQLstring & ",PayrollItemWageRef_FullName"
                                    valueString = valueString & ",@PayrollItemWageRef_FullName"
                                End If

                                If mychild.Rate <> "" Then
                                    ' Rate and RatePercent are read with the invariant culture's
                                    ' separators. Unreadable text throws and ends this employee's
                                    ' earnings pass.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(mychild.Rate, Globalization.CultureInfo.InvariantCulture))
                                    ' Rate is bound as a Decimal. Example: "12.50" is stored as
                                    ' the decimal 12.50, with no binary floating-point rounding.
                                    SQLstring = SQLstring & ",Rate"
                                    valueString = valueString & ",@Rate"
                                End If

                                If mychild.RatePercent <> "" Then
                                    ' RatePercent is converted the same way but independently of
                                    ' Rate, so an earnings row may carry either, both or neither.
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(mychild.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    SQLstring = SQLstring & ",RatePercent"
                                    valueString = valueString & ",@RatePercent"
                                End If

                                If mychild.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is written only when the earnings item carries
                                    ' one.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", mychild.PARENT_IDKEY)
                                    SQLstring = SQLstring & ",PARENT_IDKEY"
                                    valueString = valueString & ",@PARENT_IDKEY"
                                End If

                                ' -1 marks a missing sequence number. Any other value is written,
                                ' and it is bound as text.
                                If mychild.SeqNum <> -1 Then
                                    ' The sequence number is bound as text, as in the other child
                                    ' tables.
                                    .Parameters.AddWithValue("@SeqNum", mychild.SeqNum.ToString)
                                    SQLstring = SQLstring & ",SeqNum"
                                    valueString = valueString & ",@SeqNum"
                                End If

                                ' This lets any block, not only the first, open the list. Example:
                                ' with PayrollItemWageRef_ListID empty but FullName and Rate
                                ' present, ",PayrollItemWageRef_FullName,Rate" becomes
                                ' "PayrollItemWageRef_FullName,Rate". When the first block was
                                ' present, there is no leading comma and nothing changes.
                                SQLstring = SQLstring.TrimStart(","c)
                                ' The placeholder list is trimmed the same way. Both lists then
                                ' begin at the same field, which keeps each placeholder aligned
                                ' with its column and parameter.
                                valueString = valueString.TrimStart(","c)
                                ' Example: with the FullName and Rate fields present, the result
                                ' is "INSERT INTO earningsret ( PayrollItemWageRef_FullName,Rate )
                                ' VALUES ( @PayrollItemWageRef_FullName,@Rate )".
                                dynamicSQLstring = dynamicSQLstring & SQLstring & " ) VALUES ( " & valueString & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = dynamicSQLstring
                            End With

                            ' A failure here ends this employee's earnings pass at the catch. The
                            ' rows already inserted remain.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Next

                    Catch ex As Exception
                        ' The command disposed here is the one for the earnings row that failed.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()

                        ' The logged statement is the last one built. Any earnings rows inserted
                        ' before the failure stay in the table.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & myEmployee.ListID & ". " & dynamicSQLstring & " " & ex.Message, gMyName, False)
                        ' The error list gets the same table name and stage label as the other
                        ' catches, so an error entry does not show which of the four passes it
                        ' came from.
                        NewError(TableNameQB, "Populating Access", ex.Message)

                    End Try

                Else
                    ' An employee with no earnings rows has its stored earnings deleted, without a
                    ' cancellation check.
                    DeleteChildRecordFromDB("earningsret", myEmployee.ListID)
                End If

            Next

        End If

    End Sub


#End Region


End Class
