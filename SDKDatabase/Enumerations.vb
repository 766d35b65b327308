Namespace Global.Enumerations

    ''' <summary>
    ''' One value per table (and per special request kind) that the handlers pass to the SDKCore
    ''' request routines; QBTables keys its catalogue on these values. Some classes use the number
    ''' itself (ItemPayment 10, CustomerType 16, OtherName 21, UnitOfMeasureSet 66, Transaction 69,
    ''' ItemSites 71), so the numbers must not move.
    ''' </summary>
    Public Enum qbTableName
        ''' <summary>
        ''' QBTables gives this value to every child and system table, so
        ''' GetTableByTableNameEnumValue(UnknownType) returns the first of them in catalogue order,
        ''' which is additionalcontactret, not any particular one.
        ''' </summary>
        UnknownType = 0
        Account = 1
        ARRefundCreditCard = 2
        Bill = 3
        BillingRates = 4
        BillPaymentCheck = 5
        BillPaymentCreditCard = 6
        qb_BuildAssembly = 7
        Charge = 8
        Check = 9
        ItemPayment = 10
        Class_ = 11
        Company = 12
        CreditCardCharge = 13
        CreditCardCredit = 14
        CreditMemo = 15
        CustomerType = 16
        Currency = 17
        Customer = 18
        CustomerMsg = 19
        DataExtDef = 20
        OtherName = 21
        Deposit = 22
        Employee = 23
        Estimate = 24
        InventorySite = 25
        Invoice = 26
        Item = 27
        ItemFixedAsset = 28
        ItemReceipt = 29
        ItemSalesTax = 30
        ItemSalesTaxGroup = 31
        ItemSubtotal = 32
        qbJobType = 33
        PaymentMethod = 34
        PayrollItemNonWage = 35
        PayrollItemWage = 36
        qbPriceLevel = 37
        PurchaseOrder = 38
        ReceivePayment = 39
        ReceivePaymentToDeposit = 40
        SalesOrder = 41
        SalesReceipt = 42
        SalesRep = 43
        SalesTaxCode = 44
        qbSalesTaxPaymentCheck = 45
        ShipMethod = 46
        TemplateQuery = 47
        qbTerms = 48
        TimeTracking = 49
        ToDo = 50
        Transfer = 51
        TransferInventory = 52
        Vehicle = 53
        VehicleMileages = 54
        Vendor = 55
        VendorCredit = 56
        VendorType = 57
        ''' <summary>
        ''' No QBTables entry carries Budget, JobTypeAdd, the five ...LineAdd values, qbBadDebt,
        ''' qbCheckingSavings, qbCreditCard, qbList, qbListDel or qbUnit, so
        ''' GetTableByTableNameEnumValue returns Nothing for each of them.
        ''' </summary>
        Budget = 58
        JobTypeAdd = 59
        EstimateLineAdd = 60
        InvoiceLineAdd = 61
        ItemReceiptLineAdd = 62
        SalesOrderLineAdd = 63
        SalesReceiptLineAdd = 64
        qbBadDebt = 65
        UnitOfMeasureSet = 66
        qbCheckingSavings = 67
        qbCreditCard = 68
        Transaction = 69
        qbList = 70
        ItemSites = 71
        qbListDel = 72
        qbUnit = 73
    End Enum

    ''' <summary>
    ''' The lookup tables of QBEnumerations, one per enum below; each member is named as its enum.
    ''' Callers pass some by number (qbDateMacro 0, qbPaidStatus 39), so the numbers must not move.
    ''' </summary>
    Public Enum EnumType
        ''' <summary>
        ''' NewQBEnum finds each table by looking up the type "Enumerations." plus this member's
        ''' name. Every member here must therefore match an enum in this namespace exactly; after a
        ''' rename the lookup yields Nothing and building that table throws on first use.
        ''' </summary>
        qbDateMacro = 0
        qbAccountType = 1
        qbAccountTypeFilter = 2
        qbActiveStatus = 3
        qbBudgetCriterion = 4
        qbEntityTypeFilter = 5
        qbIncludeAccounts = 6
        qbIncludeColumn = 7
        qbItemTypeFilter = 8
        qbMatchCriterion = 9
        qbOperator = 10
        qbReportAsOf = 11
        qbReportBasis = 12
        qbReportCalendar = 13
        qbReportColType = 14
        qbReportDateMacro = 15
        qbReportDetailLevelFilter = 16
        qbReportName = 17
        qbReportPostingStatusFilter = 18
        qbReportType = 19
        qbReturnColumnsRows = 20
        qbRowCategory = 21
        qbRowType = 22
        qbSummarizeBudgetColumnsBy = 23
        qbSummarizeBudgetRowsBy = 24
        qbSummarizeColumnsRowsBy = 25
        qbTransactionPaidStatus = 26
        qbTxnTypeFilter = 27
        DaysOfTheWeek = 28
        ''' <summary>
        ''' Codes 29 to 38 hold no member. QBEnumerations keys its cache on the enum value itself,
        ''' so the gap changes nothing in lookups.
        ''' </summary>
        qbPaidStatus = 39
    End Enum

    ''' <summary>All (1) sends no PaidStatus element.</summary>
    Public Enum qbPaidStatus
        ''' <summary>
        ''' This enum starts at 1, so the 0 that GetEnumCodeByXmlTag returns for an unmatched tag is
        ''' not a member of it. The tags are the member names, e.g. "NotPaidOnly" for 3.
        ''' </summary>
        All = 1
        PaidOnly = 2
        NotPaidOnly = 3
    End Enum

    ''' <summary>The not-set value (0) sends no TransactionPaidStatusFilter.</summary>
    Public Enum qbTransactionPaidStatus
        ''' <summary>
        ''' By the prefix rule in NewQBEnum this member's tag is its name without "qb". The other
        ''' three keep their names, e.g. "Open" for 2.
        ''' </summary>
        qbTransactionPaidStatuseNotSet = 0
        All = 1
        Open = 2
        Closed = 3
    End Enum

    ''' <summary>The ActiveStatus filter of list queries; All is sent as it stands.</summary>
    Public Enum qbActiveStatus
        ''' <summary>
        ''' Zero is All here, so an unmatched tag passed to GetEnumCodeByXmlTag reads back as All.
        ''' </summary>
        All = 0
        ActiveOnly = 1
        InactiveOnly = 2
    End Enum

    ''' <summary>None (0) sends no balance filter.</summary>
    Public Enum qbOperator
        ''' <summary>
        ''' The tags are the member names ("GreaterThanEqual" for 5), and an unmatched tag maps back
        ''' to 0, which is None.
        ''' </summary>
        None = 0
        LessThan = 1
        LessThanEqual = 2
        Equal = 3
        GreaterThan = 4
        GreaterThanEqual = 5
        StartWith = 6
    End Enum

    Public Enum qbMatchCriterion
        ''' <summary>
        ''' Zero is StartsWith, so an unmatched tag given to GetEnumCodeByXmlTag comes back as
        ''' StartsWith.
        ''' </summary>
        StartsWith = 0
        Contains = 1
        EndsWith = 2
    End Enum

    ''' <summary>
    ''' NoDateFilter (0) sends the From/To dates instead of a macro; qbDateMacroAll (1) is the task
    ''' default and adds no date filter to a populate, and is sent as "All" where a macro is required.
    ''' </summary>
    Public Enum qbDateMacro
        NoDateFilter = 0
        qbDateMacroAll = 1
        ''' <summary>
        ''' From here the members take no explicit value and count on from qbDateMacroAll: Today 2,
        ''' ThisWeek 3, Yesterday 15, NextFiscalYear 34. Inserting a member therefore shifts every
        ''' later code.
        ''' </summary>
        Today
        ThisWeek
        ThisWeekToDate
        ThisMonth
        ThisMonthToDate
        ThisCalendarQuarter
        ThisCalendarQuarterToDate
        ThisFiscalQuarter
        ThisFiscalQuarterToDate
        ThisCalendarYear
        ThisCalendarYearToDate
        ThisFiscalYear
        ThisFiscalYearToDate
        Yesterday
        LastWeek
        LastWeekToDate
        LastMonth
        LastMonthToDate
        LastCalendarQuarter
        LastCalendarQuarterToDate
        LastFiscalQuarter
        LastFiscalQuarterToDate
        LastCalendarYear
        LastCalendarYearToDate
        LastFiscalYear
        LastFiscalYearToDate
        NextWeek
        NextFourWeeks
        NextMonth
        NextCalendarQuarter
        NextCalendarYear
        NextFiscalQuarter
        NextFiscalYear
    End Enum

    ''' <summary>
    ''' Numbered from 0 by position, AccountsPayable 0 to OtherIncome 15. The names carry no "qb"
    ''' prefix, so each tag is the name as it stands, and an unmatched tag reads as AccountsPayable.
    ''' </summary>
    Public Enum qbAccountType
        AccountsPayable
        AccountsReceivable
        Bank
        CostOfGoodsSold
        CreditCard
        Equity
        Expense
        FixedAsset
        Income
        LongTermLiability
        NonPosting
        OtherAsset
        OtherCurrentAsset
        OtherCurrentLiability
        OtherExpense
        OtherIncome
    End Enum

    ''' <summary>Column types of the SDK tables; SDKCore turns each into a database column type.</summary>
    Public Enum qbColumnsDataType
        ''' <summary>
        ''' QBTables only uses the eight types its letter map names (IDTYPE, STRTYPE, DateTimeType,
        ''' DATETYPE, Amount, PERCENTTYPE, INTTYPE and Boolean). The members number on from 1 by
        ''' position, e.g. STRTYPE 1 and IDTYPE 4.
        ''' </summary>
        None = 0
        STRTYPE
        STR255TYPE
        STR1023TYPE
        IDTYPE
        Identifier
        GuidType
        DATETYPE
        DateTimeType
        INTTYPE
        LONGTYPE
        FLOATTYPE
        PERCENTTYPE
        Amount
        ''' <summary>
        ''' The brackets only escape the keyword; the member's name, as ToString and Enum.GetNames
        ''' give it, is Boolean.
        ''' </summary>
        [Boolean]
        EnumString
    End Enum

    ''' <summary>
    ''' EnumType has no member for this enum, so QBEnumerations cannot build a tag table for it.
    ''' Values run from TruncateTo_Year 0 to TruncateTo_Minute 4.
    ''' </summary>
    Public Enum DateTruncate
        TruncateTo_Year
        TruncateTo_Month
        TruncateTo_Day
        TruncateTo_Hour
        TruncateTo_Minute
    End Enum

#Region "Tasks"
    ''' <summary>
    ''' Numbered by position (Populate 0, RefreshFromQB 1, UpdateQB 2). Like DateTruncate, it has no
    ''' EnumType member.
    ''' </summary>
    Public Enum TaskOperation
        Populate
        RefreshFromQB
        UpdateQB
    End Enum

    ''' <summary>NoRecurringSchedule (0) runs the task once; Tasks.Save writes the schedule only when nonzero.</summary>
    Public Enum RunTaskEvery
        NoRecurringSchedule = 0
        RunDaily = 1
        RepeatEvery = 2
        RepeatInMinutes = 3
    End Enum

    Public Enum BeginTheTask
        AllOpeningPartialPagesOnly = 0
    End Enum

    ''' <summary>Numbered as System.DayOfWeek; each description is the name DayOfWeek.ToString gives.</summary>
    Public Enum DaysOfTheWeek
        Sunday = 0
        Monday = 1
        Tuesday = 2
        Wednesday = 3
        Thursday = 4
        Friday = 5
        Saturday = 6
    End Enum
#End Region

#Region "Reports"
    ''' <summary>
    ''' Numbered by position, AccountantAndTaxes 0 to VendorsAndPayables 11. EnumType has no member
    ''' for it, so it gets no QBEnum.
    ''' </summary>
    Public Enum qbReportByGroup
        AccountantAndTaxes
        Banking
        BudgetsAndForecasts
        CompanyAndFinancial
        CustomersAndReceivables
        CustomReports
        Inventory
        JobsTimeAndMileage
        PayrollAndEmployees
        Purchases
        Sales
        VendorsAndPayables
    End Enum

    ''' <summary>The report query; its XML tag prefixes the request ("...QueryRq") and the response.</summary>
    Public Enum qbReportType
        ''' <summary>
        ''' The first ten members take their tags from QBEnumerations.xmlTagOf; for example,
        ''' AGED_RECEIVABLE_OR_PAYABLE gives AgingReport. MEMORIZED_REPORT and the four after it
        ''' have no entry there and no "qb" prefix, so their tags are their names as they stand.
        ''' </summary>
        AGED_RECEIVABLE_OR_PAYABLE
        BUDGET_OVERVIEW
        CUSTOM_DETAIL
        CUSTOM_SUMMARY
        GENERAL_DETAIL
        GENERAL_SUMMARY
        JOB
        PAYROLL_DETAIL
        PAYROLL_SUMMARY
        TIME
        MEMORIZED_REPORT
        IncomeStatement
        AccountingReports
        BalanceSheet
        TaxReports
    End Enum

    ''' <summary>The report of its type; the XML tag is the name without RPT_, in qbXML spelling.</summary>
    Public Enum qbReportName
        ''' <summary>
        ''' ReportNameXmlTag builds the tags word by word after dropping RPT_: RPT_1099_DETAIL gives
        ''' 1099Detail and RPT_TXN_LIST_BY_DATE gives TxnListByDate. Only RPT_CUSTOM_DETAIL is taken
        ''' from xmlTagOf instead.
        ''' </summary>
        RPT_1099_DETAIL
        RPT_AP_AGING_DETAIL
        RPT_AP_AGING_SUMMARY
        RPT_AR_AGING_DETAIL
        RPT_AR_AGING_SUMMARY
        RPT_AUDIT_TRAIL
        RPT_BALANCE_SHEET_BUDGET_OVERVIEW
        RPT_BALANCE_SHEET_BUDGET_VS_ACTUAL
        RPT_BALANCE_SHEET_BY_CLASS
        RPT_BALANCE_SHEET_DETAIL
        RPT_BALANCE_SHEET_PREV_YEAR_COMP
        RPT_BALANCE_SHEET_STANDARD
        RPT_CHECK_DETAIL
        RPT_COLLECTIONS_REPORT
        RPT_CUSTOM_DETAIL
        RPT_CUSTOM_SUMMARY
        RPT_CUSTOMER_BALANCE_DETAIL
        RPT_CUSTOMER_BALANCE_SUMMARY
        RPT_DEPOSIT_DETAIL
        RPT_EMPLOYEE_EARNINGS_SUMMARY
        RPT_EMPLOYEE_STATE_TAXES_DETAIL
        RPT_ESTIMATES_BY_JOB
        RPT_EXPENSE_BY_VENDOR_DETAIL
        RPT_EXPENSE_BY_VENDOR_SUMMARY
        RPT_GENERAL_LEDGER
        RPT_INCOME_BY_CUSTOMER_DETAIL
        RPT_INCOME_BY_CUSTOMER_SUMMARY
        RPT_INCOME_TAX_DETAIL
        RPT_INCOME_TAX_SUMMARY
        RPT_INVENTORY_STOCK_STATUS_BY_ITEM
        RPT_INVENTORY_STOCK_STATUS_BY_VENDOR
        RPT_INVENTORY_VALUATION_DETAIL
        RPT_INVENTORY_VALUATION_SUMMARY
        RPT_ITEM_ESTIMATES_VS_ACTUALS
        RPT_ITEM_PROFITABILITY
        RPT_JOB_ESTIMATES_VS_ACTUALS_DETAIL
        RPT_JOB_ESTIMATES_VS_ACTUALS_SUMMARY
        RPT_JOB_PROFITABILITY_DETAIL
        RPT_JOB_PROFITABILITY_SUMMARY
        RPT_JOB_PROGRESS_INVOICES_VS_ESTIMATES
        RPT_JOURNAL
        RPT_MISSING_CHECKS
        RPT_OPEN_INVOICES
        RPT_OPEN_POS
        RPT_OPEN_POS_BY_JOB
        RPT_OPEN_SALES_ORDER_BY_CUSTOMER
        RPT_OPEN_SALES_ORDER_BY_ITEM
        RPT_PAYROLL_ITEM_DETAIL
        RPT_PAYROLL_LIABILITY_BALANCES
        RPT_PAYROLL_REVIEW_DETAIL
        RPT_PAYROLL_SUMMARY
        RPT_PAYROLL_TRANSACTION_DETAIL
        RPT_PAYROLL_TRANSACTIONS_BY_PAYEE
        RPT_PENDING_SALES
        RPT_PHYSICAL_INVENTORY_WORKSHEET
        RPT_PROFIT_AND_LOSS_BUDGET_OVERVIEW
        RPT_PROFIT_AND_LOSS_BUDGET_PERFORMANCE
        RPT_PROFIT_AND_LOSS_BUDGET_VS_ACTUAL
        RPT_PROFIT_AND_LOSS_BY_CLASS
        RPT_PROFIT_AND_LOSS_BY_JOB
        RPT_PROFIT_AND_LOSS_DETAIL
        RPT_PROFIT_AND_LOSS_PREV_YEAR_COMP
        RPT_PROFIT_AND_LOSS_STANDARD
        ''' <summary>
        ''' YTD stays upper case in the tag, so this member gives ProfitAndLossYTDComp.
        ''' </summary>
        RPT_PROFIT_AND_LOSS_YTD_COMP
        RPT_PURCHASE_BY_ITEM_DETAIL
        RPT_PURCHASE_BY_ITEM_SUMMARY
        RPT_PURCHASE_BY_VENDOR_DETAIL
        RPT_PURCHASE_BY_VENDOR_SUMMARY
        RPT_SALES_BY_CUSTOMER_DETAIL
        RPT_SALES_BY_CUSTOMER_SUMMARY
        RPT_SALES_BY_ITEM_DETAIL
        RPT_SALES_BY_ITEM_SUMMARY
        RPT_SALES_BY_REP_DETAIL
        RPT_SALES_BY_REP_SUMMARY
        RPT_SALES_TAX_LIABILITY
        RPT_SALES_TAX_REVENUE_SUMMARY
        RPT_TIME_BY_ITEM
        RPT_TIME_BY_JOB_DETAIL
        RPT_TIME_BY_JOB_SUMMARY
        RPT_TIME_BY_NAME
        RPT_TRIAL_BALANCE
        RPT_TXN_DETAIL_BY_ACCOUNT
        RPT_TXN_LIST_BY_CUSTOMER
        RPT_TXN_LIST_BY_DATE
        RPT_TXN_LIST_BY_VENDOR
        RPT_UNBILLED_COSTS_BY_JOB
        RPT_UNPAID_BILLS_DETAIL
        RPT_VENDOR_BALANCE_DETAIL
        RPT_VENDOR_BALANCE_SUMMARY
    End Enum

    ''' <summary>None (0) sends an explicit ReportPeriod instead of a macro.</summary>
    Public Enum qbReportDateMacro
        ''' <summary>
        ''' None is 0 and All is 1, and the rest number on by position. The names have no "qb"
        ''' prefix, so each tag is the name itself, e.g. ThisQuarter for 7.
        ''' </summary>
        None = 0
        All
        Today
        ThisWeek
        ThisWeekToDate
        ThisMonth
        ThisMonthToDate
        ThisQuarter
        ThisQuarterToDate
        ThisYear
        ThisYearToDate
        Yesterday
        LastWeek
        LastWeekToDate
        LastMonth
        LastMonthToDate
        LastQuarter
        LastQuarterToDate
        LastYear
        LastYearToDate
        NextWeek
        NextFourWeeks
        NextMonth
        NextQuarter
        NextYear
    End Enum

    ' The report filters: the default (0) of each one sends no element.
    Public Enum qbAccountTypeFilter
        ''' <summary>
        ''' NewQBEnum drops the "qb" prefix because the third character is upper case: qbNone gives
        ''' None and qbAPAndSalesTax gives APAndSalesTax.
        ''' </summary>
        qbNone = 0
        qbAccountsPayable
        qbAccountsReceivable
        ''' <summary>
        ''' The prefix rule leaves the digits alone, so this member's tag is AllowedFor1099.
        ''' </summary>
        qbAllowedFor1099
        qbAPAndSalesTax
        qbAPOrCreditCard
        qbARAndSalesTax
        qbAsset
        qbBalanceSheet
        qbBank
        qbBankAndARAndAPAndUF
        qbBankAndUF
        qbCostOfSales
        qbCreditCard
        qbCurrentAsset
        qbCurrentAssetAndExpense
        qbCurrentLiability
        qbEquity
        qbEquityAndIncomeAndExpense
        qbExpenseAndOtherExpense
        qbFixedAsset
        qbIncomeAndExpense
        qbIncomeAndOtherIncome
        qbLiability
        qbLiabilityAndEquity
        qbLongTermLiability
        qbNonPosting
        qbOrdinaryExpense
        qbOrdinaryIncome
        qbOrdinaryIncomeAndCOGS
        qbOrdinaryIncomeAndExpense
        qbOtherAsset
        qbOtherCurrentAsset
        qbOtherCurrentLiability
        qbOtherExpense
        qbOtherIncome
        qbOtherIncomeOrExpense
    End Enum

    Public Enum qbEntityTypeFilter
        qbNone = 0
        qbCustomer
        qbEmployee
        qbOtherName
        qbVendor
    End Enum

    ''' <summary>All (0) sends no ItemTypeFilter.</summary>
    Public Enum qbItemTypeFilter
        ''' <summary>
        ''' There is no "qb" prefix here, so the tags are the names, and an unmatched tag reads back
        ''' as 0, which is All.
        ''' </summary>
        All = 0
        AllExceptFixedAsset
        Assembly
        Discount
        FixedAsset
        Inventory
        InventoryAndAssembly
        NonInventory
        OtherCharge
        Payment
        Sales
        SalesTax
        Service
    End Enum

    Public Enum qbTxnTypeFilter
        ''' <summary>
        ''' All takes 0 by position and the rest count on from it, e.g. Bill 2 and Invoice 14.
        ''' </summary>
        All
        ARRefundCreditCard
        Bill
        BillPaymentCheck
        BillPaymentCreditCard
        BuildAssembly
        Charge
        Check
        CreditCardCharge
        CreditCardCredit
        CreditMemo
        Deposit
        Estimate
        InventoryAdjustment
        Invoice
        ItemReceipt
        JournalEntry
        LiabilityAdjustment
        Paycheck
        PayrollLiabilityCheck
        PurchaseOrder
        ReceivePayment
        SalesOrder
        SalesReceipt
        SalesTaxPaymentCheck
        Transfer
        VendorCredit
        YTDAdjustment
    End Enum

    Public Enum qbReportDetailLevelFilter
        ''' <summary>
        ''' The xmlTagOf entry, which is checked before the prefix rule, sends qbAllDetail as All.
        ''' qbAllExceptSummary and qbSummaryOnly lose only their "qb" prefix.
        ''' </summary>
        qbAllDetail = 0
        qbAllExceptSummary
        qbSummaryOnly
    End Enum

    Public Enum qbReportPostingStatusFilter
        qbNoPostingCriterion = 0
        qbNonPosting
        qbPosting
    End Enum

    Public Enum qbIncludeColumn
        ''' <summary>
        ''' Class and Date are bracketed only because they are keywords. Enum.GetNames returns them
        ''' as Class and Date, and those are their tags. The members are numbered by position from
        ''' Account 0.
        ''' </summary>
        Account
        Aging
        Amount
        AmountDifference
        AverageCost
        BilledDate
        BillingStatus
        CalculatedAmount
        [Class]
        ClearedStatus
        CostPrice
        Credit
        Currency
        [Date]
        Debit
        DeliveryDate
        DueDate
        EstimateActive
        ExchangeRate
        FOB
        IncomeSubjectToTax
        Invoiced
        Item
        ItemDesc
        LastModifiedBy
        LatestOrPriorState
        Memo
        ModifiedTime
        Name
        NameAccountNumber
        NameAddress
        NameCity
        NameContact
        NameEmail
        NameFax
        NamePhone
        NameState
        NamePostalCode
        OpenBalance
        OriginalAmount
        PaidAmount
        PaidStatus
        PaidThroughDate
        PaymentMethod
        PayrollItem
        PONumber
        PrintStatus
        ProgressAmount
        ProgressPercent
        Quantity
        QuantityAvailable
        QuantityOnHand
        QuantityOnSalesOrder
        ReceivedQuantity
        RefNumber
        RunningBalance
        SalesRep
        SalesTaxCode
        SerialOrLotNumber
        ShipDate
        ShipMethod
        SourceName
        SplitAccount
        SSNOrTaxID
        TaxLine
        TaxTableVersion
        Terms
        TxnID
        TxnNumber
        TxnType
        UnitPrice
        UserEdit
        ValueOnHand
        WageBase
        WageBaseTips
    End Enum

    Public Enum qbIncludeAccounts
        qbNone = 0
        qbAll
        qbInUse
    End Enum

    ''' <summary>Sent as ReportAgingAsOf or ReportOpenBalanceAsOf, after the report type.</summary>
    Public Enum qbReportAsOf
        ''' <summary>
        ''' qbCalendarYear (0) gives the tag CalendarYear, qbReportEndDate gives ReportEndDate and
        ''' qbToday gives Today.
        ''' </summary>
        qbCalendarYear = 0
        qbReportEndDate
        qbToday
    End Enum

    Public Enum qbBudgetCriterion
        qbNone = 0
        qbAccounts
        qbAccountsAndClasses
        qbAccountsAndCustomers
    End Enum

    Public Enum qbSummarizeBudgetColumnsBy
        qbNone = 0
        qbClass
        qbCustomer
        qbDate
    End Enum

    Public Enum qbSummarizeBudgetRowsBy
        qbNone = 0
        qbAccount
        qbClass
        qbCustomer
    End Enum

    Public Enum qbSummarizeColumnsRowsBy
        qbNone = 0
        qbAccount
        qbBalanceSheet
        qbClass
        qbCustomer
        qbCustomerType
        qbDay
        qbEmployee
        qbFourWeek
        qbHalfMonth
        qbIncomeStatement
        qbItemDetail
        qbItemType
        qbMonth
        qbPayee
        qbPaymentMethod
        qbPayrollItemDetail
        qbPayrollYtdDetail
        qbQuarter
        qbSalesRep
        qbSalesTaxCode
        qbShipMethod
        qbTerms
        qbTotalOnly
        qbTwoWeek
        qbVendor
        qbVendorType
        qbWeek
        qbYear
    End Enum

    Public Enum qbReportBasis
        ''' <summary>
        ''' Here qbNone is 2, not 0. The default value 0 is therefore qbAccrual, and an unmatched
        ''' tag also reads back as qbAccrual.
        ''' </summary>
        qbAccrual = 0
        qbCash
        qbNone
    End Enum

    Public Enum qbReportCalendar
        qbUndefined = 0
        qbCalendarYear
        qbFiscalYear
        qbTaxYear
    End Enum

    Public Enum qbReturnColumnsRows
        ''' <summary>
        ''' qbAll (0) gives the tag All, and an unmatched tag reads back as qbAll.
        ''' </summary>
        qbAll = 0
        qbActiveOnly
        qbNonZero
    End Enum

    ''' <summary>The ColType of a report column; None (0) when it is missing or unknown.</summary>
    Public Enum qbReportColType
        ''' <summary>
        ''' GetEnumCodeByXmlTag returns 0 for a text that no member holds, which is None here. Class
        ''' and Date are bracketed keywords whose tags are the plain names.
        ''' </summary>
        None = 0
        Account
        Addr1
        Addr2
        Addr3
        Addr4
        Addr5
        Aging
        Amount
        AmountDifference
        AverageCost
        BilledDate
        BillingStatus
        Blank
        CalculatedAmount
        [Class]
        ClearedStatus
        CostPrice
        Credit
        CreditLimit
        Currency
        [Date]
        Debit
        DeliveryDate
        DueDate
        Duration
        EarliestReceiptDate
        EstimateActive
        ExchangeRate
        FOB
        IncomeSubjectToTax
        Invoiced
        Item
        ItemDesc
        ItemVendor
        Label
        LastModifiedBy
        LatestOrPriorState
        Memo
        ModifiedTime
        Name
        NameAccountNumber
        NameAddress
        NameCity
        NameContact
        NameEmail
        NameFax
        NamePhone
        NameState
        NameZip
        OpenBalance
        OriginalAmount
        PaidAmount
        PaidStatus
        PaidThroughDate
        PaymentMethod
        PayrollItem
        Percent
        PercentChange
        PercentOfTotalIncome
        PercentOfTotalRevenue
        PONumber
        PrintStatus
        ProgressAmount
        ProgressPercent
        Quantity
        QuantityAvailable
        QuantityOnHand
        QuantityOnSalesOrder
        ReceivedQuantity
        RefNumber
        ReorderPoint
        RunningBalance
        SalesPerEmployee
        SalesRep
        SalesTaxCode
        SerialOrLotNumber
        ShipDate
        ShipMethod
        SourceName
        SplitAccount
        SSNOrTaxID
        TaxLine
        TaxTableVersion
        Terms
        Total
        TxnID
        TxnNumber
        TxnType
        UnitPrice
        UserEdit
        ValueOnHand
        WageBase
        WageBaseTips
    End Enum

    ''' <summary>The kind of a report row (DataRow, SubtotalRow, TotalRow or TextRow).</summary>
    Public Enum qbRowCategory
        ''' <summary>
        ''' Numbered by position from 0. The three data members take their tags from xmlTagOf;
        ''' TextRow has no entry and no prefix, so it keeps its name.
        ''' </summary>
        dataString
        dataSubtotal
        dataTotal
        TextRow
    End Enum

    ''' <summary>The rowType of a report row's RowData; None (0) when it is missing or unknown.</summary>
    Public Enum qbRowType
        ''' <summary>
        ''' As with qbReportColType, an unmatched rowType text goes through GetEnumCodeByXmlTag to
        ''' 0, which is None.
        ''' </summary>
        None = 0
        Account
        [Class]
        Customer
        CustomerMessage
        CustomerType
        Employee
        Item
        ItemType
        JobType
        Label
        MemorizedReport
        Name
        OtherName
        PaymentMethod
        PayrollItem
        SalesRep
        SalesTaxCode
        ShipMethod
        Template
        Terms
        Vendor
        VendorType
    End Enum
#End Region

#Region "Element names and values written by the request builders"
    Public NotInheritable Class qbEntityMsgRqType
        Public Const PurchaseOrderQuery As String = "PurchaseOrderQueryRq"
    End Class

    Public NotInheritable Class qbRsqType
        Public Const MetaDataOnly As String = "MetaDataOnly"
    End Class

    Public NotInheritable Class qbIteratorType
        Public Const Start As String = "Start"
    End Class

    Public NotInheritable Class qbFieldName
        Public Const TxnID As String = "TxnID"
        Public Const RefNumber As String = "RefNumber"
        Public Const RefNumberCaseSensitive As String = "RefNumberCaseSensitive"
        Public Const MaxReturned As String = "MaxReturned"
        Public Const PaidStatus As String = "PaidStatus"
        Public Const IncludeLineItems As String = "IncludeLineItems"
        Public Const IncludeLinkedTxns As String = "IncludeLinkedTxns"
    End Class

    Public NotInheritable Class qbBooleanValue
        Public Const Include As String = "1"
    End Class

    Public NotInheritable Class QBRequest
        Public Const ItemFixedAssetQueryRq As String = "ItemFixedAssetQueryRq"
    End Class

    Public NotInheritable Class QBFilterRequest
        Public Const NameFilter As String = "NameFilter"
        Public Const NameRangeFilter As String = "NameRangeFilter"
        Public Const ClassFilter As String = "ClassFilter"
    End Class
#End Region

    ''' <summary>
    ''' The codes of one enum with the qbXML text (XML tag) and the description of each.
    ''' </summary>
    Public Class QBEnum
        ''' <summary>
        ''' The three lists run in parallel: Add appends to each in turn, so one index names one
        ''' member's code, tag and description in all three.
        ''' </summary>
        Private codes As New List(Of Integer)
        Private xmlTags As New List(Of String)
        Private descriptions As New List(Of String)

        ''' <summary>
        ''' Nothing checks for a repeated code or tag. A repeat is stored again, and the lookups,
        ''' which take the first match, never reach it.
        ''' </summary>
        Public Sub Add(ByVal _code As Integer, ByVal _xmlTag As String, ByVal _description As String)
            codes.Add(_code)
            xmlTags.Add(_xmlTag)
            descriptions.Add(_description)
        End Sub

        ''' <summary>The qbXML text of a code; "" for a code the enum does not hold.</summary>
        Public Function GetEnumXMLtagByCode(ByVal _code As Integer) As String
            ' IndexOf is a linear scan of the codes from the start, and the first match wins.
            Dim i As Integer = codes.IndexOf(_code)
            If i < 0 Then Return ""
            Return xmlTags(i)
        End Function

        ''' <summary>
        ''' Returns "" for a missing code. NewQBEnum stores the tag as the description, so for
        ''' tables built there this equals GetEnumXMLtagByCode.
        ''' </summary>
        Public Function GetEnumDescriptionByCode(ByVal _code As Integer) As String
            Dim i As Integer = codes.IndexOf(_code)
            If i < 0 Then Return ""
            Return descriptions(i)
        End Function

        ''' <summary>The code of a qbXML text (any case); 0 when no member has it.</summary>
        Public Function GetEnumCodeByXmlTag(ByVal _xmlTag As String) As Integer
            ' Compares ignoring case, so "all" finds code 1 in the qbDateMacro table. The first
            ' matching tag wins.
            For i As Integer = 0 To xmlTags.Count - 1
                If String.Equals(xmlTags(i), _xmlTag, StringComparison.OrdinalIgnoreCase) Then Return codes(i)
            Next
            ' The 0 for a miss is also the code of a real member in most of these enums
            ' (qbOperator.None, qbMatchCriterion.StartsWith), so a caller cannot tell a miss from
            ' that member by the result alone.
            Return 0
        End Function
    End Class

    ''' <summary>
    ''' Builds and keeps one QBEnum per EnumType (gEnum in SDKQBConnection).
    ''' </summary>
    Public Class QBEnumerations
        ''' <summary>
        ''' Holds each QBEnum once it is built. GetQBEnumByEnumType fills it on demand and reads it
        ''' only under its lock.
        ''' </summary>
        Private qbEnumList As New Dictionary(Of EnumType, QBEnum)

        ''' <summary>XML tags that the member names do not give as they stand.</summary>
        Private Shared ReadOnly xmlTagOf As New Dictionary(Of String, String) From {
            {"qbDateMacro.qbDateMacroAll", "All"},
            {"qbReportType.AGED_RECEIVABLE_OR_PAYABLE", "AgingReport"},
            {"qbReportType.BUDGET_OVERVIEW", "BudgetSummaryReport"},
            {"qbReportType.CUSTOM_DETAIL", "CustomDetailReport"},
            {"qbReportType.CUSTOM_SUMMARY", "CustomSummaryReport"},
            {"qbReportType.GENERAL_DETAIL", "GeneralDetailReport"},
            {"qbReportType.GENERAL_SUMMARY", "GeneralSummaryReport"},
            {"qbReportType.JOB", "JobReport"},
            {"qbReportType.PAYROLL_DETAIL", "PayrollDetailReport"},
            {"qbReportType.PAYROLL_SUMMARY", "PayrollSummaryReport"},
            {"qbReportType.TIME", "TimeReport"},
            {"qbReportName.RPT_CUSTOM_DETAIL", "CustomTxnDetail"},
            {"qbReportDetailLevelFilter.qbAllDetail", "All"},
            {"qbRowCategory.dataString", "DataRow"},
            {"qbRowCategory.dataSubtotal", "SubtotalRow"},
            {"qbRowCategory.dataTotal", "TotalRow"}
        }

        Public Function GetQBEnumByEnumType(ByVal _enumType As EnumType) As QBEnum
            ' The test and the add happen under one lock, so two threads asking for the same type
            ' cannot both build it. Dictionary.Add therefore never sees the key twice, which would
            ' throw.
            SyncLock qbEnumList
                If Not qbEnumList.ContainsKey(_enumType) Then qbEnumList.Add(_enumType, NewQBEnum(_enumType))
                Return qbEnumList(_enumType)
            End SyncLock
        End Function

        ''' <summary>
        ''' Each EnumType member is named as its enum in this namespace. A member's XML tag is its
        ''' name without a leading "qb" (qbNone gives None), a report name is spelt from its words,
        ''' and the rest come from xmlTagOf. The description is the XML tag.
        ''' </summary>
        Private Function NewQBEnum(ByVal _enumType As EnumType) As QBEnum
            ' ToString gives the member name, e.g. qbPaidStatus for 39, which is also the name of
            ' the enum to load.
            Dim enumName As String = _enumType.ToString
            ' GetType looks in this assembly for "Enumerations." plus the name. It yields Nothing
            ' when no such enum exists; GetNames then throws, and nothing is cached for that type.
            Dim members As Type = GetType(EnumType).Assembly.GetType("Enumerations." & enumName)
            Dim qbEnum As New QBEnum
            ' Enum.GetNames lists the names in order of value, so codes go into the QBEnum in
            ' ascending order.
            For Each memberName As String In [Enum].GetNames(members)
                Dim xmlTag As String = memberName
                ' The fixed map is tried first, so qbDateMacroAll gets All here rather than
                ' DateMacroAll from the prefix rule below.
                If xmlTagOf.ContainsKey(enumName & "." & memberName) Then
                    xmlTag = xmlTagOf(enumName & "." & memberName)
                ElseIf _enumType = EnumType.qbReportName Then
                    xmlTag = ReportNameXmlTag(memberName)
                ElseIf memberName.StartsWith("qb") AndAlso memberName.Length > 2 AndAlso Char.IsUpper(memberName(2)) Then
                    xmlTag = memberName.Substring(2)
                End If
                ' Enum.Parse turns the name back into its value, so the code is the number the
                ' enum declares, e.g. 3 for qbTransactionPaidStatus.Closed. The tag is stored as
                ' the description too.
                qbEnum.Add(CInt([Enum].Parse(members, memberName)), xmlTag, xmlTag)
            Next
            Return qbEnum
        End Function

        ''' <summary>RPT_OPEN_POS_BY_JOB gives OpenPOsByJob, RPT_AP_AGING_DETAIL gives APAgingDetail.</summary>
        Private Shared Function ReportNameXmlTag(ByVal _memberName As String) As String
            Dim xmlTag As String = ""
            ' Substring(4) drops the RPT_ prefix and assumes it is there, so a name shorter than
            ' four characters throws. Two underscores in a row would give an empty word, and the
            ' Substring(0, 1) in Case Else throws on it.
            For Each word As String In _memberName.Substring(4).Split("_"c)
                Select Case word
                    ' These words stay all upper case: RPT_AR_AGING_SUMMARY gives ARAgingSummary.
                    Case "AP", "AR", "YTD"
                        xmlTag &= word
                    ' POS becomes POs, so RPT_OPEN_POS gives OpenPOs.
                    Case "POS"
                        xmlTag &= "POs"
                    Case Else
                        ' Any other word keeps its first character and lowers the rest: SALES
                        ' gives Sales, and 1099 stays 1099.
                        xmlTag &= word.Substring(0, 1) & word.Substring(1).ToLower
                End Select
            Next
            Return xmlTag
        End Function
    End Class

End Namespace
