' Queues, sends and deletes QuickBooks employee records for the Employees class. The methods share
' module-level state such as gConnected, gCancel, gResponse, gStatusCode and gResponseQBError
' instead of passing results back. AddToEmployeeList builds an Employee from string arguments and
' appends it to employeeList, while UpdateQuickBooks works only on the employees passed to it. For
' each employee, UpdateQuickBooks resets the shared response state and picks AddSetRecords,
' UpdateRecords or DeleteListRecordFromQB from its Operation. It then reads the status those calls
' leave behind and parses the response into Employee objects. Failures go into errorList through
' NewError or out through ErrorEvent; none are thrown to the caller.
Imports Enumerations
Imports System.IO
Imports System.Data.SqlClient

Partial Public Class Employees
    ''' <summary>
    ''' Table name passed to the request builders and the delete and query helpers, and written into
    ''' each error record, so it must match the table name those helpers expect.
    ''' </summary>
    Public Const TableNameQB As String = "Employee"
#Region "Methods available to the user on this table"
    ''' <summary>
    ''' Deletes a Employee from QuickBooks.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function DeleteEmployeeFromQuickBooksByListID(ByVal ListID As String, Optional ByRef errorMsg As String = "") As Boolean
        ' Returns True only when the delete produced no local error, no QuickBooks error and
        ' status code "0". Every failure sets errorMsg and raises ErrorEvent with the same text,
        ' prefixed for this table.
        Try


            ' Checked before anything is built, so nothing is sent when there is no connection.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Employee table: Error: No QuickBooks connection was found")
                Return False
            End If

            ' gError is shared, so a value left from an earlier call would otherwise look like a
            ' failure of this delete.
            gError = "" 'Reset error first
            Call DeleteListRecordFromQB(ListID, TableNameQB)
            ' Local errors are checked before QuickBooks errors, so when both are set only gError
            ' is reported.
            If gError <> "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
            If gResponseQBError <> "" Then
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            ' By this point gError is empty, so the failure message below carries only the status
            ' message.
            If gStatusCode = "0" Then
                RaiseEvent StatusEvent("Record deleted.ListID: " & ListID)
                Return True
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Employee table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
        Catch ex As Exception
            ' Exceptions from the delete helper are caught here and turned into a False result, so
            ' callers only need to check the return value.
            errorMsg = "Employee table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Employee table. ErrorExceptionMessage: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Add an employee to the List of employees to add or update in QuickBooks. 
    ''' To send the list to QuickBooks, call the method UpdateQuickBooks
    ''' </summary>
    ''' <remarks></remarks>
    Public Function AddToEmployeeList(Optional ByVal _ListID As String = "",
    Optional ByVal _TimeCreated As String = "",
    Optional ByVal _TimeModified As String = "",
    Optional ByVal _EditSequence As String = "",
    Optional ByVal _Name As String = "",
    Optional ByVal _IsActive As String = "",
    Optional ByVal _Salutation As String = "",
    Optional ByVal _FirstName As String = "",
    Optional ByVal _MiddleName As String = "",
    Optional ByVal _LastName As String = "",
    Optional ByVal _Suffix As String = "",
    Optional ByVal _JobTitle As String = "",
    Optional ByVal _SupervisorRef_ListID As String = "",
    Optional ByVal _SupervisorRef_FullName As String = "",
    Optional ByVal _TargetBonus As String = "",
    Optional ByVal _Department As String = "",
    Optional ByVal _Description As String = "",
    Optional ByVal _EmployeeAddress_Addr1 As String = "",
    Optional ByVal _EmployeeAddress_Addr2 As String = "",
    Optional ByVal _EmployeeAddress_City As String = "",
    Optional ByVal _EmployeeAddress_State As String = "",
    Optional ByVal _EmployeeAddress_PostalCode As String = "",
    Optional ByVal _EmployeeAddress_Country As String = "",
    Optional ByVal _PrintAs As String = "",
    Optional ByVal _Phone As String = "",
    Optional ByVal _Mobile As String = "",
    Optional ByVal _Pager As String = "",
    Optional ByVal _PagerPIN As String = "",
    Optional ByVal _AltPhone As String = "",
    Optional ByVal _Fax As String = "",
    Optional ByVal _SSN As String = "",
    Optional ByVal _Email As String = "",
    Optional ByVal _EmergContactPrimaryName As String = "",
    Optional ByVal _EmergContactPrimaryValue As String = "",
    Optional ByVal _EmergContactPrimaryRelation As String = "",
    Optional ByVal _EmergContactSecondaryName As String = "",
    Optional ByVal _EmergContactSecondaryValue As String = "",
    Optional ByVal _EmergContactSecondaryRelation As String = "",
    Optional ByVal _EmployeeType As String = "",
    Optional ByVal _Gender As String = "",
    Optional ByVal _HiredDate As String = "",
    Optional ByVal _ReleasedDate As String = "",
    Optional ByVal _BirthDate As String = "",
    Optional ByVal _AccountNumber As String = "",
    Optional ByVal _Notes As String = "",
    Optional ByVal _BillingRateRef_ListID As String = "",
    Optional ByVal _BillingRateRef_FullName As String = "",
    Optional ByVal _PartOrFullTime As String = "",
    Optional ByVal _Exempt As String = "",
    Optional ByVal _KeyEmployee As String = "",
    Optional ByVal _OriginalHireDate As String = "",
    Optional ByVal _AdjustedServiceDate As String = "",
    Optional ByVal _USCitizen As String = "",
    Optional ByVal _Ethnicity As String = "",
    Optional ByVal _Disabled As String = "",
    Optional ByVal _DisabilityDesc As String = "",
    Optional ByVal _OnFile As String = "",
    Optional ByVal _WorkAuthExpireDate As String = "",
    Optional ByVal _USVeteran As String = "",
    Optional ByVal _MilitaryStatus As String = "",
    Optional ByVal _PayPeriod As String = "",
    Optional ByVal _ClassRef_ListID As String = "",
    Optional ByVal _ClassRef_FullName As String = "",
    Optional ByVal _ClearEarnings As String = "",
    Optional ByVal _IsUsingTimeDataToCreatePaychecks As String = "",
    Optional ByVal _UseTimeDataToCreatePaychecks As String = "",
    Optional ByVal _SH_HoursAvailable As String = "",
    Optional ByVal _SH_AccrualPeriod As String = "",
    Optional ByVal _SH_HoursAccrued As String = "",
    Optional ByVal _SH_MaximumHours As String = "",
    Optional ByVal _SH_IsResettingHoursEachNewYear As String = "",
    Optional ByVal _SH_HoursUsed As String = "",
    Optional ByVal _SH_AccrualStartDate As String = "",
    Optional ByVal _VH_HoursAvailable As String = "",
    Optional ByVal _VH_AccrualPeriod As String = "",
    Optional ByVal _VH_HoursAccrued As String = "",
    Optional ByVal _VH_MaximumHours As String = "",
    Optional ByVal _VH_IsResettingHoursEachNewYear As String = "",
    Optional ByVal _VH_HoursUsed As String = "",
    Optional ByVal _VH_AccrualStartDate As String = "",
    Optional ByVal _CustomField1 As String = "",
    Optional ByVal _CustomField2 As String = "",
    Optional ByVal _CustomField3 As String = "",
    Optional ByVal _CustomField4 As String = "",
    Optional ByVal _CustomField5 As String = "",
    Optional ByVal _CustomField6 As String = "",
    Optional ByVal _CustomField7 As String = "",
    Optional ByVal _CustomField8 As String = "",
    Optional ByVal _CustomField9 As String = "",
    Optional ByVal _CustomField10 As String = "",
    Optional ByVal _CustomField11 As String = "",
    Optional ByVal _CustomField12 As String = "",
    Optional ByVal _CustomField13 As String = "",
    Optional ByVal _CustomField14 As String = "",
    Optional ByVal _CustomField15 As String = "",
    Optional ByVal _ExternalGUID As String = "",
    Optional ByVal _UserData As String = "",
    Optional ByVal _Operation As String = "",
     Optional ByRef errorMsg As String = "") As Employee
        ' Every parameter defaults to an empty string, so callers name only the fields they need.
        ' For example, _Name:="Pat" with _Operation:="add" leaves every other field empty.
        ' Failures here are reported through ErrorEvent only.
        Try
            ' Fields are copied one to one with no validation; CheckBeforeSend_AddRq or
            ' CheckBeforeSend_ModRq checks them later, when UpdateQuickBooks sends the record.
            Dim tempEmployee As New Employee
            With tempEmployee
                .ListID = _ListID
                .TimeCreated = _TimeCreated
                .TimeModified = _TimeModified
                .EditSequence = _EditSequence
                .Name = _Name
                .IsActive = _IsActive
                .Salutation = _Salutation
                .FirstName = _FirstName
                .MiddleName = _MiddleName
                .LastName = _LastName
                .Suffix = _Suffix
                .JobTitle = _JobTitle
                .SupervisorRef_ListID = _SupervisorRef_ListID
                .SupervisorRef_FullName = _SupervisorRef_FullName
                .TargetBonus = _TargetBonus
                .Department = _Department
                .Description = _Description
                .EmployeeAddress_Addr1 = _EmployeeAddress_Addr1
                .EmployeeAddress_Addr2 = _EmployeeAddress_Addr2
                .EmployeeAddress_City = _EmployeeAddress_City
                .EmployeeAddress_State = _EmployeeAddress_State
                .EmployeeAddress_PostalCode = _EmployeeAddress_PostalCode
                .EmployeeAddress_Country = _EmployeeAddress_Country
                .PrintAs = _PrintAs
                .Phone = _Phone
                .Mobile = _Mobile
                .Pager = _Pager
                .PagerPIN = _PagerPIN
                .AltPhone = _AltPhone
                .Fax = _Fax
                .SSN = _SSN
                .Email = _Email
                .EmergContactPrimaryName = _EmergContactPrimaryName
                .EmergContactPrimaryValue = _EmergContactPrimaryValue
                .EmergContactPrimaryRelation = _EmergContactPrimaryRelation
                .EmergContactSecondaryName = _EmergContactSecondaryName
                .EmergContactSecondaryValue = _EmergContactSecondaryValue
                .EmergContactSecondaryRelation = _EmergContactSecondaryRelation
                .EmployeeType = _EmployeeType
                .Gender = _Gender
                .HiredDate = _HiredDate
                .ReleasedDate = _ReleasedDate
                .BirthDate = _BirthDate
                .AccountNumber = _AccountNumber
                .Notes = _Notes
                .BillingRateRef_ListID = _BillingRateRef_ListID
                .BillingRateRef_FullName = _BillingRateRef_FullName
                .PartOrFullTime = _PartOrFullTime
                .Exempt = _Exempt
                .KeyEmployee = _KeyEmployee
                .OriginalHireDate = _OriginalHireDate
                .AdjustedServiceDate = _AdjustedServiceDate
                .USCitizen = _USCitizen
                .Ethnicity = _Ethnicity
                .Disabled = _Disabled
                .DisabilityDesc = _DisabilityDesc
                .OnFile = _OnFile
                .WorkAuthExpireDate = _WorkAuthExpireDate
                .USVeteran = _USVeteran
                .MilitaryStatus = _MilitaryStatus
                .PayPeriod = _PayPeriod
                .ClassRef_ListID = _ClassRef_ListID
                .ClassRef_FullName = _ClassRef_FullName
                .ClearEarnings = _ClearEarnings
                .IsUsingTimeDataToCreatePaychecks = _IsUsingTimeDataToCreatePaychecks
                .UseTimeDataToCreatePaychecks = _UseTimeDataToCreatePaychecks
                .SH_HoursAvailable = _SH_HoursAvailable
                .SH_AccrualPeriod = _SH_AccrualPeriod
                .SH_HoursAccrued = _SH_HoursAccrued
                .SH_MaximumHours = _SH_MaximumHours
                .SH_IsResettingHoursEachNewYear = _SH_IsResettingHoursEachNewYear
                .SH_HoursUsed = _SH_HoursUsed
                .SH_AccrualStartDate = _SH_AccrualStartDate
                .VH_HoursAvailable = _VH_HoursAvailable
                .VH_AccrualPeriod = _VH_AccrualPeriod
                .VH_HoursAccrued = _VH_HoursAccrued
                .VH_MaximumHours = _VH_MaximumHours
                .VH_IsResettingHoursEachNewYear = _VH_IsResettingHoursEachNewYear
                .VH_HoursUsed = _VH_HoursUsed
                .VH_AccrualStartDate = _VH_AccrualStartDate
                .CustomField1 = _CustomField1
                .CustomField2 = _CustomField2
                .CustomField3 = _CustomField3
                .CustomField4 = _CustomField4
                .CustomField5 = _CustomField5
                .CustomField6 = _CustomField6
                .CustomField7 = _CustomField7
                .CustomField8 = _CustomField8
                .CustomField9 = _CustomField9
                .CustomField10 = _CustomField10
                .CustomField11 = _CustomField11
                .CustomField12 = _CustomField12
                .CustomField13 = _CustomField13
                .CustomField14 = _CustomField14
                .CustomField15 = _CustomField15
                .ExternalGUID = _ExternalGUID
                .UserData = _UserData
                ' Operation decides later, in UpdateQuickBooks, whether the record is added,
                ' updated or deleted. It is compared case-insensitively against "add", "update"
                ' and "delete".
                .Operation = _Operation
            End With
            ' The employee is added to the shared employeeList before it is returned.
            ' UpdateQuickBooks does not read this list, so callers must pass it in themselves.
            employeeList.Add(tempEmployee)
            Return tempEmployee
        Catch ex As Exception
            RaiseEvent ErrorEvent("Employee table. ErrorExceptionMessage: " & ex.Message)
            ' On failure the caller gets a new empty Employee that was not added to employeeList.
            Return New Employee
        End Try
    End Function
    ''' <summary>
    ''' Sends a single employee or a List of employees to update in QuickBooks. 
    ''' Does NOT use the List of employees you have populated with the AddToEmployeeList method.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function UpdateQuickBooks(ByVal _Employee As Employee, Optional _EmployeeList As List(Of Employee) = Nothing) As List(Of Employee)
        ' Collects the records parsed from successful add and update responses; this is what the
        ' method returns.
        Dim tempList As List(Of Employee)
        ' Request ID for each request. It goes up by one per employee on every path, so the nth
        ' employee processed uses ID n. For example, two listed employees plus _Employee use IDs
        ' 1, 2 and 3.
        Dim reference As Integer
        Try
            If gConnected = False Then
                RaiseEvent ErrorEvent("Employee table: Error: No QuickBooks connection was found")
                Return New List(Of Employee)
            End If

            ' Cancellation is checked once here and again before each employee.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Employee)
            End If
            tempList = New List(Of Employee)
            reference = 1 'This is to set the requestID for Qbxml file

            Dim ListOfEmployee As New List(Of Employee)
            If IsNothing(_EmployeeList) = False Then
                ' This copies the caller's list, so adding _Employee below does not change the
                ' caller's list. The single employee is processed after the listed ones.
                ListOfEmployee = New List(Of Employee)(_EmployeeList)
            End If
            If IsNothing(_Employee) = False Then
                ' The single employee goes last, so with both arguments supplied its request ID is
                ' the list count plus one.
                ListOfEmployee.Add(_Employee)
            End If
            For Each employee In ListOfEmployee
                Try
                    ' The response globals are cleared per employee, so a status or response from
                    ' the previous employee cannot be mistaken for this one's result.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    ' UserData is saved here and copied onto the record parsed from the response,
                    ' because that record is built from the QuickBooks reply and does not carry
                    ' the caller's value.
                    gUserData = employee.UserData
                    Dim tempEmployeeList As New List(Of Employee)
                    ' A cancel midway returns an empty list, although earlier employees in this
                    ' call may already have been sent to QuickBooks.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return New List(Of Employee)
                    End If
                    ' Operation is compared case-insensitively. A delete is not checked for
                    ' success and its record is not added to the returned list. Any operation
                    ' other than add, update or delete sends nothing. gResponse then stays empty,
                    ' and the check below skips the employee.
                    If LCase(employee.Operation) = "delete" Then
                        DeleteListRecordFromQB(employee.ListID, TableNameQB)
                        reference += 1
                        Continue For
                    End If
                    If LCase(employee.Operation) = "add" Then
                        AddSetRecords(employee, reference)
                    End If
                    If LCase(employee.Operation) = "update" Then
                        UpdateRecords(employee, reference)
                    End If
                    ' The employee is skipped when there is no response, a QuickBooks error, or a
                    ' non-zero status. An empty response with no QuickBooks error is not logged
                    ' here. That covers an unrecognised operation, or a record that AddSetRecords
                    ' or UpdateRecords already logged after a failed pre-send check.
                    If gResponse = "" _
                    Or gResponseQBError <> "" _
                    Or gStatusCode <> "0" Then
                        If gResponse <> "" Or gResponseQBError <> "" Then NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, employee.ListID, errorList)
                        reference += 1
                        Continue For
                    End If
                    ' The add and update flags tell WalkEmployeeQueryRs which kind of response it
                    ' is parsing.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        WalkEmployeeQueryRs(tempEmployeeList, gResponse, LCase(employee.Operation) = "add", LCase(employee.Operation) = "update")
                        ' If the record parsed from the response has no entries, First throws; the
                        ' inner Catch logs that under the employee's ListID and moves on.
                        If UpdateCustomFields(employee, tempEmployeeList.First) = True Then
                            ' When UpdateCustomFields returns True, the record is fetched again by
                            ' its ListID, so the returned entry reflects QuickBooks after the
                            ' custom field change rather than the earlier add or update response.
                            SendRequestToQB_ListID(TableNameQB, qbTableName.Employee, tempEmployeeList.First.ListID)
                            If gResponse = "" _
                            Or gResponseQBError <> "" _
                            Or gStatusCode <> "0" Then
                                ' Here the error is logged under the ListID from the QuickBooks
                                ' response, which for an add differs from the caller's empty or
                                ' placeholder ListID.
                                NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, tempEmployeeList.First.ListID, errorList)
                                reference += 1
                                Continue For
                            End If
                            If gStatusSeverity <> "Error" And gResponse <> "" Then
                                ' The list is cleared before re-parsing so First returns the newly
                                ' queried record, not the one from the add or update response.
                                ' Both flags are False because this is a query response.
                                tempEmployeeList.Clear() : WalkEmployeeQueryRs(tempEmployeeList, gResponse, False, False)
                            End If
                        End If
                        tempEmployeeList.First.UserData = gUserData
                        tempList.Add(tempEmployeeList.First)
                    End If
                    reference += 1
                Catch ex As Exception
                    ' An exception for one employee is logged with its ListID and does not stop
                    ' the loop, so the other employees are still sent.
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, employee.ListID, errorList)
                    reference += 1
                End Try
            Next
            Return tempList
        Catch ex As Exception
            ' An exception outside the per-employee Try discards results collected so far and is
            ' logged with an empty ListID.
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("Employee table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Employee)
        End Try
    End Function
#End Region
#Region "Local Subroutines and Functions"
    ''' <summary>
    ''' Sends one add request. It reports only through shared state: gResponse and the gStatus
    ''' values on success, gResponseQBError when building the XML fails, and errorList when
    ''' validation fails.
    ''' </summary>
    Private Sub AddSetRecords(ByVal _tempEmployee As Employee, _requestID As Integer)
        Try
            Dim errorMsg As String = ""
            ' Validation runs before any XML is built. If it fails, nothing is sent and gResponse
            ' stays empty, so UpdateQuickBooks skips this employee without logging a second error.
            errorMsg = _tempEmployee.CheckBeforeSend_AddRq
            If errorMsg = "" Then

                ' Header, body and footer must be built in this order on gXmlBuilder before
                ' NewSendRequest, which sends the assembled request.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                Dim errorMessage As String = _tempEmployee.BuildXml_AddRq

                If errorMessage <> "" Then
                    ' A build error is stored in gResponseQBError, and the method leaves before
                    ' the footer is added or anything is sent. UpdateQuickBooks then logs it
                    ' through NewError.
                    gResponseQBError = errorMessage
                    Exit Sub
                End If

                Call BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                ' Fills gStatusCode, gStatusSeverity and gStatusMessage from the add response.
                ' UpdateQuickBooks checks these afterwards.
                Call GetAttributesFromAddRs(TableNameQB)
                ' Copies the shared status into this object's own properties so it stays available
                ' after the next request overwrites the globals.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "AddRecords", errorMsg, _tempEmployee.ListID, errorList)
            End If
        Catch ex As Exception
            ' Exceptions are logged and not rethrown, so UpdateQuickBooks sees only whatever
            ' shared state was set before the failure.
            NewError(TableNameQB, "AddRecords", ex.Message, _tempEmployee.ListID, errorList)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as AddSetRecords but for modify requests, plus a retry that rebuilds the request
    ''' whenever the status code is "3200".
    ''' </summary>
    Private Sub UpdateRecords(ByVal _tempEmployee As Employee, _requestID As Integer)
        Try
            Dim errorMsg As String = ""
            errorMsg = _tempEmployee.CheckBeforeSend_ModRq
            If errorMsg = "" Then
' The retry jumps back here, so the header is rebuilt with the same request ID and the body uses
' the refreshed EditSequence.
RetryRecordUpdate:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                Dim errorMessage As String = _tempEmployee.BuildXml_ModRq

                If errorMessage <> "" Then
                    gResponseQBError = errorMessage
                    Exit Sub
                End If

                Call BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                Call GetAttributesFromModRs(TableNameQB)

                If gStatusCode = "3200" Then ' EditSequenceError, so request the record again and try to update with the proper Edit sequence
                    Dim tempListOfRecord As New List(Of Employee)
                    ' The response is parsed with the update flag set, and the first record's
                    ' EditSequence replaces the one on _tempEmployee. An empty parse result makes
                    ' First throw, which the Catch below logs.
                    WalkEmployeeQueryRs(tempListOfRecord, gResponse, False, True)
                    _tempEmployee.EditSequence = tempListOfRecord.First.EditSequence
                    ' The loop continues for as long as QuickBooks keeps returning "3200".
                    GoTo RetryRecordUpdate
                End If
                ' The status is copied only after a non-"3200" response, so these properties
                ' describe the final attempt.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                ' A failed pre-send check is logged here and nothing is sent, so gResponse stays
                ' empty and UpdateQuickBooks skips the employee.
                NewError(TableNameQB, "UpdateRecords", errorMsg, _tempEmployee.ListID, errorList)
            End If
        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempEmployee.ListID, errorList)
        End Try
    End Sub
#End Region

End Class
