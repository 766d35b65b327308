''' <summary>
''' Holds one payroll wage item as plain strings, fills it from a database row, checks that it has
''' what an add request needs, and writes its add-request XML into the shared gXmlBuilder. An empty
''' string means "no value" throughout, so SetDataFromDB turns database nulls into "" and the
''' builder skips empty fields. The usual order is SetDataFromDB, then CheckBeforeSend_AddRq, then
''' BuildXml_AddRq only when the check returns "". Each method catches its own errors, logs them
''' under gIDKEYUpdating and returns or leaves state rather than rethrowing.
''' </summary>
Public Class PayrollItemWage

    'ItemPayrollItemWageRet
    Public ListID As String
    Public TimeCreated As String
    Public TimeModified As String
    Public EditSequence As String
    Public Name As String
    Public IsActive As String
    Public WageType As String
    Public ExpenseAccountRef_ListID As String
    Public ExpenseAccountRef_FullName As String
    Public UserData As String
    '-------------------------
    'Operation to perform when saving the record
    Public Operation As String
    '----------------------------------------------------

    Sub New()
        ' Every field starts as "" so that the emptiness tests in the check and build methods
        ' treat unset fields as absent.
        ListID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        Name = ""
        IsActive = ""
        WageType = ""
        ExpenseAccountRef_ListID = ""
        ExpenseAccountRef_FullName = ""
        UserData = ""
        Operation = ""
    End Sub

    ''' <summary>
    ''' Reads each column by name through late binding on dr. A missing column or a failed
    ''' conversion jumps to the Catch, leaving the fields read so far set and the rest at their
    ''' previous values.
    ''' </summary>
    Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = CStr(dr("ListID"))
            End If
            ' Set right after ListID so that any error logged later, in this method or in the
            ' other two, names this record. It is a shared global, so it always reflects the last
            ' record loaded.
            gIDKEYUpdating = ListID

            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = CStr(dr("TimeCreated"))
            End If

            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = CStr(dr("TimeModified"))
            End If

            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = CStr(dr("EditSequence"))
            End If

            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = CStr(dr("Name"))
            End If

            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = CStr(dr("IsActive"))
            End If

            If IsDBNull(dr("WageType")) Then
                WageType = ""
            Else
                WageType = CStr(dr("WageType"))
            End If

            If IsDBNull(dr("ExpenseAccountRef_ListID")) Then
                ExpenseAccountRef_ListID = ""
            Else
                ExpenseAccountRef_ListID = CStr(dr("ExpenseAccountRef_ListID"))
            End If

            If IsDBNull(dr("ExpenseAccountRef_FullName")) Then
                ExpenseAccountRef_FullName = ""
            Else
                ExpenseAccountRef_FullName = CStr(dr("ExpenseAccountRef_FullName"))
            End If

            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = CStr(dr("UserData"))
            End If

            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Unlike the other fields, Operation is lowercased, so "ADD" is stored as "add".
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            ' The error is logged and recorded through NewError but not rethrown, so the caller
            ' carries on with a partly filled object.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. PayrollItemWage: " & gIDKEYUpdating, gMyName, False)
            NewError("PayrollItemWage", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Messages are appended with no separator. With both Name and WageType empty, the result is
    ''' the two sentences run together.
    ''' </summary>
    Function CheckBeforeSend_AddRq() As String
        'This function is used to check if the parameters needed to
        'add the PayrollItemWage into QB are present.
        '
        'If the parameters are not present, the PayrollItemWage may not be sent
        'to Quickbooks.
        'If the function returns "", then there is no errors
        Try
            Dim Temp As String = ""

            If Name = "" Then Temp += "To add a PayrollItemWage record, you need to enter a name."
            If WageType = "" Then Temp += "To add a PayrollItemWage record, you need to enter a WageType. WageType may have one of the following values: Bonus, Commission, HourlyOvertime, HourlyRegular, HourlySick, HourlyVacation, SalaryRegular, SalarySick, SalaryVacation"

            ' Either reference field alone satisfies this check; only both being empty fails.
            If ExpenseAccountRef_ListID = "" And ExpenseAccountRef_FullName = "" Then Temp += "To add a PayrollItemWage, you need to enter an ExpenseAccountRef ListID or FullName."

            CheckBeforeSend_AddRq = Temp

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. PayrollItemWage: " & gIDKEYUpdating, gMyName, False)
            NewError("PayrollItemWage", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text ensures the caller sees a non-empty result and treats
            ' the record as not ready.
            CheckBeforeSend_AddRq = ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Writes only the child elements, in the order Name, IsActive, WageType, ExpenseAccountRef.
    ''' Opening and closing the enclosing request aggregate is left to the caller, because
    ''' gXmlBuilder is shared.
    ''' </summary>
    Function BuildXml_AddRq() As String
        'This function takes the values contained in the object and
        'build an AddRq xml string that may be used to send to Quickbooks
        '
        'If the function returns "", then there is no errors
        Try
            With gXmlBuilder

                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If WageType <> "" Then .CreateElement("WageType", WageType)

                If ExpenseAccountRef_ListID <> "" Or ExpenseAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("ExpenseAccountRef")
                    If ExpenseAccountRef_ListID <> "" Then .CreateElement("ListID", ExpenseAccountRef_ListID)
                    ' ListID takes precedence. If both are set, for example ListID "80000001" and
                    ' FullName "Wages", only ListID is written.
                    If ExpenseAccountRef_FullName <> "" And ExpenseAccountRef_ListID = "" Then .CreateElement("FullName", ExpenseAccountRef_FullName)
                    .EndAggregate("ExpenseAccountRef")
                End If

            End With
            ' An empty return signals success; any other value is an error message.
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. PayrollItemWage: " & gIDKEYUpdating, gMyName, False)
            NewError("PayrollItemWage", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
