Imports SDKQBConnection.Enumerations

Public Class ReportFilter

    ''' <summary>
    ''' Dates are held as plain strings that start empty. Nothing here checks their format or that
    ''' the from date precedes the to date.
    ''' </summary>
    Public FromReportDate As String = ""
    Public ToReportDate As String = ""

    Public ReportDateMacro As qbReportDateMacro = qbReportDateMacro.All

    'Account Filters
    Public AccountTypeFilter As qbAccountTypeFilter = qbAccountTypeFilter.qbNone
    ''' <summary>
    ''' Every list in this class is created per instance and starts empty, so separate filters never
    ''' share selections. Add to a list rather than testing it for Nothing.
    ''' </summary>
    Public AccountListIDList As New List(Of String)
    Public AccountFullNameList As New List(Of String)

    'Sets AccountListIDWithChildren if Called by GetReport Methods, Leave blank when creating filter.  Method will evaluate filter type and add to report query
    'Use example: user chooses Checking Account in GUI filter, for GUI filter we need the full name, but if we wanted to run a report balance sheet for Paypal and all of its sub accounts,
    'we need to use the list ID with children.  Make sense?
    Public AccountListIDWithChildren As String

    'Sets AccountFullNameWithChildren if Called by GetReport Methods, Leave blank when creating filter.  Method will evaluate filter type and add to report query
    'Use example: user chooses Checking Account in GUI filter, for GUI filter we need the full name, but if we wanted to run a report balance sheet for Paypal and all of its sub accounts,
    'we need to use the list ID with children.  Make sense?
    Public AccountFullNameWithChildren As String

    'Entity Filters
    Public EntityTypeFilter As qbEntityTypeFilter = qbEntityTypeFilter.qbNone
    'Customer: Filters for multiple selections, provide list of customer ListIDs or full names 
    'Employee: Filters for a single selection, provide complete list of all employees, specified by full name or list ID
    'Other Name: Filters for multiple selections, provide list of other names by complete name or list ID
    'Vendor: Filters for multiple selections, provide vendor's name or list ID attribute
    Public EntityListIDList As New List(Of String)
    'Customer: Filters for multiple selections, provide list of customer ListIDs or full names 
    'Employee: Filters for a single selection, provide complete list of all employees, specified by full name or list ID
    'Other Name: Filters for multiple selections, provide list of other names by complete name or list ID
    'Vendor: Filters for multiple selections, provide vendor's name or list ID attribute
    Public EntityFullNameList As New List(Of String)

    'Sets EntityListIDWithChildren with EntitylistID and any Jobs associated with it
    Public EntityListIDWithChildren As String

    'Sets EntityFullNameWithChildren with EntityFullName and any jobs associated with it
    Public EntityFullNameWithChildren As String

    ''' <summary>
    ''' Items default to qbAll, while the account and entity type filters default to qbNone.
    ''' </summary>
    Public ItemTypeFilter As qbItemTypeFilter = qbItemTypeFilter.All
    Public ItemListIDList As New List(Of String)
    Public ItemFullNameList As New List(Of String)

    'Sets ItemListIDWithChildren if Called by GetReport Methods, Leave blank when creating filter.  Method will evaluate filter type and add to report query
    Public ItemListIDWithChildren As String

    'Sets ItemFullNameWithChildren if Called by GetReport Methods, Leave blank when creating filter.  Method will evaluate filter type and add to report query
    Public ItemFullNameWithChildren As String

    'Class Filters
    Public ClassListIDList As New List(Of String)
    Public ClassFullNameList As New List(Of String)

    'Sets ClassListIDWithChildren if Called by GetReport Methods, Leave blank when creating filter.  Method will evaluate filter type and add to report query
    Public ClassListIDWithChildren As String

    'Sets ClassFullNameWithChildren if Called by GetReport Methods, Leave blank when creating filter.  Method will evaluate filter type and add to report query
    Public ClassFullNameWithChildren As String

    ''' <summary>
    ''' Starts empty. Each entry is one transaction type, and adding the same type twice is not
    ''' prevented.
    ''' </summary>
    Public TxnTypeFilterList As New List(Of qbTxnTypeFilter)

    Public FromReportModifiedDate As String = ""
    Public ToReportModifiedDate As String = ""
    ''' <summary>
    ''' This field has no initializer, and neither do the budget and summarize fields below. Each
    ''' takes its enum's zero value, unlike ReportDateMacro, which is set to qbAll explicitly.
    ''' </summary>
    Public ReportModifiedDateRangeMacro As qbReportDateMacro
    ''' <summary>
    ''' Zero unless the caller sets a year.
    ''' </summary>
    Public FiscalYear As Integer = 0
    Public BudgetCriterion As qbBudgetCriterion
    Public SummarizeBudgetColumnsBy As qbSummarizeBudgetColumnsBy
    Public SummarizeBudgetRowsBy As qbSummarizeBudgetRowsBy

    Public ReportDetailLevelFilter As qbReportDetailLevelFilter = qbReportDetailLevelFilter.qbAllDetail
    Public ReportPostingStatusFilter As qbReportPostingStatusFilter = qbReportPostingStatusFilter.qbNoPostingCriterion
    Public IncludeColumn As New List(Of qbIncludeColumn)

    Public IncludeAccounts As qbIncludeAccounts = qbIncludeAccounts.qbNone
    Public IncludeSubcolumns As Boolean

    Public ReportAsOf As qbReportAsOf = qbReportAsOf.qbCalendarYear
    ''' <summary>
    ''' Rows and columns share one enum type, so a value swapped between them still compiles.
    ''' </summary>
    Public SummarizeRowsBy As qbSummarizeColumnsRowsBy
    Public SummarizeColumnsBy As qbSummarizeColumnsRowsBy
    Public ReturnRows As qbReturnColumnsRows = qbReturnColumnsRows.qbAll
    Public ReturnColumns As qbReturnColumnsRows = qbReturnColumnsRows.qbAll
    Public ReportBasis As qbReportBasis = qbReportBasis.qbAccrual
    Public ReportCalendar As qbReportCalendar = qbReportCalendar.qbUndefined

End Class
