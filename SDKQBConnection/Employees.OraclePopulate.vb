Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Data.Odbc
Imports Oracle.ManagedDataAccess.Client
Imports System.Xml.Serialization
Imports System.Data
Imports System.ComponentModel
Imports System.Windows
Imports System.Runtime.InteropServices

Partial Public Class Employees
   ''' <summary>
   ''' Writes each employee to the Oracle employee table, updating the row when its ListID already
   ''' exists and inserting it otherwise. After all employees, when gSupportSubTablesPopulate is
   ''' set, it replaces their additional contacts, notes and earnings lines. A failure is logged and
   ''' recorded for that employee only, and the loop moves on to the next one.
   ''' </summary>
   Private Sub OraclePopulate(ByVal _employeeList As List(Of Employee))
      ' Holds the existence query text. It is the same for every employee, and the ListID reaches
      ' the database only through a bound parameter, never spliced into this string.
      Dim sqlcount As String = ""
      ' Declared outside the loop so the Catch blocks can log the statement that was being built
      ' when the failure happened.
      Dim sqlquery As String = ""
      ' Column list for an INSERT, shared by the employee loop and all three child passes. Each
      ' INSERT path resets it to empty before appending, so columns from one statement never reach
      ' the next.
      Dim sqlcolumns As String = ""
      ' Placeholder list that grows in step with sqlcolumns. Each column appended there gets a
      ' placeholder of the same name, prefixed with ':', appended here in the same If, so the two
      ' lists always have the same length and order.
      Dim sqlvalues As String = ""
      ' Held as Object because it takes the ExecuteScalar result, and the comparison below is
      ' resolved at run time. It starts at 0, so until an existence check has run the branch below
      ' is INSERT.
      Dim salesrepcount As Object = 0

      ' Each employee has its own Try, so a bad value or a rejected statement skips only that
      ' employee.
      For Each objemployee In _employeeList
         ' Everything from the cancel check to the row counter sits inside this Try, including the
         ' date and decimal conversions. A failed count, an unreadable value or a rejected
         ' statement therefore all land in the same Catch, and each counts as a failure of this
         ' one employee.
         Try

            'Check to see if the user requested we stop.
            If (gCancel) Then
               ' Returning here also skips the child-table passes. Employees already sent stay
               ' written, because nothing in this method rolls them back.
               RaiseEvent CancelEvent()
               ' The check sits at the top of each iteration, so an employee whose statement is
               ' already running finishes first. Cancellation takes effect only before the next
               ' employee starts.
               Return
            End If

            ' Counted before the write, so gRecordSent counts attempts, including ones that fail.
            gRecordSent += 1
            ' Cleared so a failure logged for this employee never shows the previous employee's
            ' statement. A failure in the existence check below logs an empty statement, since
            ' that query is held in sqlcount.
            sqlquery = ""
            ' Raised once per employee with the same text, before any database work, so the status
            ' names the employee table even when this employee then fails.
            RaiseEvent StatusEvent("Sending to database: " & "Employee")
            ' Reports overall progress as gRecordSent out of gtotalRecord.
            RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
            ' The existence check runs only when gSupportUserDataField is set, gAppendData is
            ' empty or a refresh is writing. Otherwise salesrepcount keeps whatever value it last
            ' held, and that value alone picks UPDATE or INSERT.
            If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
               ' The statement has one placeholder and one parameter, so positional and named
               ' binding agree here. The result is the number of stored rows carrying this ListID:
               ' 0 leads to INSERT, and 1 or more leads to UPDATE.
               sqlcount = "SELECT COUNT(*) FROM employee WHERE ListID = :ListID"
               ' commandOracle is not declared in this method. Each New replaces what it held, and
               ' the Catch disposes whatever it holds when a failure happens. The command runs on
               ' oConnOracle as given, and this method never opens it, so the connection must
               ' already be open.
               commandOracle = New OracleCommand(sqlcount, oConnOracle)
               ' This command uses its own ListID parameter. The one added to the UPDATE or INSERT
               ' command is separate.
               commandOracle.Parameters.Add(New OracleParameter("ListID", objemployee.ListID))
               ' ExecuteScalar returns the first column of the first row, which here is the count.
               ' Because salesrepcount is an Object, the '> 0' test below is settled at run time
               ' on whatever numeric type the provider hands back.
               salesrepcount = commandOracle.ExecuteScalar
               ' Disposed straight after the count and before commandOracle is reassigned to the
               ' write command, so the count command is released even though the variable is
               ' reused.
               commandOracle.Dispose()
            End If

            ' Any count above zero means the ListID is already stored. Duplicates still take the
            ' UPDATE path, and the UPDATE changes every row that matches.
            If salesrepcount > 0 Then

               ' Only non-empty fields are set, so an empty field leaves the stored column as it
               ' is rather than clearing it. TimeCreated is the one entry written without a
               ' leading comma, and every later column starts with ",".
               sqlquery = "UPDATE employee Set "

               ' A new OracleCommand binds parameters by position unless BindByName is set. Each
               ' Parameters.Add must therefore come in the same order as its placeholder appears
               ' in sqlquery.
               commandOracle = New OracleCommand
               ' Parameters and SQL text are built side by side inside this block. Connection,
               ' command type and text are set only at its end, once the SET list and the WHERE
               ' clause are complete.
               With commandOracle
                  ' The parameter list starts empty, so the first Add below binds to the first
                  ' placeholder appended after 'Set'.
                  .Parameters.Clear()
                  ' When TimeCreated is empty, the first entry appended starts with a comma, for
                  ' example ',TimeModified=:TimeModified'. The Replace after the field list
                  ' removes that comma.
                  If objemployee.TimeCreated <> "" Then
                     ' Convert.ToDateTime parses with the current culture. Text it cannot read
                     ' throws, the Catch below logs it, and no statement runs for this employee.
                     .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(objemployee.TimeCreated)))
                     sqlquery = sqlquery & "TimeCreated=:TimeCreated"
                  End If
                  ' From here on, every entry carries its own leading comma. Each field can
                  ' therefore be present or absent on its own without changing how the others are
                  ' written.
                  If objemployee.TimeModified <> "" Then
                     ' TimeModified, like every date field here, is bound as a DateTime rather
                     ' than as text, so the database receives a date value and not the string that
                     ' came in.
                     .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(objemployee.TimeModified)))
                     sqlquery = sqlquery & ",TimeModified=:TimeModified"
                  End If
                  ' EditSequence is bound as the text received with no conversion. Only the
                  ' database column can reject a value here.
                  If objemployee.EditSequence <> "" Then
                     .Parameters.Add(New OracleParameter("EditSequence", objemployee.EditSequence))
                     sqlquery = sqlquery & ",EditSequence=:EditSequence"
                  End If
                  ' Name goes through the same emptiness test as every other field. An employee
                  ' whose Name arrives empty keeps its stored Name on update.
                  If objemployee.Name <> "" Then
                     .Parameters.Add(New OracleParameter("Name", objemployee.Name))
                     sqlquery = sqlquery & ",Name=:Name"
                  End If
                  ' IsActive is sent as the string that came in. Whatever text arrives is what the
                  ' column receives, and any type conversion is left to the database.
                  If objemployee.IsActive <> "" Then
                     .Parameters.Add(New OracleParameter("IsActive", objemployee.IsActive))
                     sqlquery = sqlquery & ",IsActive=:IsActive"
                  End If
                  If objemployee.Salutation <> "" Then
                     .Parameters.Add(New OracleParameter("Salutation", objemployee.Salutation))
                     sqlquery = sqlquery & ",Salutation=:Salutation"
                  End If
                  If objemployee.FirstName <> "" Then
                     .Parameters.Add(New OracleParameter("FirstName", objemployee.FirstName))
                     sqlquery = sqlquery & ",FirstName=:FirstName"
                  End If
                  If objemployee.MiddleName <> "" Then
                     .Parameters.Add(New OracleParameter("MiddleName", objemployee.MiddleName))
                     sqlquery = sqlquery & ",MiddleName=:MiddleName"
                  End If
                  If objemployee.LastName <> "" Then
                     .Parameters.Add(New OracleParameter("LastName", objemployee.LastName))
                     sqlquery = sqlquery & ",LastName=:LastName"
                  End If
                  If objemployee.Suffix <> "" Then
                     .Parameters.Add(New OracleParameter("Suffix", objemployee.Suffix))
                     sqlquery = sqlquery & ",Suffix=:Suffix"
                  End If
                  If objemployee.JobTitle <> "" Then
                     .Parameters.Add(New OracleParameter("JobTitle", objemployee.JobTitle))
                     sqlquery = sqlquery & ",JobTitle=:JobTitle"
                  End If
                  ' The supervisor ListID and FullName are tested separately. An update can
                  ' therefore change one of them and leave the other as stored when only one
                  ' arrives.
                  If objemployee.SupervisorRef_ListID <> "" Then
                     .Parameters.Add(New OracleParameter("SupervisorRef_ListID", objemployee.SupervisorRef_ListID))
                     sqlquery = sqlquery & ",SupervisorRef_ListID=:SupervisorRef_ListID"
                  End If
                  If objemployee.SupervisorRef_FullName <> "" Then
                     .Parameters.Add(New OracleParameter("SupervisorRef_FullName", objemployee.SupervisorRef_FullName))
                     sqlquery = sqlquery & ",SupervisorRef_FullName=:SupervisorRef_FullName"
                  End If
                  If objemployee.Department <> "" Then
                     .Parameters.Add(New OracleParameter("Department", objemployee.Department))
                     sqlquery = sqlquery & ",Department=:Department"
                  End If
                  If objemployee.Description <> "" Then
                     .Parameters.Add(New OracleParameter("Description", objemployee.Description))
                     sqlquery = sqlquery & ",Description=:Description"
                  End If
                  If objemployee.TargetBonus <> "" Then
                     ' Convert.ToDecimal uses the invariant culture, so the dot decimal
                     ' separator reads the same on any machine.
                     .Parameters.Add(New OracleParameter("TargetBonus", Convert.ToDecimal(objemployee.TargetBonus, Globalization.CultureInfo.InvariantCulture)))
                     ' Example: TargetBonus text '1500.75' is bound as the decimal 1500.75, and
                     ' ',TargetBonus=:TargetBonus' joins the SET list after whatever entries came
                     ' before it.
                     sqlquery = sqlquery & ",TargetBonus=:TargetBonus"
                  End If
                  ' The six address parts are independent entries. An update that supplies only a
                  ' new city changes EmployeeAddress_City and leaves Addr1, Addr2, State,
                  ' PostalCode and Country as stored.
                  If objemployee.EmployeeAddress_Addr1 <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeAddress_Addr1", objemployee.EmployeeAddress_Addr1))
                     sqlquery = sqlquery & ",EmployeeAddress_Addr1=:EmployeeAddress_Addr1"
                  End If
                  If objemployee.EmployeeAddress_Addr2 <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeAddress_Addr2", objemployee.EmployeeAddress_Addr2))
                     sqlquery = sqlquery & ",EmployeeAddress_Addr2=:EmployeeAddress_Addr2"
                  End If
                  If objemployee.EmployeeAddress_City <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeAddress_City", objemployee.EmployeeAddress_City))
                     sqlquery = sqlquery & ",EmployeeAddress_City=:EmployeeAddress_City"
                  End If
                  If objemployee.EmployeeAddress_State <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeAddress_State", objemployee.EmployeeAddress_State))
                     sqlquery = sqlquery & ",EmployeeAddress_State=:EmployeeAddress_State"
                  End If
                  If objemployee.EmployeeAddress_PostalCode <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeAddress_PostalCode", objemployee.EmployeeAddress_PostalCode))
                     sqlquery = sqlquery & ",EmployeeAddress_PostalCode=:EmployeeAddress_PostalCode"
                  End If
                  If objemployee.EmployeeAddress_Country <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeAddress_Country", objemployee.EmployeeAddress_Country))
                     sqlquery = sqlquery & ",EmployeeAddress_Country=:EmployeeAddress_Country"
                  End If
                  If objemployee.PrintAs <> "" Then
                     .Parameters.Add(New OracleParameter("PrintAs", objemployee.PrintAs))
                     sqlquery = sqlquery & ",PrintAs=:PrintAs"
                  End If
                  If objemployee.Phone <> "" Then
                     .Parameters.Add(New OracleParameter("Phone", objemployee.Phone))
                     sqlquery = sqlquery & ",Phone=:Phone"
                  End If
                  If objemployee.Mobile <> "" Then
                     .Parameters.Add(New OracleParameter("Mobile", objemployee.Mobile))
                     sqlquery = sqlquery & ",Mobile=:Mobile"
                  End If
                  If objemployee.Pager <> "" Then
                     .Parameters.Add(New OracleParameter("Pager", objemployee.Pager))
                     sqlquery = sqlquery & ",Pager=:Pager"
                  End If
                  If objemployee.PagerPIN <> "" Then
                     .Parameters.Add(New OracleParameter("PagerPIN", objemployee.PagerPIN))
                     sqlquery = sqlquery & ",PagerPIN=:PagerPIN"
                  End If
                  If objemployee.AltPhone <> "" Then
                     .Parameters.Add(New OracleParameter("AltPhone", objemployee.AltPhone))
                     sqlquery = sqlquery & ",AltPhone=:AltPhone"
                  End If
                  If objemployee.Fax <> "" Then
                     .Parameters.Add(New OracleParameter("Fax", objemployee.Fax))
                     sqlquery = sqlquery & ",Fax=:Fax"
                  End If
                  ' SSN is bound as a parameter, so its value never becomes part of sqlquery. Only
                  ' the placeholder text ':SSN' does, which is all the Catch can write to the log.
                  If objemployee.SSN <> "" Then
                     .Parameters.Add(New OracleParameter("SSN", objemployee.SSN))
                     sqlquery = sqlquery & ",SSN=:SSN"
                  End If
                  If objemployee.Email <> "" Then
                     .Parameters.Add(New OracleParameter("Email", objemployee.Email))
                     sqlquery = sqlquery & ",Email=:Email"
                  End If
                  If objemployee.EmployeeType <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeType", objemployee.EmployeeType))
                     sqlquery = sqlquery & ",EmployeeType=:EmployeeType"
                  End If
                  If objemployee.Gender <> "" Then
                     .Parameters.Add(New OracleParameter("Gender", objemployee.Gender))
                     sqlquery = sqlquery & ",Gender=:Gender"
                  End If
                  If objemployee.HiredDate <> "" Then
                     ' HiredDate uses the current-culture parse. An ambiguous slash-separated day
                     ' and month is read month-first or day-first according to the regional
                     ' settings of the machine running the sync, even though the text is the same.
                     .Parameters.Add(New OracleParameter("HiredDate", Convert.ToDateTime(objemployee.HiredDate)))
                     sqlquery = sqlquery & ",HiredDate=:HiredDate"
                  End If
                  ' ReleasedDate is written only when present. On this path an empty value leaves
                  ' any stored release date in place and never clears it.
                  If objemployee.ReleasedDate <> "" Then
                     .Parameters.Add(New OracleParameter("ReleasedDate", Convert.ToDateTime(objemployee.ReleasedDate)))
                     sqlquery = sqlquery & ",ReleasedDate=:ReleasedDate"
                  End If
                  If objemployee.BirthDate <> "" Then
                     .Parameters.Add(New OracleParameter("BirthDate", Convert.ToDateTime(objemployee.BirthDate)))
                     sqlquery = sqlquery & ",BirthDate=:BirthDate"
                  End If
                  If objemployee.AccountNumber <> "" Then
                     .Parameters.Add(New OracleParameter("AccountNumber", objemployee.AccountNumber))
                     sqlquery = sqlquery & ",AccountNumber=:AccountNumber"
                  End If
                  ' This Notes column belongs to the employee row itself. The separate dated note
                  ' lines go to additionalnotesret in the child pass further down.
                  If objemployee.Notes <> "" Then
                     .Parameters.Add(New OracleParameter("Notes", objemployee.Notes))
                     sqlquery = sqlquery & ",Notes=:Notes"
                  End If
                  If objemployee.BillingRateRef_ListID <> "" Then
                     .Parameters.Add(New OracleParameter("BillingRateRef_ListID", objemployee.BillingRateRef_ListID))
                     sqlquery = sqlquery & ",BillingRateRef_ListID=:BillingRateRef_ListID"
                  End If
                  If objemployee.BillingRateRef_FullName <> "" Then
                     .Parameters.Add(New OracleParameter("BillingRateRef_FullName", objemployee.BillingRateRef_FullName))
                     sqlquery = sqlquery & ",BillingRateRef_FullName=:BillingRateRef_FullName"
                  End If
                  ' The primary and secondary emergency contacts are three columns each, and each
                  ' column is written only when its own text is non-empty, so a partial contact
                  ' updates only the parts supplied.
                  If objemployee.EmergContactPrimaryName <> "" Then
                     .Parameters.Add(New OracleParameter("EmergContactPrimaryName", objemployee.EmergContactPrimaryName))
                     sqlquery = sqlquery & ",EmergContactPrimaryName=:EmergContactPrimaryName"
                  End If
                  If objemployee.EmergContactPrimaryValue <> "" Then
                     .Parameters.Add(New OracleParameter("EmergContactPrimaryValue", objemployee.EmergContactPrimaryValue))
                     sqlquery = sqlquery & ",EmergContactPrimaryValue=:EmergContactPrimaryValue"
                  End If
                  If objemployee.EmergContactPrimaryRelation <> "" Then
                     .Parameters.Add(New OracleParameter("EmergContactPrimaryRelation", objemployee.EmergContactPrimaryRelation))
                     sqlquery = sqlquery & ",EmergContactPrimaryRelation=:EmergContactPrimaryRelation"
                  End If
                  If objemployee.EmergContactSecondaryName <> "" Then
                     .Parameters.Add(New OracleParameter("EmergContactSecondaryName", objemployee.EmergContactSecondaryName))
                     sqlquery = sqlquery & ",EmergContactSecondaryName=:EmergContactSecondaryName"
                  End If
                  If objemployee.EmergContactSecondaryValue <> "" Then
                     .Parameters.Add(New OracleParameter("EmergContactSecondaryValue", objemployee.EmergContactSecondaryValue))
                     sqlquery = sqlquery & ",EmergContactSecondaryValue=:EmergContactSecondaryValue"
                  End If
                  If objemployee.EmergContactSecondaryRelation <> "" Then
                     .Parameters.Add(New OracleParameter("EmergContactSecondaryRelation", objemployee.EmergContactSecondaryRelation))
                     sqlquery = sqlquery & ",EmergContactSecondaryRelation=:EmergContactSecondaryRelation"
                  End If
                  If objemployee.PartOrFullTime <> "" Then
                     .Parameters.Add(New OracleParameter("PartOrFullTime", objemployee.PartOrFullTime))
                     sqlquery = sqlquery & ",PartOrFullTime=:PartOrFullTime"
                  End If
                  If objemployee.Exempt <> "" Then
                     .Parameters.Add(New OracleParameter("Exempt", objemployee.Exempt))
                     sqlquery = sqlquery & ",Exempt=:Exempt"
                  End If
                  If objemployee.KeyEmployee <> "" Then
                     .Parameters.Add(New OracleParameter("KeyEmployee", objemployee.KeyEmployee))
                     sqlquery = sqlquery & ",KeyEmployee=:KeyEmployee"
                  End If
                  If objemployee.OriginalHireDate <> "" Then
                     .Parameters.Add(New OracleParameter("OriginalHireDate", Convert.ToDateTime(objemployee.OriginalHireDate)))
                     sqlquery = sqlquery & ",OriginalHireDate=:OriginalHireDate"
                  End If
                  If objemployee.AdjustedServiceDate <> "" Then
                     .Parameters.Add(New OracleParameter("AdjustedServiceDate", Convert.ToDateTime(objemployee.AdjustedServiceDate)))
                     sqlquery = sqlquery & ",AdjustedServiceDate=:AdjustedServiceDate"
                  End If
                  If objemployee.USCitizen <> "" Then
                     .Parameters.Add(New OracleParameter("USCitizen", objemployee.USCitizen))
                     sqlquery = sqlquery & ",USCitizen=:USCitizen"
                  End If
                  If objemployee.Ethnicity <> "" Then
                     .Parameters.Add(New OracleParameter("Ethnicity", objemployee.Ethnicity))
                     sqlquery = sqlquery & ",Ethnicity=:Ethnicity"
                  End If
                  If objemployee.Disabled <> "" Then
                     .Parameters.Add(New OracleParameter("Disabled", objemployee.Disabled))
                     sqlquery = sqlquery & ",Disabled=:Disabled"
                  End If
                  If objemployee.DisabilityDesc <> "" Then
                     .Parameters.Add(New OracleParameter("DisabilityDesc", objemployee.DisabilityDesc))
                     sqlquery = sqlquery & ",DisabilityDesc=:DisabilityDesc"
                  End If
                  If objemployee.OnFile <> "" Then
                     .Parameters.Add(New OracleParameter("OnFile", objemployee.OnFile))
                     sqlquery = sqlquery & ",OnFile=:OnFile"
                  End If
                  If objemployee.WorkAuthExpireDate <> "" Then
                     .Parameters.Add(New OracleParameter("WorkAuthExpireDate", Convert.ToDateTime(objemployee.WorkAuthExpireDate)))
                     sqlquery = sqlquery & ",WorkAuthExpireDate=:WorkAuthExpireDate"
                  End If
                  If objemployee.USVeteran <> "" Then
                     .Parameters.Add(New OracleParameter("USVeteran", objemployee.USVeteran))
                     sqlquery = sqlquery & ",USVeteran=:USVeteran"
                  End If
                  If objemployee.MilitaryStatus <> "" Then
                     .Parameters.Add(New OracleParameter("MilitaryStatus", objemployee.MilitaryStatus))
                     sqlquery = sqlquery & ",MilitaryStatus=:MilitaryStatus"
                  End If
                  If objemployee.PayPeriod <> "" Then
                     .Parameters.Add(New OracleParameter("PayPeriod", objemployee.PayPeriod))
                     sqlquery = sqlquery & ",PayPeriod=:PayPeriod"
                  End If
                  If objemployee.ClassRef_ListID <> "" Then
                     .Parameters.Add(New OracleParameter("ClassRef_ListID", objemployee.ClassRef_ListID))
                     sqlquery = sqlquery & ",ClassRef_ListID=:ClassRef_ListID"
                  End If
                  If objemployee.ClassRef_FullName <> "" Then
                     .Parameters.Add(New OracleParameter("ClassRef_FullName", objemployee.ClassRef_FullName))
                     sqlquery = sqlquery & ",ClassRef_FullName=:ClassRef_FullName"
                  End If
                  ' ClearEarnings is only stored on the employee row. The earnings child pass
                  ' below deletes and reinserts earningsret rows without reading this value.
                  If objemployee.ClearEarnings <> "" Then
                     .Parameters.Add(New OracleParameter("ClearEarnings", objemployee.ClearEarnings))
                     sqlquery = sqlquery & ",ClearEarnings=:ClearEarnings"
                  End If
                  If objemployee.IsUsingTimeDataToCreatePaychecks <> "" Then
                     .Parameters.Add(New OracleParameter("IsUsingTimeDataToCreatePaychecks", objemployee.IsUsingTimeDataToCreatePaychecks))
                     sqlquery = sqlquery & ",IsUsingTimeDataToCreatePaychecks=:IsUsingTimeDataToCreatePaychecks"
                  End If
                  If objemployee.UseTimeDataToCreatePaychecks <> "" Then
                     .Parameters.Add(New OracleParameter("UseTimeDataToCreatePaychecks", objemployee.UseTimeDataToCreatePaychecks))
                     sqlquery = sqlquery & ",UseTimeDataToCreatePaychecks=:UseTimeDataToCreatePaychecks"
                  End If
                  If objemployee.SH_HoursAvailable <> "" Then
                     ' The hour fields are passed as the text received. Any conversion to a number
                     ' happens in the database, and a failure there is caught like any other.
                     .Parameters.Add(New OracleParameter("SH_HoursAvailable", objemployee.SH_HoursAvailable))
                     sqlquery = sqlquery & ",SH_HoursAvailable=:SH_HoursAvailable"
                  End If
                  If objemployee.SH_AccrualPeriod <> "" Then
                     .Parameters.Add(New OracleParameter("SH_AccrualPeriod", objemployee.SH_AccrualPeriod))
                     sqlquery = sqlquery & ",SH_AccrualPeriod=:SH_AccrualPeriod"
                  End If
                  If objemployee.SH_HoursAccrued <> "" Then
                     .Parameters.Add(New OracleParameter("SH_HoursAccrued", objemployee.SH_HoursAccrued))
                     sqlquery = sqlquery & ",SH_HoursAccrued=:SH_HoursAccrued"
                  End If
                  If objemployee.SH_MaximumHours <> "" Then
                     .Parameters.Add(New OracleParameter("SH_MaximumHours", objemployee.SH_MaximumHours))
                     sqlquery = sqlquery & ",SH_MaximumHours=:SH_MaximumHours"
                  End If
                  If objemployee.SH_IsResettingHoursEachNewYear <> "" Then
                     .Parameters.Add(New OracleParameter("SH_IsResettingHoursEachNewYear", objemployee.SH_IsResettingHoursEachNewYear))
                     sqlquery = sqlquery & ",SH_IsResettingHoursEachNewYear=:SH_IsResettingHoursEachNewYear"
                  End If
                  If objemployee.SH_HoursUsed <> "" Then
                     .Parameters.Add(New OracleParameter("SH_HoursUsed", objemployee.SH_HoursUsed))
                     sqlquery = sqlquery & ",SH_HoursUsed=:SH_HoursUsed"
                  End If
                  ' SH_AccrualStartDate is the only sick-hours field converted in code, using the
                  ' current-culture date parse. The other SH_ fields go out as text.
                  If objemployee.SH_AccrualStartDate <> "" Then
                     .Parameters.Add(New OracleParameter("SH_AccrualStartDate", Convert.ToDateTime(objemployee.SH_AccrualStartDate)))
                     sqlquery = sqlquery & ",SH_AccrualStartDate=:SH_AccrualStartDate"
                  End If
                  If objemployee.VH_HoursAvailable <> "" Then
                     .Parameters.Add(New OracleParameter("VH_HoursAvailable", objemployee.VH_HoursAvailable))
                     sqlquery = sqlquery & ",VH_HoursAvailable=:VH_HoursAvailable"
                  End If
                  If objemployee.VH_AccrualPeriod <> "" Then
                     .Parameters.Add(New OracleParameter("VH_AccrualPeriod", objemployee.VH_AccrualPeriod))
                     sqlquery = sqlquery & ",VH_AccrualPeriod=:VH_AccrualPeriod"
                  End If
                  If objemployee.VH_HoursAccrued <> "" Then
                     .Parameters.Add(New OracleParameter("VH_HoursAccrued", objemployee.VH_HoursAccrued))
                     sqlquery = sqlquery & ",VH_HoursAccrued=:VH_HoursAccrued"
                  End If
                  If objemployee.VH_MaximumHours <> "" Then
                     .Parameters.Add(New OracleParameter("VH_MaximumHours", objemployee.VH_MaximumHours))
                     sqlquery = sqlquery & ",VH_MaximumHours=:VH_MaximumHours"
                  End If
                  If objemployee.VH_IsResettingHoursEachNewYear <> "" Then
                     .Parameters.Add(New OracleParameter("VH_IsResettingHoursEachNewYear", objemployee.VH_IsResettingHoursEachNewYear))
                     sqlquery = sqlquery & ",VH_IsResettingHoursEachNewYear=:VH_IsResettingHoursEachNewYear"
                  End If
                  If objemployee.VH_HoursUsed <> "" Then
                     .Parameters.Add(New OracleParameter("VH_HoursUsed", objemployee.VH_HoursUsed))
                     sqlquery = sqlquery & ",VH_HoursUsed=:VH_HoursUsed"
                  End If
                  ' VH_AccrualStartDate, like its SH_ counterpart, is parsed into a DateTime in
                  ' code, while the other VH_ fields are passed as text.
                  If objemployee.VH_AccrualStartDate <> "" Then
                     .Parameters.Add(New OracleParameter("VH_AccrualStartDate", Convert.ToDateTime(objemployee.VH_AccrualStartDate)))
                     sqlquery = sqlquery & ",VH_AccrualStartDate=:VH_AccrualStartDate"
                  End If
                  ' CustomField1 through CustomField15 follow one pattern: text in, the same text
                  ' out, each added only when non-empty. Custom fields that arrive empty keep
                  ' their stored values on update.
                  If objemployee.CustomField1 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField1", objemployee.CustomField1))
                     sqlquery = sqlquery & ",CustomField1=:CustomField1"
                  End If
                  If objemployee.CustomField2 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField2", objemployee.CustomField2))
                     sqlquery = sqlquery & ",CustomField2=:CustomField2"
                  End If
                  If objemployee.CustomField3 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField3", objemployee.CustomField3))
                     sqlquery = sqlquery & ",CustomField3=:CustomField3"
                  End If
                  If objemployee.CustomField4 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField4", objemployee.CustomField4))
                     sqlquery = sqlquery & ",CustomField4=:CustomField4"
                  End If
                  If objemployee.CustomField5 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField5", objemployee.CustomField5))
                     sqlquery = sqlquery & ",CustomField5=:CustomField5"
                  End If
                  If objemployee.CustomField6 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField6", objemployee.CustomField6))
                     sqlquery = sqlquery & ",CustomField6=:CustomField6"
                  End If
                  If objemployee.CustomField7 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField7", objemployee.CustomField7))
                     sqlquery = sqlquery & ",CustomField7=:CustomField7"
                  End If
                  If objemployee.CustomField8 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField8", objemployee.CustomField8))
                     sqlquery = sqlquery & ",CustomField8=:CustomField8"
                  End If
                  If objemployee.CustomField9 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField9", objemployee.CustomField9))
                     sqlquery = sqlquery & ",CustomField9=:CustomField9"
                  End If
                  If objemployee.CustomField10 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField10", objemployee.CustomField10))
                     sqlquery = sqlquery & ",CustomField10=:CustomField10"
                  End If
                  If objemployee.CustomField11 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField11", objemployee.CustomField11))
                     sqlquery = sqlquery & ",CustomField11=:CustomField11"
                  End If
                  If objemployee.CustomField12 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField12", objemployee.CustomField12))
                     sqlquery = sqlquery & ",CustomField12=:CustomField12"
                  End If
                  If objemployee.CustomField13 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField13", objemployee.CustomField13))
                     sqlquery = sqlquery & ",CustomField13=:CustomField13"
                  End If
                  If objemployee.CustomField14 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField14", objemployee.CustomField14))
                     sqlquery = sqlquery & ",CustomField14=:CustomField14"
                  End If
                  If objemployee.CustomField15 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField15", objemployee.CustomField15))
                     sqlquery = sqlquery & ",CustomField15=:CustomField15"
                  End If
                  ' Oracle stores an empty string as NULL, so every update sets LSData to NULL.
                  .Parameters.Add(New OracleParameter("LSData", ""))
                  ' LSData is appended after every other SET field and always, so the SET list
                  ' holds at least this entry even when every field above was empty.
                  sqlquery = sqlquery & ",LSData=:LSData"
                  ' Example: with only Name present, the text is 'UPDATE employee Set
                  ' ,Name=:Name,LSData=:LSData' and becomes 'UPDATE employee Set
                  ' Name=:Name,LSData=:LSData'. When TimeCreated was present, no comma follows
                  ' 'Set' and nothing is replaced.
                  sqlquery = sqlquery.Replace("UPDATE employee Set ,", "UPDATE employee Set ")
                  ' UserData is overwritten only when a value came in. An empty value keeps what
                  ' is stored.
                  If objemployee.UserData <> "" Then
                     ' UserData is added after the comma clean-up. Its leading comma always
                     ' follows LSData, so it never lands directly after 'Set'.
                     .Parameters.Add(New OracleParameter("UserData", objemployee.UserData))
                     sqlquery = sqlquery & ",UserData=:UserData"
                  End If
                  ' The WHERE clause comes after every SET entry, and its ListID parameter is
                  ' added last so that positional binding still lines up.
                  .Parameters.Add(New OracleParameter("ListID", If(objemployee.ListID, "")))
                  ' Example result: 'UPDATE employee Set Name=:Name,LSData=:LSData WHERE
                  ' ListID=:ListID', with the parameters Name, LSData and ListID added in that
                  ' order. The If on ListID hands the parameter an empty string in place of
                  ' Nothing.
                  sqlquery = sqlquery & " WHERE ListID=:ListID"
                  ' oConnOracle is used as it is. This method neither opens nor closes it, so it
                  ' must be open before OraclePopulate is called.
                  .Connection = oConnOracle
                  .CommandType = CommandType.Text
                  ' CommandText is assigned once, after the SET list and WHERE clause are final,
                  ' so the text and the parameter order were completed together.
                  .CommandText = sqlquery
               End With

               ' The number of affected rows is not read. The counter below grows whenever the
               ' statement runs without an error.
               commandOracle.ExecuteNonQuery()
               ' Disposed after a successful run. When the statement throws, this line is skipped
               ' and the Catch disposes the command instead.
               commandOracle.Dispose()
               ' Incremented only after ExecuteNonQuery returns. A failed update reaches the Catch
               ' first and is not counted.
               gRowsUpdated = gRowsUpdated + 1

            Else
               'Insert
               sqlcolumns = ""
               ' Both lists are reset here because the UPDATE path never touches them, and they
               ' can still hold the previous employee's INSERT columns.
               sqlvalues = ""

               ' Only non-empty fields become columns. Omitted columns get whatever the table
               ' supplies for a column missing from an INSERT.
               sqlquery = "INSERT INTO employee ( "

               ' A fresh command for each employee, so no parameter from an earlier statement can
               ' remain in its collection.
               commandOracle = New OracleCommand

               With commandOracle
                  ' Starts the INSERT's parameter list empty. Each Add below is matched to the
                  ' placeholder appended to sqlvalues in the same If.
                  .Parameters.Clear()
                  ' ListID is the first column and has no leading comma, and every later column
                  ' and value starts with ",". Columns, values and parameters are appended in
                  ' lockstep, because binding is by position.
                  If objemployee.ListID <> "" Then
                     ' ListID is the value the existence check and the UPDATE's WHERE clause match
                     ' on. An inserted row is found again on a later run through this column.
                     .Parameters.Add(New OracleParameter("ListID", objemployee.ListID))
                     sqlcolumns = sqlcolumns & "ListID"
                     sqlvalues = sqlvalues & ":ListID"
                  End If
                  If objemployee.TimeCreated <> "" Then
                     ' Parsed with the current culture, as in the UPDATE branch. Unreadable text
                     ' throws before anything is executed for this employee.
                     .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(objemployee.TimeCreated)))
                     ' Example: with ListID and TimeCreated set, sqlcolumns is
                     ' 'ListID,TimeCreated' and sqlvalues is ':ListID,:TimeCreated', in the same
                     ' order as the two parameters.
                     sqlcolumns = sqlcolumns & ",TimeCreated"
                     sqlvalues = sqlvalues & ",:TimeCreated"
                  End If
                  If objemployee.TimeModified <> "" Then
                     .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(objemployee.TimeModified)))
                     sqlcolumns = sqlcolumns & ",TimeModified"
                     sqlvalues = sqlvalues & ",:TimeModified"
                  End If
                  If objemployee.EditSequence <> "" Then
                     .Parameters.Add(New OracleParameter("EditSequence", objemployee.EditSequence))
                     sqlcolumns = sqlcolumns & ",EditSequence"
                     sqlvalues = sqlvalues & ",:EditSequence"
                  End If
                  If objemployee.Name <> "" Then
                     ' As on update, an empty Name is simply not named in the INSERT.
                     .Parameters.Add(New OracleParameter("Name", objemployee.Name))
                     sqlcolumns = sqlcolumns & ",Name"
                     sqlvalues = sqlvalues & ",:Name"
                  End If
                  If objemployee.IsActive <> "" Then
                     .Parameters.Add(New OracleParameter("IsActive", objemployee.IsActive))
                     sqlcolumns = sqlcolumns & ",IsActive"
                     sqlvalues = sqlvalues & ",:IsActive"
                  End If
                  If objemployee.Salutation <> "" Then
                     .Parameters.Add(New OracleParameter("Salutation", objemployee.Salutation))
                     sqlcolumns = sqlcolumns & ",Salutation"
                     sqlvalues = sqlvalues & ",:Salutation"
                  End If
                  If objemployee.FirstName <> "" Then
                     .Parameters.Add(New OracleParameter("FirstName", objemployee.FirstName))
                     sqlcolumns = sqlcolumns & ",FirstName"
                     sqlvalues = sqlvalues & ",:FirstName"
                  End If
                  If objemployee.MiddleName <> "" Then
                     .Parameters.Add(New OracleParameter("MiddleName", objemployee.MiddleName))
                     sqlcolumns = sqlcolumns & ",MiddleName"
                     sqlvalues = sqlvalues & ",:MiddleName"
                  End If
                  If objemployee.LastName <> "" Then
                     .Parameters.Add(New OracleParameter("LastName", objemployee.LastName))
                     sqlcolumns = sqlcolumns & ",LastName"
                     sqlvalues = sqlvalues & ",:LastName"
                  End If
                  If objemployee.Suffix <> "" Then
                     .Parameters.Add(New OracleParameter("Suffix", objemployee.Suffix))
                     sqlcolumns = sqlcolumns & ",Suffix"
                     sqlvalues = sqlvalues & ",:Suffix"
                  End If
                  If objemployee.JobTitle <> "" Then
                     .Parameters.Add(New OracleParameter("JobTitle", objemployee.JobTitle))
                     sqlcolumns = sqlcolumns & ",JobTitle"
                     sqlvalues = sqlvalues & ",:JobTitle"
                  End If
                  If objemployee.SupervisorRef_ListID <> "" Then
                     .Parameters.Add(New OracleParameter("SupervisorRef_ListID", objemployee.SupervisorRef_ListID))
                     sqlcolumns = sqlcolumns & ",SupervisorRef_ListID"
                     sqlvalues = sqlvalues & ",:SupervisorRef_ListID"
                  End If
                  If objemployee.SupervisorRef_FullName <> "" Then
                     .Parameters.Add(New OracleParameter("SupervisorRef_FullName", objemployee.SupervisorRef_FullName))
                     sqlcolumns = sqlcolumns & ",SupervisorRef_FullName"
                     sqlvalues = sqlvalues & ",:SupervisorRef_FullName"
                  End If
                  If objemployee.Department <> "" Then
                     .Parameters.Add(New OracleParameter("Department", objemployee.Department))
                     sqlcolumns = sqlcolumns & ",Department"
                     sqlvalues = sqlvalues & ",:Department"
                  End If
                  If objemployee.Description <> "" Then
                     .Parameters.Add(New OracleParameter("Description", objemployee.Description))
                     sqlcolumns = sqlcolumns & ",Description"
                     sqlvalues = sqlvalues & ",:Description"
                  End If
                  If objemployee.TargetBonus <> "" Then
                     ' Converted with the invariant culture, as in the UPDATE branch.
                     .Parameters.Add(New OracleParameter("TargetBonus", Convert.ToDecimal(objemployee.TargetBonus, Globalization.CultureInfo.InvariantCulture)))
                     sqlcolumns = sqlcolumns & ",TargetBonus"
                     sqlvalues = sqlvalues & ",:TargetBonus"
                  End If
                  If objemployee.EmployeeAddress_Addr1 <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeAddress_Addr1", objemployee.EmployeeAddress_Addr1))
                     sqlcolumns = sqlcolumns & ",EmployeeAddress_Addr1"
                     sqlvalues = sqlvalues & ",:EmployeeAddress_Addr1"
                  End If
                  If objemployee.EmployeeAddress_Addr2 <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeAddress_Addr2", objemployee.EmployeeAddress_Addr2))
                     sqlcolumns = sqlcolumns & ",EmployeeAddress_Addr2"
                     sqlvalues = sqlvalues & ",:EmployeeAddress_Addr2"
                  End If
                  If objemployee.EmployeeAddress_City <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeAddress_City", objemployee.EmployeeAddress_City))
                     sqlcolumns = sqlcolumns & ",EmployeeAddress_City"
                     sqlvalues = sqlvalues & ",:EmployeeAddress_City"
                  End If
                  If objemployee.EmployeeAddress_State <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeAddress_State", objemployee.EmployeeAddress_State))
                     sqlcolumns = sqlcolumns & ",EmployeeAddress_State"
                     sqlvalues = sqlvalues & ",:EmployeeAddress_State"
                  End If
                  If objemployee.EmployeeAddress_PostalCode <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeAddress_PostalCode", objemployee.EmployeeAddress_PostalCode))
                     sqlcolumns = sqlcolumns & ",EmployeeAddress_PostalCode"
                     sqlvalues = sqlvalues & ",:EmployeeAddress_PostalCode"
                  End If
                  If objemployee.EmployeeAddress_Country <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeAddress_Country", objemployee.EmployeeAddress_Country))
                     sqlcolumns = sqlcolumns & ",EmployeeAddress_Country"
                     sqlvalues = sqlvalues & ",:EmployeeAddress_Country"
                  End If
                  If objemployee.PrintAs <> "" Then
                     .Parameters.Add(New OracleParameter("PrintAs", objemployee.PrintAs))
                     sqlcolumns = sqlcolumns & ",PrintAs"
                     sqlvalues = sqlvalues & ",:PrintAs"
                  End If
                  If objemployee.Phone <> "" Then
                     .Parameters.Add(New OracleParameter("Phone", objemployee.Phone))
                     sqlcolumns = sqlcolumns & ",Phone"
                     sqlvalues = sqlvalues & ",:Phone"
                  End If
                  If objemployee.Mobile <> "" Then
                     .Parameters.Add(New OracleParameter("Mobile", objemployee.Mobile))
                     sqlcolumns = sqlcolumns & ",Mobile"
                     sqlvalues = sqlvalues & ",:Mobile"
                  End If
                  If objemployee.Pager <> "" Then
                     .Parameters.Add(New OracleParameter("Pager", objemployee.Pager))
                     sqlcolumns = sqlcolumns & ",Pager"
                     sqlvalues = sqlvalues & ",:Pager"
                  End If
                  If objemployee.PagerPIN <> "" Then
                     .Parameters.Add(New OracleParameter("PagerPIN", objemployee.PagerPIN))
                     sqlcolumns = sqlcolumns & ",PagerPIN"
                     sqlvalues = sqlvalues & ",:PagerPIN"
                  End If
                  If objemployee.AltPhone <> "" Then
                     .Parameters.Add(New OracleParameter("AltPhone", objemployee.AltPhone))
                     sqlcolumns = sqlcolumns & ",AltPhone"
                     sqlvalues = sqlvalues & ",:AltPhone"
                  End If
                  If objemployee.Fax <> "" Then
                     .Parameters.Add(New OracleParameter("Fax", objemployee.Fax))
                     sqlcolumns = sqlcolumns & ",Fax"
                     sqlvalues = sqlvalues & ",:Fax"
                  End If
                  ' As on update, only ':SSN' enters the SQL text. The value travels as a
                  ' parameter and is not written to the log.
                  If objemployee.SSN <> "" Then
                     .Parameters.Add(New OracleParameter("SSN", objemployee.SSN))
                     sqlcolumns = sqlcolumns & ",SSN"
                     sqlvalues = sqlvalues & ",:SSN"
                  End If
                  If objemployee.Email <> "" Then
                     .Parameters.Add(New OracleParameter("Email", objemployee.Email))
                     sqlcolumns = sqlcolumns & ",Email"
                     sqlvalues = sqlvalues & ",:Email"
                  End If
                  If objemployee.EmployeeType <> "" Then
                     .Parameters.Add(New OracleParameter("EmployeeType", objemployee.EmployeeType))
                     sqlcolumns = sqlcolumns & ",EmployeeType"
                     sqlvalues = sqlvalues & ",:EmployeeType"
                  End If
                  If objemployee.Gender <> "" Then
                     .Parameters.Add(New OracleParameter("Gender", objemployee.Gender))
                     sqlcolumns = sqlcolumns & ",Gender"
                     sqlvalues = sqlvalues & ",:Gender"
                  End If
                  If objemployee.HiredDate <> "" Then
                     ' HiredDate and the other date fields on insert use the same current-culture
                     ' parse as the UPDATE path, so a given text maps to the same date on either
                     ' path on a given machine.
                     .Parameters.Add(New OracleParameter("HiredDate", Convert.ToDateTime(objemployee.HiredDate)))
                     sqlcolumns = sqlcolumns & ",HiredDate"
                     sqlvalues = sqlvalues & ",:HiredDate"
                  End If
                  If objemployee.ReleasedDate <> "" Then
                     .Parameters.Add(New OracleParameter("ReleasedDate", Convert.ToDateTime(objemployee.ReleasedDate)))
                     sqlcolumns = sqlcolumns & ",ReleasedDate"
                     sqlvalues = sqlvalues & ",:ReleasedDate"
                  End If
                  If objemployee.BirthDate <> "" Then
                     .Parameters.Add(New OracleParameter("BirthDate", Convert.ToDateTime(objemployee.BirthDate)))
                     sqlcolumns = sqlcolumns & ",BirthDate"
                     sqlvalues = sqlvalues & ",:BirthDate"
                  End If
                  If objemployee.AccountNumber <> "" Then
                     .Parameters.Add(New OracleParameter("AccountNumber", objemployee.AccountNumber))
                     sqlcolumns = sqlcolumns & ",AccountNumber"
                     sqlvalues = sqlvalues & ",:AccountNumber"
                  End If
                  If objemployee.Notes <> "" Then
                     ' The employee row's own Notes column. Note lines are stored separately by
                     ' the additionalnotesret pass.
                     .Parameters.Add(New OracleParameter("Notes", objemployee.Notes))
                     sqlcolumns = sqlcolumns & ",Notes"
                     sqlvalues = sqlvalues & ",:Notes"
                  End If
                  If objemployee.BillingRateRef_ListID <> "" Then
                     .Parameters.Add(New OracleParameter("BillingRateRef_ListID", objemployee.BillingRateRef_ListID))
                     sqlcolumns = sqlcolumns & ",BillingRateRef_ListID"
                     sqlvalues = sqlvalues & ",:BillingRateRef_ListID"
                  End If
                  If objemployee.BillingRateRef_FullName <> "" Then
                     .Parameters.Add(New OracleParameter("BillingRateRef_FullName", objemployee.BillingRateRef_FullName))
                     sqlcolumns = sqlcolumns & ",BillingRateRef_FullName"
                     sqlvalues = sqlvalues & ",:BillingRateRef_FullName"
                  End If
                  If objemployee.EmergContactPrimaryName <> "" Then
                     .Parameters.Add(New OracleParameter("EmergContactPrimaryName", objemployee.EmergContactPrimaryName))
                     sqlcolumns = sqlcolumns & ",EmergContactPrimaryName"
                     sqlvalues = sqlvalues & ",:EmergContactPrimaryName"
                  End If
                  If objemployee.EmergContactPrimaryValue <> "" Then
                     .Parameters.Add(New OracleParameter("EmergContactPrimaryValue", objemployee.EmergContactPrimaryValue))
                     sqlcolumns = sqlcolumns & ",EmergContactPrimaryValue"
                     sqlvalues = sqlvalues & ",:EmergContactPrimaryValue"
                  End If
                  If objemployee.EmergContactPrimaryRelation <> "" Then
                     .Parameters.Add(New OracleParameter("EmergContactPrimaryRelation", objemployee.EmergContactPrimaryRelation))
                     sqlcolumns = sqlcolumns & ",EmergContactPrimaryRelation"
                     sqlvalues = sqlvalues & ",:EmergContactPrimaryRelation"
                  End If
                  If objemployee.EmergContactSecondaryName <> "" Then
                     .Parameters.Add(New OracleParameter("EmergContactSecondaryName", objemployee.EmergContactSecondaryName))
                     sqlcolumns = sqlcolumns & ",EmergContactSecondaryName"
                     sqlvalues = sqlvalues & ",:EmergContactSecondaryName"
                  End If
                  If objemployee.EmergContactSecondaryValue <> "" Then
                     .Parameters.Add(New OracleParameter("EmergContactSecondaryValue", objemployee.EmergContactSecondaryValue))
                     sqlcolumns = sqlcolumns & ",EmergContactSecondaryValue"
                     sqlvalues = sqlvalues & ",:EmergContactSecondaryValue"
                  End If
                  If objemployee.EmergContactSecondaryRelation <> "" Then
                     .Parameters.Add(New OracleParameter("EmergContactSecondaryRelation", objemployee.EmergContactSecondaryRelation))
                     sqlcolumns = sqlcolumns & ",EmergContactSecondaryRelation"
                     sqlvalues = sqlvalues & ",:EmergContactSecondaryRelation"
                  End If
                  If objemployee.PartOrFullTime <> "" Then
                     .Parameters.Add(New OracleParameter("PartOrFullTime", objemployee.PartOrFullTime))
                     sqlcolumns = sqlcolumns & ",PartOrFullTime"
                     sqlvalues = sqlvalues & ",:PartOrFullTime"
                  End If
                  If objemployee.Exempt <> "" Then
                     .Parameters.Add(New OracleParameter("Exempt", objemployee.Exempt))
                     sqlcolumns = sqlcolumns & ",Exempt"
                     sqlvalues = sqlvalues & ",:Exempt"
                  End If
                  If objemployee.KeyEmployee <> "" Then
                     .Parameters.Add(New OracleParameter("KeyEmployee", objemployee.KeyEmployee))
                     sqlcolumns = sqlcolumns & ",KeyEmployee"
                     sqlvalues = sqlvalues & ",:KeyEmployee"
                  End If
                  If objemployee.OriginalHireDate <> "" Then
                     .Parameters.Add(New OracleParameter("OriginalHireDate", Convert.ToDateTime(objemployee.OriginalHireDate)))
                     sqlcolumns = sqlcolumns & ",OriginalHireDate"
                     sqlvalues = sqlvalues & ",:OriginalHireDate"
                  End If
                  If objemployee.AdjustedServiceDate <> "" Then
                     .Parameters.Add(New OracleParameter("AdjustedServiceDate", Convert.ToDateTime(objemployee.AdjustedServiceDate)))
                     sqlcolumns = sqlcolumns & ",AdjustedServiceDate"
                     sqlvalues = sqlvalues & ",:AdjustedServiceDate"
                  End If
                  If objemployee.USCitizen <> "" Then
                     .Parameters.Add(New OracleParameter("USCitizen", objemployee.USCitizen))
                     sqlcolumns = sqlcolumns & ",USCitizen"
                     sqlvalues = sqlvalues & ",:USCitizen"
                  End If
                  If objemployee.Ethnicity <> "" Then
                     .Parameters.Add(New OracleParameter("Ethnicity", objemployee.Ethnicity))
                     sqlcolumns = sqlcolumns & ",Ethnicity"
                     sqlvalues = sqlvalues & ",:Ethnicity"
                  End If
                  If objemployee.Disabled <> "" Then
                     .Parameters.Add(New OracleParameter("Disabled", objemployee.Disabled))
                     sqlcolumns = sqlcolumns & ",Disabled"
                     sqlvalues = sqlvalues & ",:Disabled"
                  End If
                  If objemployee.DisabilityDesc <> "" Then
                     .Parameters.Add(New OracleParameter("DisabilityDesc", objemployee.DisabilityDesc))
                     sqlcolumns = sqlcolumns & ",DisabilityDesc"
                     sqlvalues = sqlvalues & ",:DisabilityDesc"
                  End If
                  If objemployee.OnFile <> "" Then
                     .Parameters.Add(New OracleParameter("OnFile", objemployee.OnFile))
                     sqlcolumns = sqlcolumns & ",OnFile"
                     sqlvalues = sqlvalues & ",:OnFile"
                  End If
                  If objemployee.WorkAuthExpireDate <> "" Then
                     .Parameters.Add(New OracleParameter("WorkAuthExpireDate", Convert.ToDateTime(objemployee.WorkAuthExpireDate)))
                     sqlcolumns = sqlcolumns & ",WorkAuthExpireDate"
                     sqlvalues = sqlvalues & ",:WorkAuthExpireDate"
                  End If
                  If objemployee.USVeteran <> "" Then
                     .Parameters.Add(New OracleParameter("USVeteran", objemployee.USVeteran))
                     sqlcolumns = sqlcolumns & ",USVeteran"
                     sqlvalues = sqlvalues & ",:USVeteran"
                  End If
                  If objemployee.MilitaryStatus <> "" Then
                     .Parameters.Add(New OracleParameter("MilitaryStatus", objemployee.MilitaryStatus))
                     sqlcolumns = sqlcolumns & ",MilitaryStatus"
                     sqlvalues = sqlvalues & ",:MilitaryStatus"
                  End If
                  If objemployee.PayPeriod <> "" Then
                     .Parameters.Add(New OracleParameter("PayPeriod", objemployee.PayPeriod))
                     sqlcolumns = sqlcolumns & ",PayPeriod"
                     sqlvalues = sqlvalues & ",:PayPeriod"
                  End If
                  If objemployee.ClassRef_ListID <> "" Then
                     .Parameters.Add(New OracleParameter("ClassRef_ListID", objemployee.ClassRef_ListID))
                     sqlcolumns = sqlcolumns & ",ClassRef_ListID"
                     sqlvalues = sqlvalues & ",:ClassRef_ListID"
                  End If
                  If objemployee.ClassRef_FullName <> "" Then
                     .Parameters.Add(New OracleParameter("ClassRef_FullName", objemployee.ClassRef_FullName))
                     sqlcolumns = sqlcolumns & ",ClassRef_FullName"
                     sqlvalues = sqlvalues & ",:ClassRef_FullName"
                  End If
                  If objemployee.ClearEarnings <> "" Then
                     ' On insert, ClearEarnings is stored as received. The earnings child pass
                     ' still runs whenever gSupportSubTablesPopulate is set, whatever this value
                     ' holds.
                     .Parameters.Add(New OracleParameter("ClearEarnings", objemployee.ClearEarnings))
                     sqlcolumns = sqlcolumns & ",ClearEarnings"
                     sqlvalues = sqlvalues & ",:ClearEarnings"
                  End If
                  If objemployee.IsUsingTimeDataToCreatePaychecks <> "" Then
                     .Parameters.Add(New OracleParameter("IsUsingTimeDataToCreatePaychecks", objemployee.IsUsingTimeDataToCreatePaychecks))
                     sqlcolumns = sqlcolumns & ",IsUsingTimeDataToCreatePaychecks"
                     sqlvalues = sqlvalues & ",:IsUsingTimeDataToCreatePaychecks"
                  End If
                  If objemployee.UseTimeDataToCreatePaychecks <> "" Then
                     .Parameters.Add(New OracleParameter("UseTimeDataToCreatePaychecks", objemployee.UseTimeDataToCreatePaychecks))
                     sqlcolumns = sqlcolumns & ",UseTimeDataToCreatePaychecks"
                     sqlvalues = sqlvalues & ",:UseTimeDataToCreatePaychecks"
                  End If
                  If objemployee.SH_HoursAvailable <> "" Then
                     .Parameters.Add(New OracleParameter("SH_HoursAvailable", objemployee.SH_HoursAvailable))
                     sqlcolumns = sqlcolumns & ",SH_HoursAvailable"
                     sqlvalues = sqlvalues & ",:SH_HoursAvailable"
                  End If
                  If objemployee.SH_AccrualPeriod <> "" Then
                     .Parameters.Add(New OracleParameter("SH_AccrualPeriod", objemployee.SH_AccrualPeriod))
                     sqlcolumns = sqlcolumns & ",SH_AccrualPeriod"
                     sqlvalues = sqlvalues & ",:SH_AccrualPeriod"
                  End If
                  If objemployee.SH_HoursAccrued <> "" Then
                     .Parameters.Add(New OracleParameter("SH_HoursAccrued", objemployee.SH_HoursAccrued))
                     sqlcolumns = sqlcolumns & ",SH_HoursAccrued"
                     sqlvalues = sqlvalues & ",:SH_HoursAccrued"
                  End If
                  If objemployee.SH_MaximumHours <> "" Then
                     .Parameters.Add(New OracleParameter("SH_MaximumHours", objemployee.SH_MaximumHours))
                     sqlcolumns = sqlcolumns & ",SH_MaximumHours"
                     sqlvalues = sqlvalues & ",:SH_MaximumHours"
                  End If
                  If objemployee.SH_IsResettingHoursEachNewYear <> "" Then
                     .Parameters.Add(New OracleParameter("SH_IsResettingHoursEachNewYear", objemployee.SH_IsResettingHoursEachNewYear))
                     sqlcolumns = sqlcolumns & ",SH_IsResettingHoursEachNewYear"
                     sqlvalues = sqlvalues & ",:SH_IsResettingHoursEachNewYear"
                  End If
                  If objemployee.SH_HoursUsed <> "" Then
                     .Parameters.Add(New OracleParameter("SH_HoursUsed", objemployee.SH_HoursUsed))
                     sqlcolumns = sqlcolumns & ",SH_HoursUsed"
                     sqlvalues = sqlvalues & ",:SH_HoursUsed"
                  End If
                  If objemployee.SH_AccrualStartDate <> "" Then
                     .Parameters.Add(New OracleParameter("SH_AccrualStartDate", Convert.ToDateTime(objemployee.SH_AccrualStartDate)))
                     sqlcolumns = sqlcolumns & ",SH_AccrualStartDate"
                     sqlvalues = sqlvalues & ",:SH_AccrualStartDate"
                  End If
                  If objemployee.VH_HoursAvailable <> "" Then
                     .Parameters.Add(New OracleParameter("VH_HoursAvailable", objemployee.VH_HoursAvailable))
                     sqlcolumns = sqlcolumns & ",VH_HoursAvailable"
                     sqlvalues = sqlvalues & ",:VH_HoursAvailable"
                  End If
                  If objemployee.VH_AccrualPeriod <> "" Then
                     .Parameters.Add(New OracleParameter("VH_AccrualPeriod", objemployee.VH_AccrualPeriod))
                     sqlcolumns = sqlcolumns & ",VH_AccrualPeriod"
                     sqlvalues = sqlvalues & ",:VH_AccrualPeriod"
                  End If
                  If objemployee.VH_HoursAccrued <> "" Then
                     .Parameters.Add(New OracleParameter("VH_HoursAccrued", objemployee.VH_HoursAccrued))
                     sqlcolumns = sqlcolumns & ",VH_HoursAccrued"
                     sqlvalues = sqlvalues & ",:VH_HoursAccrued"
                  End If
                  If objemployee.VH_MaximumHours <> "" Then
                     .Parameters.Add(New OracleParameter("VH_MaximumHours", objemployee.VH_MaximumHours))
                     sqlcolumns = sqlcolumns & ",VH_MaximumHours"
                     sqlvalues = sqlvalues & ",:VH_MaximumHours"
                  End If
                  If objemployee.VH_IsResettingHoursEachNewYear <> "" Then
                     .Parameters.Add(New OracleParameter("VH_IsResettingHoursEachNewYear", objemployee.VH_IsResettingHoursEachNewYear))
                     sqlcolumns = sqlcolumns & ",VH_IsResettingHoursEachNewYear"
                     sqlvalues = sqlvalues & ",:VH_IsResettingHoursEachNewYear"
                  End If
                  If objemployee.VH_HoursUsed <> "" Then
                     .Parameters.Add(New OracleParameter("VH_HoursUsed", objemployee.VH_HoursUsed))
                     sqlcolumns = sqlcolumns & ",VH_HoursUsed"
                     sqlvalues = sqlvalues & ",:VH_HoursUsed"
                  End If
                  If objemployee.VH_AccrualStartDate <> "" Then
                     .Parameters.Add(New OracleParameter("VH_AccrualStartDate", Convert.ToDateTime(objemployee.VH_AccrualStartDate)))
                     sqlcolumns = sqlcolumns & ",VH_AccrualStartDate"
                     sqlvalues = sqlvalues & ",:VH_AccrualStartDate"
                  End If
                  If objemployee.CustomField1 <> "" Then
                     ' Custom fields that arrive empty are not named in the INSERT at all, so the
                     ' parameter count varies from one employee to the next with how many custom
                     ' fields are filled.
                     .Parameters.Add(New OracleParameter("CustomField1", objemployee.CustomField1))
                     sqlcolumns = sqlcolumns & ",CustomField1"
                     sqlvalues = sqlvalues & ",:CustomField1"
                  End If
                  If objemployee.CustomField2 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField2", objemployee.CustomField2))
                     sqlcolumns = sqlcolumns & ",CustomField2"
                     sqlvalues = sqlvalues & ",:CustomField2"
                  End If
                  If objemployee.CustomField3 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField3", objemployee.CustomField3))
                     sqlcolumns = sqlcolumns & ",CustomField3"
                     sqlvalues = sqlvalues & ",:CustomField3"
                  End If
                  If objemployee.CustomField4 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField4", objemployee.CustomField4))
                     sqlcolumns = sqlcolumns & ",CustomField4"
                     sqlvalues = sqlvalues & ",:CustomField4"
                  End If
                  If objemployee.CustomField5 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField5", objemployee.CustomField5))
                     sqlcolumns = sqlcolumns & ",CustomField5"
                     sqlvalues = sqlvalues & ",:CustomField5"
                  End If
                  If objemployee.CustomField6 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField6", objemployee.CustomField6))
                     sqlcolumns = sqlcolumns & ",CustomField6"
                     sqlvalues = sqlvalues & ",:CustomField6"
                  End If
                  If objemployee.CustomField7 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField7", objemployee.CustomField7))
                     sqlcolumns = sqlcolumns & ",CustomField7"
                     sqlvalues = sqlvalues & ",:CustomField7"
                  End If
                  If objemployee.CustomField8 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField8", objemployee.CustomField8))
                     sqlcolumns = sqlcolumns & ",CustomField8"
                     sqlvalues = sqlvalues & ",:CustomField8"
                  End If
                  If objemployee.CustomField9 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField9", objemployee.CustomField9))
                     sqlcolumns = sqlcolumns & ",CustomField9"
                     sqlvalues = sqlvalues & ",:CustomField9"
                  End If
                  If objemployee.CustomField10 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField10", objemployee.CustomField10))
                     sqlcolumns = sqlcolumns & ",CustomField10"
                     sqlvalues = sqlvalues & ",:CustomField10"
                  End If
                  If objemployee.CustomField11 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField11", objemployee.CustomField11))
                     sqlcolumns = sqlcolumns & ",CustomField11"
                     sqlvalues = sqlvalues & ",:CustomField11"
                  End If
                  If objemployee.CustomField12 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField12", objemployee.CustomField12))
                     sqlcolumns = sqlcolumns & ",CustomField12"
                     sqlvalues = sqlvalues & ",:CustomField12"
                  End If
                  If objemployee.CustomField13 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField13", objemployee.CustomField13))
                     sqlcolumns = sqlcolumns & ",CustomField13"
                     sqlvalues = sqlvalues & ",:CustomField13"
                  End If
                  If objemployee.CustomField14 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField14", objemployee.CustomField14))
                     sqlcolumns = sqlcolumns & ",CustomField14"
                     sqlvalues = sqlvalues & ",:CustomField14"
                  End If
                  If objemployee.CustomField15 <> "" Then
                     .Parameters.Add(New OracleParameter("CustomField15", objemployee.CustomField15))
                     sqlcolumns = sqlcolumns & ",CustomField15"
                     sqlvalues = sqlvalues & ",:CustomField15"
                  End If
                  ' LSData is never written on insert, while every update sets it to NULL.
                  If objemployee.UserData <> "" Then
                     ' UserData is the final optional column, so on insert it always comes after
                     ' every custom field, both in the column list and in the parameter order.
                     .Parameters.Add(New OracleParameter("UserData", objemployee.UserData))
                     sqlcolumns = sqlcolumns & ",UserData"
                     sqlvalues = sqlvalues & ",:UserData"
                  End If

                  ' With only ListID and Name filled, this gives "INSERT INTO employee (
                  ' ListID,Name ) VALUES ( :ListID,:Name )".
                  sqlquery = sqlquery & sqlcolumns & " ) VALUES ( " & sqlvalues & " )"

                  ' Uses the same connection as the existence check, with the same need for it to
                  ' be open beforehand.
                  .Connection = oConnOracle
                  .CommandType = CommandType.Text
                  .CommandText = sqlquery
               End With

               ' One statement per employee, with no batching. Each employee's insert succeeds or
               ' fails on its own.
               commandOracle.ExecuteNonQuery()
               ' Disposed only on success. On failure the Catch disposes the same command.
               commandOracle.Dispose()

               ' Counted only after the insert succeeds. A failure goes to the Catch instead.
               gRowsAdded = gRowsAdded + 1

            End If

         Catch ex As Exception
            ' Disposes the command that was live when the failure happened: the count command if
            ' ExecuteScalar threw, or the write command if building or running it threw.
            If commandOracle IsNot Nothing Then commandOracle.Dispose()
            ' The logged statement holds placeholders only, so field values such as SSN do not
            ' appear in the log. The ListID is written out in full.
            glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & objemployee.ListID & ". " & sqlquery & " " & ex.Message, gMyName, False)
            ' The error is recorded against TableNameQB, and the loop continues with the next
            ' employee.
            NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
         End Try
      Next

      ' The child passes run over the whole list after every employee row has been attempted. They
      ' include employees whose own row failed above.
      If gSupportSubTablesPopulate Then

         'Response
         For Each objemployee In _employeeList
            ' An employee with no additional contacts skips this block, so any contact rows
            ' already stored for it are only deleted, in the Else below.
            If objemployee.additionalContactList.Count > 0 Then
               ' Each employee's contacts are in their own Try, so a failure stops only that
               ' employee's remaining contacts.
               Try
                  'Check to see if the user requested we stop.
                  If (gCancel) Then
                     ' Unlike the main loop, this check runs only for employees that have
                     ' contacts. An employee with none reaches only the delete in the Else, so
                     ' cancellation is seen at the next employee that has contacts.
                     RaiseEvent CancelEvent()
                     ' Returning here also ends the notes and earnings passes. This employee's
                     ' stored contacts are left as they were, because the delete below has not run
                     ' yet.
                     Return
                  End If

                  ' The employee's existing contact rows are deleted before any insert, so a rerun
                  ' replaces them rather than adding duplicates. If a later insert fails, the
                  ' employee keeps only the contacts inserted before the failure.
                  DeleteChildRecordFromDB("additionalcontactret", objemployee.ListID)

                  ' Raised once for each employee that has contacts, so the same status text
                  ' repeats across employees.
                  RaiseEvent StatusEvent("Sending to database: " & "AdditionalContactRef")
                  ' The progress count restarts at 1 for each employee and runs up to that
                  ' employee's number of contacts.
                  Dim lineindex As Int64 = 0
                  ' linecount is fixed before the loop, so the total reported stays constant while
                  ' lineindex climbs.
                  Dim linecount As Int64 = objemployee.additionalContactList.Count

                  For Each lineitem In objemployee.additionalContactList
                     lineindex = lineindex + 1
                     ' Example: an employee with three contacts raises RecordEvent with (1,3),
                     ' (2,3) and (3,3). The next employee starts again at 1.
                     RaiseEvent RecordEvent(lineindex, linecount)
                     ' Cleared for every line so columns from one line never carry over into the
                     ' next line's INSERT.
                     sqlcolumns = ""
                     sqlvalues = ""

                     ' The table name is fixed. Only the column list varies, depending on which
                     ' fields the line has.
                     sqlquery = "INSERT INTO additionalcontactret ( "

                     ' Each line gets its own command, so the parameter collection starts fresh
                     ' and cannot hold the previous line's values.
                     commandOracle = New OracleCommand

                     With commandOracle
                        ' Parameters are added only for fields that pass their test, each matched
                        ' to the column and placeholder appended in the same If.
                        .Parameters.Clear()
                        ' ContactName is the first column and has no leading comma. Parameters are
                        ' added in the same order as their placeholders.
                        If lineitem.ContactName <> "" Then
                           .Parameters.Add(New OracleParameter("ContactName", lineitem.ContactName))
                           ' With both operands String, '+' concatenates just as '&' does in the
                           ' employee and earnings passes.
                           sqlcolumns = sqlcolumns + "ContactName"
                           sqlvalues = sqlvalues + ":ContactName"
                        End If
                        If lineitem.ContactValue <> "" Then
                           ' ContactValue is bound as the text received, with no conversion in
                           ' code.
                           .Parameters.Add(New OracleParameter("ContactValue", lineitem.ContactValue))
                           sqlcolumns = sqlcolumns + ",ContactValue"
                           sqlvalues = sqlvalues + ",:ContactValue"
                        End If
                        ' PARENT_IDKEY comes from the line itself. The delete above matches on the
                        ' employee's ListID.
                        If lineitem.PARENT_IDKEY <> "" Then
                           .Parameters.Add(New OracleParameter("PARENT_IDKEY", lineitem.PARENT_IDKEY))
                           sqlcolumns = sqlcolumns + ",PARENT_IDKEY"
                           sqlvalues = sqlvalues + ",:PARENT_IDKEY"
                        End If
                        ' -1 marks a line with no sequence number, and that column is then left
                        ' out. Any other value is sent as text.
                        If lineitem.SeqNum <> -1 Then
                           ' Example: SeqNum 2 goes out as the text '2'. Only -1 is treated as
                           ' missing.
                           .Parameters.Add(New OracleParameter("SeqNum", lineitem.SeqNum.ToString))
                           sqlcolumns = sqlcolumns + ",SeqNum"
                           sqlvalues = sqlvalues + ",:SeqNum"
                        End If

                        ' With every field set, this gives "INSERT INTO additionalcontactret (
                        ' ContactName,ContactValue,PARENT_IDKEY,SeqNum ) VALUES (
                        ' :ContactName,:ContactValue,:PARENT_IDKEY,:SeqNum )".
                        sqlquery = sqlquery + sqlcolumns + " ) VALUES ( " + sqlvalues + " )"

                        ' The contact INSERT runs on the same connection as the employee rows and
                        ' needs the same open state.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlquery
                     End With

                     ' Each line is its own statement. Lines before a failure stay inserted, and
                     ' lines after it are not attempted for this employee.
                     commandOracle.ExecuteNonQuery()
                     ' Disposed per line. The next iteration assigns a new command to
                     ' commandOracle.
                     commandOracle.Dispose()
                  Next
               Catch ex As Exception
                  ' Disposes the command of the failing line. Lines already executed for this
                  ' employee keep their rows.
                  If commandOracle IsNot Nothing Then commandOracle.Dispose()
                  ' The logged statement is the contact INSERT that was being built when the
                  ' failure happened.
                  glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & objemployee.ListID & ". " & sqlquery & " " & ex.Message, gMyName, False)
                  ' The error is recorded under TableNameQB with the same caption as an
                  ' employee-row failure. The entry does not name the contact table; only the log
                  ' line's SQL text shows it.
                  NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
               End Try
            Else
               ' Runs for every employee without contacts, including those whose own row failed in
               ' the first loop. This delete is outside any Try in this method, so if it throws,
               ' the exception leaves OraclePopulate and the remaining employees and passes are
               ' not processed.
               DeleteChildRecordFromDB("additionalcontactret", objemployee.ListID)
            End If
         Next

         'Response
         For Each objemployee In _employeeList
            ' An employee with no additional notes skips this block, so its stored note rows are
            ' only deleted.
            If objemployee.AdditionalNotesRetList.Count > 0 Then
               ' One Try per employee. A failure in any note stops that employee's remaining
               ' notes, and the loop goes on to the next employee.
               Try
                  'Check to see if the user requested we stop.
                  If (gCancel) Then
                     ' Returning here also skips the earnings pass. The contact rows already
                     ' replaced stay written.
                     RaiseEvent CancelEvent()
                     ' The employee's notes have not been deleted at this point, so a cancel here
                     ' leaves its stored notes intact.
                     Return
                  End If

                  ' The delete runs before the first note insert, so a failure part-way through
                  ' leaves only the notes inserted before it.
                  DeleteChildRecordFromDB("additionalnotesret", objemployee.ListID)

                  ' Raised once for each employee that has notes, before its first note is sent.
                  RaiseEvent StatusEvent("Sending to database: " & "AdditionalNotesRet")
                  ' Progress restarts for each employee, counting that employee's notes.
                  Dim lineindex As Int64 = 0
                  ' Fixed before the loop, so every RecordEvent for this employee reports the same
                  ' total.
                  Dim linecount As Int64 = objemployee.AdditionalNotesRetList.Count

                  For Each lineitem In objemployee.AdditionalNotesRetList
                     lineindex = lineindex + 1
                     ' Example: two notes raise RecordEvent with (1,2) and then (2,2).
                     RaiseEvent RecordEvent(lineindex, linecount)
                     sqlcolumns = ""
                     ' Reset for each note, as in the contact pass, so the INSERT names only this
                     ' note's fields.
                     sqlvalues = ""

                     ' Each note becomes its own INSERT into additionalnotesret. No UPDATE is ever
                     ' used for notes, because the old rows were deleted above.
                     sqlquery = "INSERT INTO additionalnotesret ( "

                     ' A new command per note, so its parameters start empty.
                     commandOracle = New OracleCommand

                     With commandOracle
                        ' Parameters follow the same order as the placeholders built in the If
                        ' blocks below.
                        .Parameters.Clear()
                        ' NoteID is the first column and has no leading comma. Parameters follow
                        ' the same order as their placeholders.
                        If lineitem.NoteID <> "" Then
                           ' NoteID is bound as the text received, with no conversion.
                           .Parameters.Add(New OracleParameter("NoteID", lineitem.NoteID))
                           sqlcolumns = sqlcolumns + "NoteID"
                           sqlvalues = sqlvalues + ":NoteID"
                        End If
                        If lineitem.DateNote <> "" Then
                           ' Parsed with the current culture. Unreadable text throws and ends this
                           ' employee's notes, after its old notes have already been deleted.
                           .Parameters.Add(New OracleParameter("DateNote", Convert.ToDateTime(lineitem.DateNote)))
                           sqlcolumns = sqlcolumns + ",DateNote"
                           sqlvalues = sqlvalues + ",:DateNote"
                        End If
                        If lineitem.Notes <> "" Then
                           ' The note's own text, separate from the employee row's Notes column.
                           .Parameters.Add(New OracleParameter("Notes", lineitem.Notes))
                           sqlcolumns = sqlcolumns + ",Notes"
                           sqlvalues = sqlvalues + ",:Notes"
                        End If
                        If lineitem.PARENT_IDKEY <> "" Then
                           ' PARENT_IDKEY is taken from the note line, while the delete above
                           ' matches on the employee's ListID.
                           .Parameters.Add(New OracleParameter("PARENT_IDKEY", lineitem.PARENT_IDKEY))
                           sqlcolumns = sqlcolumns + ",PARENT_IDKEY"
                           sqlvalues = sqlvalues + ",:PARENT_IDKEY"
                        End If
                        ' -1 marks a note with no sequence number, which leaves the column out.
                        ' Any other value is sent as text.
                        If lineitem.SeqNum <> -1 Then
                           ' Sent as text, as in the contact pass. Only -1 leaves the column out.
                           .Parameters.Add(New OracleParameter("SeqNum", lineitem.SeqNum.ToString))
                           sqlcolumns = sqlcolumns + ",SeqNum"
                           sqlvalues = sqlvalues + ",:SeqNum"
                        End If

                        ' With NoteID and Notes only, this gives "INSERT INTO additionalnotesret (
                        ' NoteID,Notes ) VALUES ( :NoteID,:Notes )".
                        sqlquery = sqlquery + sqlcolumns + " ) VALUES ( " + sqlvalues + " )"

                        ' Same connection as the other statements, so it must still be open.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlquery
                     End With

                     ' Each note is its own statement, so notes before a failure stay written.
                     commandOracle.ExecuteNonQuery()
                     commandOracle.Dispose()
                  Next
               Catch ex As Exception
                  ' Disposes the command of the note that failed. Earlier notes remain stored.
                  If commandOracle IsNot Nothing Then commandOracle.Dispose()
                  ' The failure is logged with the employee's ListID and the note INSERT being
                  ' built, and the next employee is processed.
                  glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & objemployee.ListID & ". " & sqlquery & " " & ex.Message, gMyName, False)
                  ' Recorded under TableNameQB, the same as an employee-row failure.
                  NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
               End Try
            Else
               ' Runs for employees with no notes, including those whose employee row failed. Like
               ' the other child deletes in an Else, it is outside the Try, so an exception from
               ' it ends the method.
               DeleteChildRecordFromDB("additionalnotesret", objemployee.ListID)
            End If
         Next

         'Response
         For Each objemployee In _employeeList
            ' An employee with no earnings lines skips this block, so its stored earnings rows are
            ' only deleted.
            If objemployee.earningsList.Count > 0 Then
               ' One Try per employee, so a failing earnings line ends only that employee's
               ' remaining lines.
               Try
                  'Check to see if the user requested we stop.
                  If (gCancel) Then
                     ' Checked only for employees with earnings lines. An employee without any
                     ' goes straight to the delete in the Else.
                     RaiseEvent CancelEvent()
                     ' The earnings pass is the last step, so returning here skips only the
                     ' employees not yet reached. Earlier employees' earnings are already
                     ' replaced.
                     Return
                  End If

                  ' The employee's stored earnings are deleted before the new lines go in. A
                  ' failing line leaves only the lines inserted before it.
                  DeleteChildRecordFromDB("earningsret", objemployee.ListID)

                  ' Raised once for each employee that has earnings lines.
                  RaiseEvent StatusEvent("Sending to database: " & "Earnings")
                  ' Progress restarts for each employee, counting that employee's earnings lines.
                  Dim lineindex As Int64 = 0
                  ' Fixed before the loop, so the total reported stays the same for every line of
                  ' this employee.
                  Dim linecount As Int64 = objemployee.earningsList.Count

                  For Each lineitem In objemployee.earningsList
                     lineindex = lineindex + 1
                     ' Example: three earnings lines report (1,3), (2,3) and (3,3).
                     RaiseEvent RecordEvent(lineindex, linecount)
                     sqlcolumns = ""
                     ' Reset per line, so the INSERT names only this line's fields.
                     sqlvalues = ""

                     ' Each earnings line becomes its own INSERT. The employee's old lines were
                     ' deleted above.
                     sqlquery = "INSERT INTO earningsret ( "

                     ' A new command per line, so its parameter collection starts empty.
                     commandOracle = New OracleCommand

                     With commandOracle
                        ' Parameters are added in the same order as the placeholders built below.
                        .Parameters.Clear()
                        ' PayrollItemWageRef_ListID is the first column and has no leading comma.
                        ' Parameters are added in placeholder order.
                        If lineitem.PayrollItemWageRef_ListID <> "" Then
                           ' The wage item ListID is bound as text, with no conversion in code.
                           .Parameters.Add(New OracleParameter("PayrollItemWageRef_ListID", lineitem.PayrollItemWageRef_ListID))
                           sqlcolumns = sqlcolumns & "PayrollItemWageRef_ListID"
                           sqlvalues = sqlvalues & ":PayrollItemWageRef_ListID"
                        End If
                        If lineitem.PayrollItemWageRef_FullName <> "" Then
                           ' The FullName is written independently of the ListID, so either can
                           ' appear without the other.
                           .Parameters.Add(New OracleParameter("PayrollItemWageRef_FullName", lineitem.PayrollItemWageRef_FullName))
                           sqlcolumns = sqlcolumns & ",PayrollItemWageRef_FullName"
                           sqlvalues = sqlvalues & ",:PayrollItemWageRef_FullName"
                        End If
                        If lineitem.Rate <> "" Then
                           ' Rate and RatePercent are parsed with the invariant culture. A value
                           ' that cannot be read throws and ends this employee's earnings lines.
                           .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(lineitem.Rate, Globalization.CultureInfo.InvariantCulture)))
                           ' Example: Rate text '18.25' is bound as the decimal 18.25 whatever
                           ' decimal separator the machine's culture uses.
                           sqlcolumns = sqlcolumns & ",Rate"
                           sqlvalues = sqlvalues & ",:Rate"
                        End If
                        If lineitem.RatePercent <> "" Then
                           ' Example: RatePercent text '5.5' is bound as the decimal 5.5, parsed
                           ' the same way as Rate.
                           .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(lineitem.RatePercent, Globalization.CultureInfo.InvariantCulture)))
                           sqlcolumns = sqlcolumns & ",RatePercent"
                           sqlvalues = sqlvalues & ",:RatePercent"
                        End If
                        If lineitem.PARENT_IDKEY <> "" Then
                           ' PARENT_IDKEY comes from the earnings line, while the delete above
                           ' matched on the employee's ListID.
                           .Parameters.Add(New OracleParameter("PARENT_IDKEY", lineitem.PARENT_IDKEY))
                           sqlcolumns = sqlcolumns & ",PARENT_IDKEY"
                           sqlvalues = sqlvalues & ",:PARENT_IDKEY"
                        End If
                        ' -1 marks a line with no sequence number, which leaves the column out.
                        ' Any other value is sent as text.
                        If lineitem.SeqNum <> -1 Then
                           ' Sent as text, as in the other child passes. Only -1 leaves the column
                           ' out.
                           .Parameters.Add(New OracleParameter("SeqNum", lineitem.SeqNum.ToString))
                           sqlcolumns = sqlcolumns & ",SeqNum"
                           sqlvalues = sqlvalues & ",:SeqNum"
                        End If

                        ' With a wage ListID, a Rate and a SeqNum, this gives "INSERT INTO
                        ' earningsret ( PayrollItemWageRef_ListID,Rate,SeqNum ) VALUES (
                        ' :PayrollItemWageRef_ListID,:Rate,:SeqNum )".
                        sqlcolumns = sqlcolumns.TrimStart(","c)
                        ' Both lists are trimmed so they stay aligned. With no wage ListID,
                        ' ',Rate,:SeqNum'-style lists such as ',Rate' and ',:Rate' become 'Rate'
                        ' and ':Rate'. A list that already starts with a column name is unchanged.
                        sqlvalues = sqlvalues.TrimStart(","c)
                        ' The column list and the values list are joined into a single INSERT with
                        ' the same shape as in the other passes.
                        sqlquery = sqlquery & sqlcolumns & " ) VALUES ( " & sqlvalues & " )"

                        ' Same connection as the employee rows, so it must still be open here.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlquery
                     End With

                     ' Each line is its own statement, so lines before a failure stay written and
                     ' later lines are not attempted for this employee.
                     commandOracle.ExecuteNonQuery()
                     ' Disposed per line. The next iteration replaces commandOracle with a new
                     ' command.
                     commandOracle.Dispose()

                  Next
               Catch ex As Exception
                  ' Disposes the command of the failing earnings line. Lines already inserted for
                  ' this employee remain.
                  If commandOracle IsNot Nothing Then commandOracle.Dispose()
                  ' The failure is logged with the employee's ListID and the earnings INSERT being
                  ' built, and the next employee is processed.
                  glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & objemployee.ListID & ". " & sqlquery & " " & ex.Message, gMyName, False)
                  ' Recorded under TableNameQB, like every other failure in this method.
                  NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
               End Try
            Else
               ' Runs for employees without earnings lines, including those whose employee row
               ' failed. It sits outside the Try, so an exception from it leaves the method.
               DeleteChildRecordFromDB("earningsret", objemployee.ListID)
            End If
         Next
      End If
   End Sub

End Class
