Imports Enumerations

''' <summary>
''' One table of the database that the sync fills: its names, how QuickBooks is queried for it,
''' whether records may be sent back to QuickBooks, the counts of rows waiting to be sent, and its
''' columns.
''' </summary>
Public Class QBTable
    ''' <summary>
    ''' Lower case in every entry of the catalogue (account, error_table). GetTableByTableNameDB
    ''' compares against this value.
    ''' </summary>
    Public Property TableNameDB As String = ""
    ''' <summary>
    ''' The QuickBooks name. It is "" for the line and group tables and for datedriventerms,
    ''' earningsret, error_table, history, shiptoaddressret and standardterms.
    ''' </summary>
    Public Property TableNameQB As String = ""
    ''' <summary>
    ''' Many entries share UnknownType, so this value only singles out the tables that carry another
    ''' qbTableName.
    ''' </summary>
    Public Property TableNameEnumValue As qbTableName = qbTableName.UnknownType
    ''' <summary>
    ''' Greater than 0 for the tables that hold an Operation column, whose add/update/delete rows
    ''' are counted; 0 for the child and system tables.
    ''' </summary>
    Public Property SelectableVersion As Integer
    ''' <summary>
    ''' True for the transaction tables. Each of them lists TxnID as its first column, while the
    ''' other top-level tables mostly start with ListID.
    ''' </summary>
    Public Property IsTxn As Boolean
    ''' <summary>
    ''' Only tables with IsTxn True set this. buildassembly, charge, receivepaymenttodeposit,
    ''' timetracking, transaction, transfer and vehiclemileage are transactions without it.
    ''' </summary>
    Public Property HasLineItems As Boolean
    ''' <summary>
    ''' True for fourteen transaction tables. charge has it while HasLineItems is False.
    ''' </summary>
    Public Property HasLinkedTxns As Boolean
    ''' <summary>
    ''' True for list tables such as customer, employee, vendor and the item tables, and for
    ''' transactions such as bill, check and invoice.
    ''' </summary>
    Public Property HasDataExts As Boolean
    ''' <summary>
    ''' Together with UpdateAllows and DeleteAllows, this says which writes the table permits.
    ''' Several lists allow insert and delete but not update (customermsg, jobtype, shipmethod).
    ''' </summary>
    Public Property InsertAllows As Boolean
    Public Property UpdateAllows As Boolean
    Public Property DeleteAllows As Boolean
    ''' <summary>
    ''' The three counts start at 0, and nothing in the catalogue sets them.
    ''' </summary>
    Public Property InsertCount As Integer
    Public Property UpdateCount As Integer
    Public Property DeleteCount As Integer
    ''' <summary>
    ''' Ordered as in the column string given to Add. Each entry pairs a column name with the type
    ''' its letter maps to.
    ''' </summary>
    Public Property Columns As New List(Of (Name As String, DataType As qbColumnsDataType))
End Class

''' <summary>
''' The catalogue of every table that SDKQBConnection writes, built by the constructor. The column
''' lists are the columns that the handlers' INSERT and UPDATE statements name, plus Operation on
''' the tables whose rows are sent back to QuickBooks; Desc is the name Access and SQL Server use
''' (MySQL and Oracle call it Description).
''' </summary>
Public Class QBTables

    ''' <summary>
    ''' The constructor fills this once in the order of the Add calls. That is the order Find
    ''' searches and GetTableList returns.
    ''' </summary>
    Private ReadOnly tableList As New List(Of QBTable)

    ' Column types in the lists below: I id, S string, T date and time, D date, A amount,
    ' P percent, N integer, B boolean.
    Private Shared ReadOnly columnTypes As New Dictionary(Of String, qbColumnsDataType) From {
        {"I", qbColumnsDataType.IDTYPE}, {"S", qbColumnsDataType.STRTYPE}, {"T", qbColumnsDataType.DateTimeType},
        {"D", qbColumnsDataType.DATETYPE}, {"A", qbColumnsDataType.Amount}, {"P", qbColumnsDataType.PERCENTTYPE},
        {"N", qbColumnsDataType.INTTYPE}, {"B", qbColumnsDataType.Boolean}}

    ''' <summary>
    ''' Adds every table in alphabetical order of database name. A malformed column string throws
    ''' from here, so no QBTables object is made at all.
    ''' </summary>
    Public Sub New()
        '   TableNameDB, TableNameQB, TableNameEnumValue, SelectableVersion, IsTxn, HasLineItems, HasLinkedTxns,
        '   HasDataExts, InsertAllows, UpdateAllows, DeleteAllows, columns ("Name:Type ...")
        Add("account", "Account", qbTableName.Account, 1, False, False, False, False, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S FullName:S IsActive:B ParentRef_ListID:I " &
            "ParentRef_FullName:S Sublevel:N AccountType:S AccountNumber:S BankNumber:S Desc:S Balance:A " &
            "TotalBalance:A CashFlowClassification:S SpecialAccountType:S SalesTaxCodeRef_ListID:I " &
            "SalesTaxCodeRef_FullName:S IsTaxAccount:B TaxLineID:N TaxLineName:S CurrencyRef_ListID:I " &
            "CurrencyRef_FullName:S UserData:S LSData:S OpenBalance:A OpenBalanceDate:D Operation:S")
        ' The first entry with UnknownType, so it is what
        ' GetTableByTableNameEnumValue(UnknownType) returns. Like the other child tables it has
        ' SelectableVersion 0, every flag False, and ends with PARENT_IDKEY and SeqNum.
        Add("additionalcontactret", "AdditionalContactRef", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "ContactName:S ContactValue:S PARENT_IDKEY:I SeqNum:N")
        ' NoteID is typed N (integer) here rather than I, the id type the key columns use
        ' elsewhere.
        Add("additionalnotesret", "AdditionalNotesRet", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "NoteID:N DateNote:D Notes:S PARENT_IDKEY:I SeqNum:N")
        ' A child table with PARENT_IDKEY and SeqNum, plus GroupPARENT_IDKEY placed after SeqNum,
        ' whereas the line tables put it between the two. Columns keeps the order of this string.
        Add("appliedtotxnret", "AppliedToTxnRet", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnID:I TxnType:S TxnDate:D RefNumber:S BalanceRemaining:A CreditRemaining:A " &
            "CreditRemainingInHomeCurrency:A RefundAmountInHomeCurrency:A Amount:A DiscountAmount:A " &
            "DiscountAccountRef_ListID:I DiscountAccountRef_FullName:S DiscountClassRef_ListID:I " &
            "DiscountClassRef_FullName:S PARENT_IDKEY:I SeqNum:N GroupPARENT_IDKEY:I")
        ' A transaction with line items and linked transactions but no data extensions. Inserts
        ' and deletes are allowed, updates are not. The CCTII_ and CCTRI_ columns are stored flat
        ' on the row, with ExpirationMonth and ExpirationYear typed N.
        Add("arrefundcreditcard", "ARRefundCreditCard", qbTableName.ARRefundCreditCard, 1, True, True, True, False, True, False, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N CustomerRef_ListID:I " &
            "CustomerRef_FullName:S RefundFromAccountRef_ListID:I RefundFromAccountRef_FullName:S " &
            "ARAccountRef_ListID:I ARAccountRef_FullName:S TxnDate:D RefNumber:S TotalAmount:A Address_Addr1:S " &
            "Address_Addr2:S Address_Addr3:S Address_Addr4:S Address_Addr5:S Address_City:S Address_State:S " &
            "Address_PostalCode:S Address_Country:S Address_Note:S PaymentMethodRef_ListID:I " &
            "PaymentMethodRef_FullName:S Memo:S CCTII_CreditCardNumber:S CCTII_ExpirationMonth:N " &
            "CCTII_ExpirationYear:N CCTII_NameOnCard:S CCTII_CreditCardAddress:S CCTII_CreditCardPostalCode:S " &
            "CCTII_CommercialCardCode:S CCTII_TransactionMode:S CCTII_CreditCardTxnType:S CCTRI_ResultCode:N " &
            "CCTRI_ResultMessage:S CCTRI_CreditCardTransID:S CCTRI_MerchantAccountNumber:S " &
            "CCTRI_AuthorizationCode:S CCTRI_AVSStreet:S CCTRI_AVSZip:S CCTRI_CardSecurityCodeMatch:S " &
            "CCTRI_ReconBatchID:S CCTRI_PaymentGroupingCode:N CCTRI_PaymentStatus:S CCTRI_TxnAuthorizationTime:T " &
            "CCTRI_TxnAuthorizationStamp:N CCTRI_ClientTransID:S TotalAmountInHomeCurrency:A ExchangeRate:A " &
            "CurrencyRef_ListID:I CurrencyRef_FullName:S ExternalGUID:S UserData:S LSData:S Operation:S")
        ' One of the transaction tables with every flag True: line items, linked transactions,
        ' data extensions, insert, update and delete. VendorAddress is stored as ten flat columns,
        ' Addr1 to Note.
        Add("bill", "Bill", qbTableName.Bill, 1, True, True, True, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N VendorRef_ListID:I " &
            "VendorRef_FullName:S APAccountRef_ListID:I APAccountRef_FullName:S TxnDate:D DueDate:D AmountDue:A " &
            "CurrencyRef_ListID:I CurrencyRef_FullName:S ExchangeRate:A ClearExpenseLines:B ClearItemLines:B " &
            "AmountDueInHomeCurrency:A RefNumber:S TermsRef_ListID:I TermsRef_FullName:S Memo:S IsTaxIncluded:B " &
            "SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S IsPaid:B VendorAddress_Addr1:S " &
            "VendorAddress_Addr2:S VendorAddress_Addr3:S VendorAddress_Addr4:S VendorAddress_Addr5:S " &
            "VendorAddress_City:S VendorAddress_State:S VendorAddress_PostalCode:S VendorAddress_Country:S " &
            "VendorAddress_Note:S OpenAmount:A ExternalGUID:S UserData:S LSData:S Operation:S")
        ' Database name billingrate, QuickBooks name BillingRate and enum value BillingRates.
        ' Insert is its only allowed write, and FixedBillingRate is typed A.
        Add("billingrate", "BillingRate", qbTableName.BillingRates, 1, False, False, False, False, True, False, False,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S BillingRateType:S FixedBillingRate:A " &
            "UserData:S LSData:S Operation:S")
        ' A child table whose percentages (CustomRatePercent, AdjustPercentage) are typed P, so
        ' SDKCore gives them the percent column type rather than the amount one.
        Add("billingrateperitemret", "BillingRatePerItemRet", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "ItemRef_ListID:I ItemRef_FullName:S CustomRate:A CustomRatePercent:P AdjustPercentage:P " &
            "AdjustBillingRateRelativeTo:S PARENT_IDKEY:I SeqNum:N")
        ' A transaction with line items and linked transactions, no data extensions, and all three
        ' writes allowed. It holds one flat Address block and IsToBePrinted.
        Add("billpaymentcheck", "BillPaymentCheck", qbTableName.BillPaymentCheck, 1, True, True, True, False, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N PayeeEntityRef_ListID:I " &
            "PayeeEntityRef_FullName:S APAccountRef_ListID:I APAccountRef_FullName:S TxnDate:D " &
            "BankAccountRef_ListID:I BankAccountRef_FullName:S Amount:A CurrencyRef_ListID:I " &
            "CurrencyRef_FullName:S ExchangeRate:A AmountInHomeCurrency:A RefNumber:S Memo:S Address_Addr1:S " &
            "Address_Addr2:S Address_Addr3:S Address_Addr4:S Address_Addr5:S Address_City:S Address_State:S " &
            "Address_PostalCode:S Address_Country:S Address_Note:S IsToBePrinted:B ExternalGUID:S UserData:S " &
            "LSData:S Operation:S")
        ' Same flags as arrefundcreditcard: line items and linked transactions, with insert and
        ' delete allowed but not update.
        Add("billpaymentcreditcard", "BillPaymentCreditCard", qbTableName.BillPaymentCreditCard, 1, True, True, True, False, True, False, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N PayeeEntityRef_ListID:I " &
            "PayeeEntityRef_FullName:S APAccountRef_ListID:I APAccountRef_FullName:S TxnDate:D " &
            "CreditCardAccountRef_ListID:I CreditCardAccountRef_FullName:S Amount:A CurrencyRef_ListID:I " &
            "CurrencyRef_FullName:S ExchangeRate:A AmountInHomeCurrency:A RefNumber:S Memo:S ExternalGUID:S " &
            "UserData:S LSData:S Operation:S")
        ' Enum value qb_BuildAssembly. A transaction without line items, linked transactions or
        ' data extensions, with all writes allowed. Its quantity columns are typed A, as every
        ' quantity in the catalogue is.
        Add("buildassembly", "BuildAssembly", qbTableName.qb_BuildAssembly, 1, True, False, False, False, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N ItemInvAssemblyRef_ListID:I " &
            "ItemInvAssemblyRef_FullName:S InvSiteRef_ListID:I InvSiteRef_FullName:S InvSiteLocRef_ListID:I " &
            "InvSiteLocRef_FullName:S SerialNumber:S LotNumber:S TxnDate:D RefNumber:S Memo:S IsPending:B " &
            "QuantityToBuild:A QuantityCanBuild:A QuantityOnHand:A QuantityOnSalesOrder:A ExternalGUID:S " &
            "UserData:S LSData:S Operation:S")
        ' A child table of seven columns; its TxnLineID is typed I.
        Add("cashbackinforet", "CashBackInfoRet", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I AccountRef_ListID:I AccountRef_FullName:S Memo:S Amount:A PARENT_IDKEY:I SeqNum:N")
        ' A transaction with linked transactions but no line items. Its single item is stored on
        ' the row itself (ItemRef, Quantity, Rate, Amount) beside BalanceRemaining and IsPaid. All
        ' writes are allowed.
        Add("charge", "Charge", qbTableName.Charge, 1, True, False, True, False, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N CustomerRef_ListID:I " &
            "CustomerRef_FullName:S TxnDate:D RefNumber:S ItemRef_ListID:I ItemRef_FullName:S InvSiteRef_ListID:I " &
            "InvSiteRef_FullName:S InvSiteLocRef_ListID:I InvSiteLocRef_FullName:S Quantity:A UnitOfMeasure:S " &
            "OverrideUOMSetRef_ListID:I OverrideUOMSetRef_FullName:S Rate:A Amount:A BalanceRemaining:A Desc:S " &
            "ARAccountRef_ListID:I ARAccountRef_FullName:S ClassRef_ListID:I ClassRef_FullName:S BilledDate:D " &
            "DueDate:D IsPaid:B ExternalGUID:S UserData:S LSData:S Operation:S")
        ' Every flag True, as for bill. The row holds one flat Address block, IsToBePrinted and
        ' the tax pair IsTaxIncluded and SalesTaxCodeRef.
        Add("check", "Check", qbTableName.Check, 1, True, True, True, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N AccountRef_ListID:I " &
            "AccountRef_FullName:S PayeeEntityRef_ListID:I PayeeEntityRef_FullName:S RefNumber:S TxnDate:D " &
            "Amount:A CurrencyRef_ListID:I CurrencyRef_FullName:S ExchangeRate:A AmountInHomeCurrency:A Memo:S " &
            "Address_Addr1:S Address_Addr2:S Address_Addr3:S Address_Addr4:S Address_Addr5:S Address_City:S " &
            "Address_State:S Address_PostalCode:S Address_Country:S Address_Note:S IsToBePrinted:B " &
            "IsTaxIncluded:B SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S ExternalGUID:S UserData:S " &
            "LSData:S Operation:S")
        ' Enum value Class_. A list table that allows insert and update but not delete.
        Add("class", "Class", qbTableName.Class_, 1, False, False, False, False, True, True, False,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S FullName:S IsActive:B ParentRef_ListID:I " &
            "ParentRef_FullName:S Sublevel:N UserData:S LSData:S Operation:S")
        ' SelectableVersion 0, every flag False, and no Operation, ListID or UserData column, so
        ' its rows are neither counted nor allowed to be written back. Four address blocks are
        ' stored flat; the last, AddressBlockCust, has only Addr1 to Addr5.
        Add("company", "Company", qbTableName.Company, 0, False, False, False, False, False, False, False,
            "IsSampleCompany:B CompanyName:S LegalCompanyName:S Address_Addr1:S Address_Addr2:S Address_Addr3:S " &
            "Address_Addr4:S Address_Addr5:S Address_City:S Address_State:S Address_PostalCode:S " &
            "Address_Country:S Address_Note:S LegalAddress_Addr1:S LegalAddress_Addr2:S LegalAddress_Addr3:S " &
            "LegalAddress_Addr4:S LegalAddress_Addr5:S LegalAddress_City:S LegalAddress_State:S " &
            "LegalAddress_PostalCode:S LegalAddress_Country:S LegalAddress_Note:S AddressCust_Addr1:S " &
            "AddressCust_Addr2:S AddressCust_Addr3:S AddressCust_Addr4:S AddressCust_Addr5:S AddressCust_City:S " &
            "AddressCust_State:S AddressCust_PostalCode:S AddressCust_Country:S AddressCust_Note:S " &
            "AddressBlockCust_Addr1:S AddressBlockCust_Addr2:S AddressBlockCust_Addr3:S AddressBlockCust_Addr4:S " &
            "AddressBlockCust_Addr5:S Phone:S Fax:S Email:S CompanyWebSite:S FirstMonthFiscalYear:S " &
            "FirstMonthIncomeTaxYear:S CompanyType:S EIN:S SSN:S TaxForm:S SubscribedServices:S AccountantCopy:B")
        ' A child table holding item, site and site-location references, with QuantityOnHand and
        ' QuantityNeeded typed A.
        Add("componentitemlineret", "ComponentItemLineRet", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "ItemRef_ListID:I ItemRef_FullName:S InvSiteRef_ListID:I InvSiteRef_FullName:S InvSiteLocRef_ListID:I " &
            "InvSiteLocRef_FullName:S Desc:S QuantityOnHand:A QuantityNeeded:A SerialNumber:S LotNumber:S " &
            "PARENT_IDKEY:I SeqNum:N")
        ' A child table that also carries its own ListID, TimeCreated, TimeModified and
        ' EditSequence besides PARENT_IDKEY and SeqNum.
        Add("contactsret", "ContactsRet", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Contact:S Salutation:S FirstName:S MiddleName:S " &
            "LastName:S JobTitle:S PARENT_IDKEY:I SeqNum:N")
        ' A transaction with line items and data extensions but no linked transactions; all writes
        ' are allowed.
        Add("creditcardcharge", "CreditCardCharge", qbTableName.CreditCardCharge, 1, True, True, False, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N AccountRef_ListID:I " &
            "AccountRef_FullName:S PayeeEntityRef_ListID:I PayeeEntityRef_FullName:S TxnDate:D Amount:A " &
            "CurrencyRef_ListID:I CurrencyRef_FullName:S ExchangeRate:A AmountInHomeCurrency:A RefNumber:S Memo:S " &
            "IsTaxIncluded:B SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S ExternalGUID:S UserData:S " &
            "LSData:S Operation:S")
        ' Same flags as creditcardcharge, and the same column list in the same order.
        Add("creditcardcredit", "CreditCardCredit", qbTableName.CreditCardCredit, 1, True, True, False, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N AccountRef_ListID:I " &
            "AccountRef_FullName:S PayeeEntityRef_ListID:I PayeeEntityRef_FullName:S TxnDate:D Amount:A " &
            "CurrencyRef_ListID:I CurrencyRef_FullName:S ExchangeRate:A AmountInHomeCurrency:A RefNumber:S Memo:S " &
            "IsTaxIncluded:B SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S ExternalGUID:S UserData:S " &
            "LSData:S Operation:S")
        ' Every flag True. It has two flat address blocks (BillAddress, ShipAddress),
        ' CreditRemaining in both currencies, and CustomField1 to CustomField15 before UserData.
        Add("creditmemo", "CreditMemo", qbTableName.CreditMemo, 1, True, True, True, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N CustomerRef_ListID:I " &
            "CustomerRef_FullName:S ClassRef_ListID:I ClassRef_FullName:S ARAccountRef_ListID:I " &
            "ARAccountRef_FullName:S TemplateRef_ListID:I TemplateRef_FullName:S TxnDate:D RefNumber:S " &
            "BillAddress_Addr1:S BillAddress_Addr2:S BillAddress_Addr3:S BillAddress_Addr4:S BillAddress_Addr5:S " &
            "BillAddress_City:S BillAddress_State:S BillAddress_PostalCode:S BillAddress_Country:S " &
            "BillAddress_Note:S ShipAddress_Addr1:S ShipAddress_Addr2:S ShipAddress_Addr3:S ShipAddress_Addr4:S " &
            "ShipAddress_Addr5:S ShipAddress_City:S ShipAddress_State:S ShipAddress_PostalCode:S " &
            "ShipAddress_Country:S ShipAddress_Note:S IsPending:B PONumber:S TermsRef_ListID:I " &
            "TermsRef_FullName:S DueDate:D SalesRepRef_ListID:I SalesRepRef_FullName:S FOB:S ShipDate:D " &
            "ShipMethodRef_ListID:I ShipMethodRef_FullName:S Subtotal:A ItemSalesTaxRef_ListID:I " &
            "ItemSalesTaxRef_FullName:S SalesTaxPercentage:P SalesTaxTotal:A TotalAmount:A CreditRemaining:A " &
            "CurrencyRef_ListID:I CurrencyRef_FullName:S ExchangeRate:A CreditRemainingInHomeCurrency:A Memo:S " &
            "CustomerMsgRef_ListID:I CustomerMsgRef_FullName:S IsToBePrinted:B IsToBeEmailed:B IsTaxIncluded:B " &
            "CustSalesTaxCodeRef_ListID:I CustSalesTaxCodeRef_FullName:S Other:S ExternalGUID:S CustomField1:S " &
            "CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S CustomField7:S " &
            "CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S CustomField13:S " &
            "CustomField14:S CustomField15:S UserData:S LSData:S Operation:S")
        ' No QuickBooks name and UnknownType, so a lookup reaches it only by its database name.
        ' GroupPARENT_IDKEY sits between PARENT_IDKEY and SeqNum.
        Add("creditmemolinegroupret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemGroupRef_ListID:I ItemGroupRef_FullName:S Desc:S Quantity:A IsPrintItemsInGroup:B " &
            "TotalAmount:A ServiceDate:D OverrideUOMSetRef_ListID:I OverrideUOMSetRef_FullName:S UnitOfMeasure:S " &
            "CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S " &
            "CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S " &
            "CustomField13:S CustomField14:S CustomField15:S PARENT_IDKEY:I GroupPARENT_IDKEY:I SeqNum:N")
        ' One credit memo line with item, class, site and card columns. ExpirationMonth and
        ' ExpirationYear are typed N, and the row ends with PARENT_IDKEY, GroupPARENT_IDKEY and
        ' SeqNum.
        Add("creditmemolineret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemRef_ListID:I ItemRef_FullName:S Desc:S Quantity:A UnitOfMeasure:S " &
            "OverrideUOMSetRef_ListID:I OverrideUOMSetRef_FullName:S Rate:A RatePercent:P ClassRef_ListID:I " &
            "ClassRef_FullName:S Amount:A TaxAmount:A InvSiteRef_ListID:I InvSiteRef_FullName:S " &
            "InvSiteLocRef_ListID:I InvSiteLocRef_FullName:S SerialNumber:S LotNumber:S ServiceDate:D " &
            "SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S IsTaxable:B Other1:S Other2:S " &
            "CCTII_CreditCardNumber:S CCTII_ExpirationMonth:N CCTII_ExpirationYear:N CCTII_NameOnCard:S " &
            "CCTII_CreditCardAddress:S CCTII_CreditCardPostalCode:S CCTII_CommercialCardCode:S " &
            "CCTII_TransactionMode:S CCTII_CreditCardTxnType:S CCTRI_ResultCode:N CCTRI_ResultMessage:S " &
            "CCTRI_CreditCardTransID:S CCTRI_MerchantAccountNumber:S CCTRI_AuthorizationCode:S CCTRI_AVSStreet:S " &
            "CCTRI_AVSZip:S CCTRI_CardSecurityCodeMatch:S CCTRI_ReconBatchID:S CCTRI_PaymentGroupingCode:N " &
            "CCTRI_PaymentStatus:S CCTRI_TxnAuthorizationTime:T CCTRI_TxnAuthorizationStamp:N " &
            "CCTRI_ClientTransID:S CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S " &
            "CustomField6:S CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S " &
            "CustomField12:S CustomField13:S CustomField14:S CustomField15:S PARENT_IDKEY:I GroupPARENT_IDKEY:I " &
            "SeqNum:N")
        ' A list table allowing insert and update but not delete. DecimalPlaces and
        ' ThousandSeparatorGrouping are typed S, ExchangeRate is A and AsOfDate is D.
        Add("currency", "Currency", qbTableName.Currency, 1, False, False, False, False, True, True, False,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B CurrencyCode:S " &
            "ThousandSeparator:S ThousandSeparatorGrouping:S DecimalPlaces:S DecimalSeparator:S " &
            "IsUserDefinedCurrency:B ExchangeRate:A AsOfDate:D UserData:S LSData:S Operation:S")
        ' A list table with data extensions and every write allowed. Besides the two address
        ' blocks, it holds the card and job columns flat on the row and CustomField1 to
        ' CustomField15.
        Add("customer", "Customer", qbTableName.Customer, 1, False, False, False, True, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S FullName:S IsActive:B ClassRef_ListID:I " &
            "ClassRef_FullName:S ParentRef_ListID:I ParentRef_FullName:S Sublevel:N CompanyName:S Salutation:S " &
            "FirstName:S MiddleName:S LastName:S Suffix:S PrintAs:S BillAddress_Addr1:S BillAddress_Addr2:S " &
            "BillAddress_Addr3:S BillAddress_Addr4:S BillAddress_Addr5:S BillAddress_City:S BillAddress_State:S " &
            "BillAddress_PostalCode:S BillAddress_Country:S BillAddress_Note:S ShipAddress_Addr1:S " &
            "ShipAddress_Addr2:S ShipAddress_Addr3:S ShipAddress_Addr4:S ShipAddress_Addr5:S ShipAddress_City:S " &
            "ShipAddress_State:S ShipAddress_PostalCode:S ShipAddress_Country:S ShipAddress_Note:S Phone:S " &
            "Mobile:S Pager:S AltPhone:S Fax:S Email:S Contact:S AltContact:S CustomerTypeRef_ListID:I " &
            "CustomerTypeRef_FullName:S TermsRef_ListID:I TermsRef_FullName:S SalesRepRef_ListID:I " &
            "SalesRepRef_FullName:S Balance:A OpenBalanceDate:D TotalBalance:A SalesTaxCodeRef_ListID:I " &
            "SalesTaxCodeRef_FullName:S ItemSalesTaxRef_ListID:I ItemSalesTaxRef_FullName:S SalesTaxCountry:S " &
            "ResaleNumber:S AccountNumber:S CreditLimit:A PFDPaymentMethodRef_ListID:I " &
            "PFDPaymentMethodRef_FullName:S CreditCardNumber:S ExpirationMonth:N ExpirationYear:N NameOnCard:S " &
            "CreditCardAddress:S CreditCardPostalCode:S JobStatus:S JobStartDate:D JobProjectedEndDate:D " &
            "JobEndDate:D JobDesc:S JobTypeRef_ListID:I JobTypeRef_FullName:S Notes:S PriceLevelRef_ListID:I " &
            "PriceLevelRef_FullName:S ExternalGUID:S TaxRegistrationNumber:S CurrencyRef_ListID:I " &
            "CurrencyRef_FullName:S DeliveryMethod:S JobTitle:S Cc:S PreferredDeliveryMethod:S CustomField1:S " &
            "CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S CustomField7:S " &
            "CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S CustomField13:S " &
            "CustomField14:S CustomField15:S UserData:S LSData:S Operation:S")
        ' Insert and delete allowed, update not. It has six data columns before UserData, LSData
        ' and Operation.
        Add("customermsg", "CustomerMsg", qbTableName.CustomerMsg, 1, False, False, False, False, True, False, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B UserData:S LSData:S " &
            "Operation:S")
        ' Same write flags as customermsg, with the tree columns FullName, ParentRef and Sublevel
        ' that the other hierarchical lists carry.
        Add("customertype", "CustomerType", qbTableName.CustomerType, 1, False, False, False, False, True, False, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S FullName:S IsActive:B ParentRef_ListID:I " &
            "ParentRef_FullName:S Sublevel:N UserData:S LSData:S Operation:S")
        ' SelectableVersion 1 with every write flag False. Unlike most entries it has UserData and
        ' Operation but no LSData, and DataExtID and OwnerID are typed I.
        Add("dataextdef", "DataExtDef", qbTableName.DataExtDef, 1, False, False, False, False, False, False, False,
            "DataExtID:I OwnerID:I DataExtName:S DataExtType:S AssignToObject:S RemoveFromObject:S " &
            "DataExtListRequire:B DataExtTxnRequire:B DataExtFormatString:S DataExtNewName:S UserData:S " &
            "Operation:S")
        ' SelectableVersion 1 and an Operation column, yet no QuickBooks name and UnknownType, so
        ' a lookup reaches it only by database name. It has LSData but no UserData.
        Add("datedriventerms", "", qbTableName.UnknownType, 1, False, False, False, False, False, False, False,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B DayOfMonthDue:N " &
            "DueNextMonthDays:N DiscountDayOfMonth:N DiscountPct:P LSData:S Operation:S")
        ' QuickBooks name DefaultUnit; a four-column child table.
        Add("defaultunitret", "DefaultUnit", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "UnitUsedFor:S Unit:S PARENT_IDKEY:I SeqNum:N")
        ' A transaction with line items but no linked transactions or data extensions. All writes
        ' are allowed, and DepositTotal is held in both currencies.
        Add("deposit", "Deposit", qbTableName.Deposit, 1, True, True, False, False, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N TxnDate:D " &
            "DepositToAccountRef_ListID:I DepositToAccountRef_FullName:S Memo:S DepositTotal:A " &
            "CurrencyRef_ListID:I CurrencyRef_FullName:S ExchangeRate:A DepositTotalInHomeCurrency:A " &
            "ExternalGUID:S UserData:S LSData:S Operation:S")
        Add("depositlineret", "DepositLineRet", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnType:S TxnID:I TxnLineID:I PaymentTxnLineID:S EntityRef_ListID:I EntityRef_FullName:S " &
            "AccountRef_ListID:I AccountRef_FullName:S Memo:S CheckNumber:S PaymentMethodRef_ListID:I " &
            "PaymentMethodRef_FullName:S ClassRef_ListID:I ClassRef_FullName:S Amount:A PARENT_IDKEY:I SeqNum:N")
        ' No QuickBooks name and UnknownType. Rate is typed A and RatePercent P.
        Add("earningsret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "PayrollItemWageRef_ListID:I PayrollItemWageRef_FullName:S Rate:A RatePercent:P PARENT_IDKEY:I " &
            "SeqNum:N")
        ' A list table with data extensions and every write allowed. It names its text column
        ' Description where other tables use Desc, and its SH_ and VH_ hour columns are typed S
        ' while their start dates are D.
        Add("employee", "Employee", qbTableName.Employee, 1, False, False, False, True, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B Salutation:S FirstName:S " &
            "MiddleName:S LastName:S Suffix:S JobTitle:S SupervisorRef_ListID:I SupervisorRef_FullName:S " &
            "Department:S Description:S TargetBonus:A EmployeeAddress_Addr1:S EmployeeAddress_Addr2:S " &
            "EmployeeAddress_City:S EmployeeAddress_State:S EmployeeAddress_PostalCode:S " &
            "EmployeeAddress_Country:S PrintAs:S Phone:S Mobile:S Pager:S PagerPIN:S AltPhone:S Fax:S SSN:S " &
            "Email:S EmployeeType:S Gender:S HiredDate:D ReleasedDate:D BirthDate:D AccountNumber:S Notes:S " &
            "BillingRateRef_ListID:I BillingRateRef_FullName:S EmergContactPrimaryName:S " &
            "EmergContactPrimaryValue:S EmergContactPrimaryRelation:S EmergContactSecondaryName:S " &
            "EmergContactSecondaryValue:S EmergContactSecondaryRelation:S PartOrFullTime:S Exempt:S KeyEmployee:S " &
            "OriginalHireDate:D AdjustedServiceDate:D USCitizen:S Ethnicity:S Disabled:S DisabilityDesc:S " &
            "OnFile:S WorkAuthExpireDate:D USVeteran:S MilitaryStatus:S PayPeriod:S ClassRef_ListID:I " &
            "ClassRef_FullName:S ClearEarnings:B IsUsingTimeDataToCreatePaychecks:B " &
            "UseTimeDataToCreatePaychecks:S SH_HoursAvailable:S SH_AccrualPeriod:S SH_HoursAccrued:S " &
            "SH_MaximumHours:S SH_IsResettingHoursEachNewYear:B SH_HoursUsed:S SH_AccrualStartDate:D " &
            "VH_HoursAvailable:S VH_AccrualPeriod:S VH_HoursAccrued:S VH_MaximumHours:S " &
            "VH_IsResettingHoursEachNewYear:B VH_HoursUsed:S VH_AccrualStartDate:D CustomField1:S CustomField2:S " &
            "CustomField3:S CustomField4:S CustomField5:S CustomField6:S CustomField7:S CustomField8:S " &
            "CustomField9:S CustomField10:S CustomField11:S CustomField12:S CustomField13:S CustomField14:S " &
            "CustomField15:S UserData:S LSData:S Operation:S")
        ' A system table with SelectableVersion 0 and no PARENT_IDKEY or SeqNum; its key column is
        ' IDKEY, typed I.
        Add("error_table", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TimeCreated:T IDKEY:I TableName:S FunctionFail:S ErrorMessage:S")
        ' Every flag True. Unlike invoice, salesorder, salesreceipt and creditmemo it has an
        ' IsActive column; like them it has two address blocks and CustomField1 to CustomField15.
        Add("estimate", "Estimate", qbTableName.Estimate, 1, True, True, True, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N CustomerRef_ListID:I " &
            "CustomerRef_FullName:S ClassRef_ListID:I ClassRef_FullName:S TemplateRef_ListID:I " &
            "TemplateRef_FullName:S TxnDate:D RefNumber:S BillAddress_Addr1:S BillAddress_Addr2:S " &
            "BillAddress_Addr3:S BillAddress_Addr4:S BillAddress_Addr5:S BillAddress_City:S BillAddress_State:S " &
            "BillAddress_PostalCode:S BillAddress_Country:S BillAddress_Note:S ShipAddress_Addr1:S " &
            "ShipAddress_Addr2:S ShipAddress_Addr3:S ShipAddress_Addr4:S ShipAddress_Addr5:S ShipAddress_City:S " &
            "ShipAddress_State:S ShipAddress_PostalCode:S ShipAddress_Country:S ShipAddress_Note:S IsActive:B " &
            "PONumber:S TermsRef_ListID:I TermsRef_FullName:S DueDate:D SalesRepRef_ListID:I " &
            "SalesRepRef_FullName:S FOB:S Subtotal:A ItemSalesTaxRef_ListID:I ItemSalesTaxRef_FullName:S " &
            "SalesTaxPercentage:P SalesTaxTotal:A TotalAmount:A CurrencyRef_ListID:I CurrencyRef_FullName:S " &
            "ExchangeRate:A TotalAmountInHomeCurrency:A Memo:S CustomerMsgRef_ListID:I CustomerMsgRef_FullName:S " &
            "IsToBeEmailed:B IsTaxIncluded:B ExternalGUID:S CustSalesTaxCodeRef_ListID:I " &
            "CustSalesTaxCodeRef_FullName:S Other:S CustomField1:S CustomField2:S CustomField3:S CustomField4:S " &
            "CustomField5:S CustomField6:S CustomField7:S CustomField8:S CustomField9:S CustomField10:S " &
            "CustomField11:S CustomField12:S CustomField13:S CustomField14:S CustomField15:S UserData:S LSData:S " &
            "Operation:S")
        ' A group-line child table with UnitOfMeasure and OverrideUOMSetRef, and GroupPARENT_IDKEY
        ' between PARENT_IDKEY and SeqNum.
        Add("estimatelinegroupret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemGroupRef_ListID:I ItemGroupRef_FullName:S Desc:S Quantity:A UnitOfMeasure:S " &
            "OverrideUOMSetRef_ListID:I OverrideUOMSetRef_FullName:S IsPrintItemsInGroup:B TotalAmount:A " &
            "CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S " &
            "CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S " &
            "CustomField13:S CustomField14:S CustomField15:S PARENT_IDKEY:I GroupPARENT_IDKEY:I SeqNum:N")
        ' The markup pair is split by type, MarkupRate A and MarkupRatePercent P, the same way
        ' Rate and RatePercent are.
        Add("estimatelineret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemRef_ListID:I ItemRef_FullName:S Desc:S Quantity:A UnitOfMeasure:S " &
            "OverrideUOMSetRef_ListID:I OverrideUOMSetRef_FullName:S Rate:A RatePercent:P ClassRef_ListID:I " &
            "ClassRef_FullName:S Amount:A TaxAmount:A InvSiteRef_ListID:I InvSiteRef_FullName:S " &
            "InvSiteLocRef_ListID:I InvSiteLocRef_FullName:S SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S " &
            "MarkupRate:A MarkupRatePercent:P Other1:S Other2:S CustomField1:S CustomField2:S CustomField3:S " &
            "CustomField4:S CustomField5:S CustomField6:S CustomField7:S CustomField8:S CustomField9:S " &
            "CustomField10:S CustomField11:S CustomField12:S CustomField13:S CustomField14:S CustomField15:S " &
            "PARENT_IDKEY:I GroupPARENT_IDKEY:I SeqNum:N")
        ' A line child table with PARENT_IDKEY and SeqNum but no GroupPARENT_IDKEY.
        Add("expenselineret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I AccountRef_ListID:I AccountRef_FullName:S Amount:A Memo:S CustomerRef_ListID:I " &
            "CustomerRef_FullName:S ClassRef_ListID:I ClassRef_FullName:S SalesTaxCodeRef_ListID:I " &
            "SalesTaxCodeRef_FullName:S BillableStatus:S SalesRepRef_ListID:I SalesRepRef_FullName:S " &
            "CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S " &
            "CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S " &
            "CustomField13:S CustomField14:S CustomField15:S PARENT_IDKEY:I SeqNum:N")
        ' A system table with SelectableVersion 0. RowsAdded, RowsUpdated and RowsDeleted are
        ' typed N, and ModifiedDateTime is typed T.
        Add("history", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TableName:S ModifiedDateTime:T CompanyFilePath:S WindowsUser:S LSOperation:S RowsAdded:N " &
            "RowsUpdated:N RowsDeleted:N")
        ' A list table allowing insert and update but not delete. SiteAddress and SiteAddressBlock
        ' are stored flat, the latter as Addr1 to Addr5 only.
        Add("inventorysite", "InventorySite", qbTableName.InventorySite, 1, False, False, False, False, True, True, False,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B ParentSiteRef_ListID:I " &
            "ParentSiteRef_FullName:S IsDefaultSite:B SiteDesc:S Contact:S Phone:S Fax:S Email:S " &
            "SiteAddress_Addr1:S SiteAddress_Addr2:S SiteAddress_Addr3:S SiteAddress_Addr4:S SiteAddress_Addr5:S " &
            "SiteAddress_City:S SiteAddress_State:S SiteAddress_PostalCode:S SiteAddress_Country:S " &
            "SiteAddressBlock_Addr1:S SiteAddressBlock_Addr2:S SiteAddressBlock_Addr3:S SiteAddressBlock_Addr4:S " &
            "SiteAddressBlock_Addr5:S UserData:S LSData:S Operation:S")
        ' Every flag True. Besides the shared sales columns it has IsFinanceCharge, AppliedAmount,
        ' BalanceRemaining in both currencies and the SuggestedDiscount pair.
        Add("invoice", "Invoice", qbTableName.Invoice, 1, True, True, True, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N CustomerRef_ListID:I " &
            "CustomerRef_FullName:S ClassRef_ListID:I ClassRef_FullName:S ARAccountRef_ListID:I " &
            "ARAccountRef_FullName:S TemplateRef_ListID:I TemplateRef_FullName:S TxnDate:D RefNumber:S " &
            "BillAddress_Addr1:S BillAddress_Addr2:S BillAddress_Addr3:S BillAddress_Addr4:S BillAddress_Addr5:S " &
            "BillAddress_City:S BillAddress_State:S BillAddress_PostalCode:S BillAddress_Country:S " &
            "BillAddress_Note:S ShipAddress_Addr1:S ShipAddress_Addr2:S ShipAddress_Addr3:S ShipAddress_Addr4:S " &
            "ShipAddress_Addr5:S ShipAddress_City:S ShipAddress_State:S ShipAddress_PostalCode:S " &
            "ShipAddress_Country:S ShipAddress_Note:S IsPending:B IsFinanceCharge:B PONumber:S TermsRef_ListID:I " &
            "TermsRef_FullName:S DueDate:D SalesRepRef_ListID:I SalesRepRef_FullName:S FOB:S ShipDate:D " &
            "ShipMethodRef_ListID:I ShipMethodRef_FullName:S Subtotal:A ItemSalesTaxRef_ListID:I " &
            "ItemSalesTaxRef_FullName:S SalesTaxPercentage:P SalesTaxTotal:A AppliedAmount:A BalanceRemaining:A " &
            "CurrencyRef_ListID:I CurrencyRef_FullName:S ExchangeRate:A BalRemainingInHomeCurrency:A Memo:S " &
            "IsPaid:B CustomerMsgRef_ListID:I CustomerMsgRef_FullName:S IsToBePrinted:B IsToBeEmailed:B " &
            "IsTaxIncluded:B CustSalesTaxCodeRef_ListID:I CustSalesTaxCodeRef_FullName:S " &
            "SuggestedDiscountAmount:A SuggestedDiscountDate:D Other:S ExternalGUID:S CustomField1:S " &
            "CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S CustomField7:S " &
            "CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S CustomField13:S " &
            "CustomField14:S CustomField15:S UserData:S LSData:S Operation:S")
        ' Unlike the credit memo and estimate group tables, this one ends with PARENT_IDKEY and
        ' SeqNum and has no GroupPARENT_IDKEY.
        Add("invoicelinegroupret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemGroupRef_ListID:I ItemGroupRef_FullName:S Desc:S Quantity:A UnitOfMeasure:S " &
            "OverrideUOMSetRef_ListID:I OverrideUOMSetRef_FullName:S IsPrintItemsInGroup:B TotalAmount:A " &
            "CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S " &
            "CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S " &
            "CustomField13:S CustomField14:S CustomField15:S PARENT_IDKEY:I SeqNum:N")
        Add("invoicelineret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemRef_ListID:I ItemRef_FullName:S Desc:S Quantity:A UnitOfMeasure:S " &
            "OverrideUOMSetRef_ListID:I OverrideUOMSetRef_FullName:S Rate:A RatePercent:P ClassRef_ListID:I " &
            "ClassRef_FullName:S Amount:A TaxAmount:A InvSiteRef_ListID:I InvSiteRef_FullName:S " &
            "InvSiteLocRef_ListID:I InvSiteLocRef_FullName:S SerialNumber:S LotNumber:S ServiceDate:D " &
            "SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S IsTaxable:B Other1:S Other2:S LinkToTxn_TxnID:I " &
            "LinkToTxn_TxnLineID:S CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S " &
            "CustomField6:S CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S " &
            "CustomField12:S CustomField13:S CustomField14:S CustomField15:S PARENT_IDKEY:I GroupPARENT_IDKEY:I " &
            "SeqNum:N")
        ' A list table with data extensions and every write allowed. Its purchase, sale and
        ' depreciation values are typed A and its dates D.
        Add("itemfixedasset", "ItemFixedAsset", qbTableName.ItemFixedAsset, 1, False, False, False, True, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S BarCodeValue:S AssignEvenIfUsed:B " &
            "AllowOverride:B IsActive:B AcquiredAs:S PurchaseDesc:S ClassRef_ListID:I ClassRef_FullName:S " &
            "PurchaseDate:D PurchaseCost:A VendorOrPayeeName:S AssetAccountRef_ListID:I " &
            "AssetAccountRef_FullName:S FixedAssetSalesInfo_SalesDesc:S FixedAssetSalesInfo_SalesDate:D " &
            "FixedAssetSalesInfo_SalesPrice:A FixedAssetSalesInfo_SalesExpense:A AssetDesc:S Location:S " &
            "PONumber:S SerialNumber:S WarrantyExpDate:D Notes:S AssetNumber:S CostBasis:A " &
            "YearEndAccumulatedDepreciation:A YearEndBookValue:A ExternalGUID:S CustomField1:S CustomField2:S " &
            "CustomField3:S CustomField4:S CustomField5:S CustomField6:S CustomField7:S CustomField8:S " &
            "CustomField9:S CustomField10:S CustomField11:S CustomField12:S CustomField13:S CustomField14:S " &
            "CustomField15:S UserData:S LSData:S Operation:S")
        ' Holds both an ItemRef and an ItemGroupRef, and ends with PARENT_IDKEY and SeqNum without
        ' GroupPARENT_IDKEY.
        Add("itemgrouplineret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemRef_ListID:I ItemRef_FullName:S ItemGroupRef_ListID:I ItemGroupRef_FullName:S Desc:S " &
            "Quantity:A UnitOfMeasure:S OverrideUOMSetRef_ListID:I OverrideUOMSetRef_FullName:S TotalAmount:A " &
            "CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S " &
            "CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S " &
            "CustomField13:S CustomField14:S CustomField15:S PARENT_IDKEY:I SeqNum:N")
        ' LinkedTxnID and LinkedTxnLineID are typed S, not I. Cost and Amount are A, and the row
        ' ends with PARENT_IDKEY, GroupPARENT_IDKEY and SeqNum.
        Add("itemlineret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemRef_ListID:I ItemRef_FullName:S SalesRepRef_ListID:I SalesRepRef_FullName:S " &
            "InvSiteRef_ListID:I InvSiteRef_FullName:S InvSiteLocRef_ListID:I InvSiteLocRef_FullName:S " &
            "SerialNumber:S LotNumber:S Desc:S Quantity:A UnitOfMeasure:S OverrideUOMSetRef_ListID:I " &
            "OverrideUOMSetRef_FullName:S Cost:A Amount:A CustomerRef_ListID:I CustomerRef_FullName:S " &
            "ClassRef_ListID:I ClassRef_FullName:S SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S " &
            "BillableStatus:S LinkedTxnID:S LinkedTxnLineID:S CustomField1:S CustomField2:S CustomField3:S " &
            "CustomField4:S CustomField5:S CustomField6:S CustomField7:S CustomField8:S CustomField9:S " &
            "CustomField10:S CustomField11:S CustomField12:S CustomField13:S CustomField14:S CustomField15:S " &
            "PARENT_IDKEY:I GroupPARENT_IDKEY:I SeqNum:N")
        ' A list table with data extensions and every write allowed. It has no price or amount
        ' column, only account and payment method references.
        Add("itempayment", "ItemPayment", qbTableName.ItemPayment, 1, False, False, False, True, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S BarCodeValue:S IsActive:B " &
            "ClassRef_ListID:I ClassRef_FullName:S ItemDesc:S DepositToAccountRef_ListID:I " &
            "DepositToAccountRef_FullName:S PaymentMethodRef_ListID:I PaymentMethodRef_FullName:S ExternalGUID:S " &
            "CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S " &
            "CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S " &
            "CustomField13:S CustomField14:S CustomField15:S UserData:S LSData:S Operation:S")
        ' Every flag True. It holds both an APAccountRef and a LiabilityAccountRef.
        Add("itemreceipt", "ItemReceipt", qbTableName.ItemReceipt, 1, True, True, True, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N VendorRef_ListID:I " &
            "VendorRef_FullName:S APAccountRef_ListID:I APAccountRef_FullName:S TxnDate:D TotalAmount:A " &
            "CurrencyRef_ListID:I CurrencyRef_FullName:S LiabilityAccountRef_ListID:I " &
            "LiabilityAccountRef_FullName:S ExchangeRate:A TotalAmountInHomeCurrency:A RefNumber:S Memo:S " &
            "IsTaxIncluded:B SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S ExternalGUID:S CustomField1:S " &
            "CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S CustomField7:S " &
            "CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S CustomField13:S " &
            "CustomField14:S CustomField15:S UserData:S LSData:S Operation:S")
        ' Database name items, QuickBooks name Item. It has six columns, including TableName typed
        ' S, with SelectableVersion 1 and every write flag False.
        Add("items", "Item", qbTableName.Item, 1, False, False, False, False, False, False, False,
            "ListID:I FullName:S TableName:S BarCodeValue:S ExternalGUID:S Operation:S")
        ' A list table with data extensions and every write allowed; TaxRate is typed A, not P.
        Add("itemsalestax", "ItemSalesTax", qbTableName.ItemSalesTax, 1, False, False, False, True, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S BarCodeValue:S IsActive:B " &
            "ClassRef_ListID:I ClassRef_FullName:S ItemDesc:S IsUsedOnPurchaseTransaction:B TaxRate:A " &
            "TaxVendorRef_ListID:I TaxVendorRef_FullName:S SalesTaxReturnLineRef_ListID:I " &
            "SalesTaxReturnLineRef_FullName:S ExternalGUID:S UserData:S LSData:S Operation:S")
        ' Data extensions and every write allowed. It has eleven columns before Operation and no
        ' rate column.
        Add("itemsalestaxgroup", "ItemSalesTaxGroup", qbTableName.ItemSalesTaxGroup, 1, False, False, False, True, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S BarCodeValue:S IsActive:B ItemDesc:S " &
            "ExternalGUID:S UserData:S LSData:S Operation:S")
        ' QuickBooks name ItemSalesTaxRef; a four-column child table.
        Add("itemsalestaxrefret", "ItemSalesTaxRef", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "ItemSalesTaxRef_ListID:I ItemSalesTaxRef_FullName:S PARENT_IDKEY:I SeqNum:N")
        ' SelectableVersion 1 with every write flag False. ReorderLevel, the quantities and
        ' AssemblyBuildPoint are all typed A.
        Add("itemsites", "ItemSites", qbTableName.ItemSites, 1, False, False, False, False, False, False, False,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S ItemInvAssemblyRef_ListID:I " &
            "ItemInvAssemblyRef_FullName:S ItemInventoryRef_ListID:I ItemInventoryRef_FullName:S " &
            "InvSiteRef_ListID:I InvSiteRef_FullName:S InvSiteLocRef_ListID:I InvSiteLocRef_FullName:S " &
            "ReorderLevel:A QuantityOnHand:A QuantityOnPurchaseOrders:A QuantityOnSalesOrders:A " &
            "QuantityToBeBuiltByPendingBuildTxns:A QuantityRequiredByPendingBuildTxns:A " &
            "QuantityOnPendingTransfers:A AssemblyBuildPoint:A UserData:S LSData:S Operation:S")
        ' Data extensions and every write allowed; SpecialItemType is typed S.
        Add("itemsubtotal", "ItemSubtotal", qbTableName.ItemSubtotal, 1, False, False, False, True, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S BarCodeValue:S IsActive:B ItemDesc:S " &
            "SpecialItemType:S ExternalGUID:S UserData:S LSData:S Operation:S")
        ' Enum value qbJobType. Insert and delete allowed, update not, with the tree columns
        ' FullName, ParentRef and Sublevel.
        Add("jobtype", "JobType", qbTableName.qbJobType, 1, False, False, False, False, True, False, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S FullName:S IsActive:B ParentRef_ListID:I " &
            "ParentRef_FullName:S Sublevel:N UserData:S LSData:S Operation:S")
        ' QuickBooks name LinkedTxn. TxnID is typed I, Amount A and TxnDate D.
        Add("linkedtxnret", "LinkedTxn", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnID:I TxnType:S TxnDate:D RefNumber:S LinkType:S Amount:A PARENT_IDKEY:I SeqNum:N")
        ' A list table with every write allowed and no data extensions. OtherNameAddress is stored
        ' as ten flat columns.
        Add("othername", "OtherName", qbTableName.OtherName, 1, False, False, False, False, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B CompanyName:S Salutation:S " &
            "FirstName:S MiddleName:S LastName:S Suffix:S OtherNameAddress_Addr1:S OtherNameAddress_Addr2:S " &
            "OtherNameAddress_Addr3:S OtherNameAddress_Addr4:S OtherNameAddress_Addr5:S OtherNameAddress_City:S " &
            "OtherNameAddress_State:S OtherNameAddress_PostalCode:S OtherNameAddress_Country:S " &
            "OtherNameAddress_Note:S Phone:S Mobile:S Pager:S AltPhone:S Fax:S Email:S Contact:S AltContact:S " &
            "AccountNumber:S Notes:S ExternalGUID:S UserData:S LSData:S Operation:S")
        ' Insert and delete allowed, update not; PaymentMethodType is typed S.
        Add("paymentmethod", "PaymentMethod", qbTableName.PaymentMethod, 1, False, False, False, False, True, False, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B PaymentMethodType:S " &
            "UserData:S LSData:S Operation:S")
        ' SelectableVersion 1 with every write flag False. It holds an expense and a liability
        ' account reference.
        Add("payrollitemnonwage", "PayrollItemNonWage", qbTableName.PayrollItemNonWage, 1, False, False, False, False, False, False, False,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B NonWageType:S " &
            "ExpenseAccountRef_ListID:I ExpenseAccountRef_FullName:S LiabilityAccountRef_ListID:I " &
            "LiabilityAccountRef_FullName:S UserData:S LSData:S Operation:S")
        ' Insert and delete allowed, update not. It holds one expense account reference.
        Add("payrollitemwage", "PayrollItemWage", qbTableName.PayrollItemWage, 1, False, False, False, False, True, False, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B WageType:S " &
            "ExpenseAccountRef_ListID:I ExpenseAccountRef_FullName:S UserData:S LSData:S Operation:S")
        ' QuickBooks name PrefillAccountRef. It holds ListID and FullName with the two child keys.
        Add("prefillaccountret", "PrefillAccountRef", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "ListID:I FullName:S PARENT_IDKEY:I SeqNum:N")
        ' Enum value qbPriceLevel, with every write allowed; PriceLevelFixedPercentage is typed P.
        Add("pricelevel", "PriceLevel", qbTableName.qbPriceLevel, 1, False, False, False, False, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B PriceLevelType:S " &
            "PriceLevelFixedPercentage:P CurrencyRef_ListID:I CurrencyRef_FullName:S UserData:S LSData:S " &
            "Operation:S")
        ' A child table of per-item prices: CustomPrice is typed A, while CustomPricePercent and
        ' AdjustPercentage are P.
        Add("pricelevelperitemret", "PriceLevelPerItemRet", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "ItemRef_ListID:I ItemRef_FullName:S CustomPrice:A CustomPricePercent:P AdjustPercentage:P " &
            "AdjustRelativeTo:S PARENT_IDKEY:I SeqNum:N")
        ' Every flag True. It holds vendor and ship address blocks, ExpectedDate, VendorMsg and
        ' the IsManuallyClosed and IsFullyReceived flags.
        Add("purchaseorder", "PurchaseOrder", qbTableName.PurchaseOrder, 1, True, True, True, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N VendorRef_ListID:I " &
            "VendorRef_FullName:S ClassRef_ListID:I ClassRef_FullName:S InvSiteRef_ListID:I InvSiteRef_FullName:S " &
            "InvSiteLocRef_ListID:I InvSiteLocRef_FullName:S ShipToEntityRef_ListID:I ShipToEntityRef_FullName:S " &
            "TemplateRef_ListID:I TemplateRef_FullName:S TxnDate:D RefNumber:S VendorAddress_Addr1:S " &
            "VendorAddress_Addr2:S VendorAddress_Addr3:S VendorAddress_Addr4:S VendorAddress_Addr5:S " &
            "VendorAddress_City:S VendorAddress_State:S VendorAddress_PostalCode:S VendorAddress_Country:S " &
            "VendorAddress_Note:S ShipAddress_Addr1:S ShipAddress_Addr2:S ShipAddress_Addr3:S ShipAddress_Addr4:S " &
            "ShipAddress_Addr5:S ShipAddress_City:S ShipAddress_State:S ShipAddress_PostalCode:S " &
            "ShipAddress_Country:S ShipAddress_Note:S TermsRef_ListID:I TermsRef_FullName:S DueDate:D " &
            "ExpectedDate:D ShipMethodRef_ListID:I ShipMethodRef_FullName:S FOB:S TotalAmount:A " &
            "CurrencyRef_ListID:I CurrencyRef_FullName:S ExchangeRate:A TotalAmountInHomeCurrency:A Memo:S " &
            "VendorMsg:S IsToBePrinted:B IsToBeEmailed:B IsTaxIncluded:B SalesTaxCodeRef_ListID:I " &
            "SalesTaxCodeRef_FullName:S Other1:S Other2:S IsManuallyClosed:B IsFullyReceived:B ExternalGUID:S " &
            "CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S " &
            "CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S " &
            "CustomField13:S CustomField14:S CustomField15:S UserData:S LSData:S Operation:S")
        ' A group-line child table with ServiceDate, and GroupPARENT_IDKEY between PARENT_IDKEY
        ' and SeqNum.
        Add("purchaseorderlinegroupret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemGroupRef_ListID:I ItemGroupRef_FullName:S Desc:S Quantity:A IsPrintItemsInGroup:B " &
            "TotalAmount:A ServiceDate:D CustomField1:S CustomField2:S CustomField3:S CustomField4:S " &
            "CustomField5:S CustomField6:S CustomField7:S CustomField8:S CustomField9:S CustomField10:S " &
            "CustomField11:S CustomField12:S CustomField13:S CustomField14:S CustomField15:S PARENT_IDKEY:I " &
            "GroupPARENT_IDKEY:I SeqNum:N")
        ' It has InvSiteLocRef but no InvSiteRef. ReceivedQuantity and UnbilledQuantity are typed
        ' A.
        Add("purchaseorderlineret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemRef_ListID:I ItemRef_FullName:S ManufacturerPartNumber:S Desc:S Quantity:A " &
            "UnitOfMeasure:S OverrideUOMSetRef_ListID:I OverrideUOMSetRef_FullName:S Rate:A ClassRef_ListID:I " &
            "ClassRef_FullName:S Amount:A CustomerRef_ListID:I CustomerRef_FullName:S ServiceDate:D " &
            "SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S ReceivedQuantity:A IsBilled:B Other1:S Other2:S " &
            "IsManuallyClosed:B UnbilledQuantity:A InvSiteLocRef_ListID:I InvSiteLocRef_FullName:S CustomField1:S " &
            "CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S CustomField7:S " &
            "CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S CustomField13:S " &
            "CustomField14:S CustomField15:S PARENT_IDKEY:I GroupPARENT_IDKEY:I SeqNum:N")
        ' Every flag True. UnusedPayment and UnusedCredits are typed A, and the card columns are
        ' stored flat as on arrefundcreditcard.
        Add("receivepayment", "ReceivePayment", qbTableName.ReceivePayment, 1, True, True, True, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N CustomerRef_ListID:I " &
            "CustomerRef_FullName:S ARAccountRef_ListID:I ARAccountRef_FullName:S TxnDate:D RefNumber:S " &
            "TotalAmount:A CurrencyRef_ListID:I CurrencyRef_FullName:S ExchangeRate:A TotalAmountInHomeCurrency:A " &
            "PaymentMethodRef_ListID:I PaymentMethodRef_FullName:S Memo:S DepositToAccountRef_ListID:I " &
            "DepositToAccountRef_FullName:S UnusedPayment:A UnusedCredits:A CCTII_CreditCardNumber:S " &
            "CCTII_ExpirationMonth:N CCTII_ExpirationYear:N CCTII_NameOnCard:S CCTII_CreditCardAddress:S " &
            "CCTII_CreditCardPostalCode:S CCTII_CommercialCardCode:S CCTII_TransactionMode:S " &
            "CCTII_CreditCardTxnType:S CCTRI_ResultCode:N CCTRI_ResultMessage:S CCTRI_CreditCardTransID:S " &
            "CCTRI_MerchantAccountNumber:S CCTRI_AuthorizationCode:S CCTRI_AVSStreet:S CCTRI_AVSZip:S " &
            "CCTRI_CardSecurityCodeMatch:S CCTRI_ReconBatchID:S CCTRI_PaymentGroupingCode:N CCTRI_PaymentStatus:S " &
            "CCTRI_TxnAuthorizationTime:T CCTRI_TxnAuthorizationStamp:N CCTRI_ClientTransID:S ExternalGUID:S " &
            "CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S " &
            "CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S " &
            "CustomField13:S CustomField14:S CustomField15:S UserData:S LSData:S Operation:S")
        ' SelectableVersion 1 and IsTxn True, every other flag False. It has no TimeCreated,
        ' TimeModified or EditSequence, and its TxnLineID is typed I.
        Add("receivepaymenttodeposit", "ReceivePaymentToDeposit", qbTableName.ReceivePaymentToDeposit, 1, True, False, False, False, False, False, False,
            "TxnID:I TxnLineID:I TxnType:S CustomerRef_ListID:I CustomerRef_FullName:S TxnDate:D RefNumber:S " &
            "Amount:A CurrencyRef_ListID:I CurrencyRef_FullName:S ExchangeRate:A AmountInHomeCurrency:A " &
            "Operation:S")
        ' QuickBooks name RelatedUnit; ConversionRatio is typed A.
        Add("relatedunitret", "RelatedUnit", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "Name:S Abbreviation:S ConversionRatio:A PARENT_IDKEY:I SeqNum:N")
        ' Every flag True. IsManuallyClosed and IsFullyInvoiced are its status flags, both typed
        ' B.
        Add("salesorder", "SalesOrder", qbTableName.SalesOrder, 1, True, True, True, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N CustomerRef_ListID:I " &
            "CustomerRef_FullName:S ClassRef_ListID:I ClassRef_FullName:S TemplateRef_ListID:I " &
            "TemplateRef_FullName:S TxnDate:D RefNumber:S BillAddress_Addr1:S BillAddress_Addr2:S " &
            "BillAddress_Addr3:S BillAddress_Addr4:S BillAddress_Addr5:S BillAddress_City:S BillAddress_State:S " &
            "BillAddress_PostalCode:S BillAddress_Country:S BillAddress_Note:S ShipAddress_Addr1:S " &
            "ShipAddress_Addr2:S ShipAddress_Addr3:S ShipAddress_Addr4:S ShipAddress_Addr5:S ShipAddress_City:S " &
            "ShipAddress_State:S ShipAddress_PostalCode:S ShipAddress_Country:S ShipAddress_Note:S PONumber:S " &
            "TermsRef_ListID:I TermsRef_FullName:S DueDate:D SalesRepRef_ListID:I SalesRepRef_FullName:S FOB:S " &
            "ShipDate:D ShipMethodRef_ListID:I ShipMethodRef_FullName:S Subtotal:A ItemSalesTaxRef_ListID:I " &
            "ItemSalesTaxRef_FullName:S SalesTaxPercentage:P SalesTaxTotal:A TotalAmount:A CurrencyRef_ListID:I " &
            "CurrencyRef_FullName:S ExchangeRate:A TotalAmountInHomeCurrency:A IsManuallyClosed:B " &
            "IsFullyInvoiced:B Memo:S CustomerMsgRef_ListID:I CustomerMsgRef_FullName:S IsToBePrinted:B " &
            "IsToBeEmailed:B IsTaxIncluded:B CustSalesTaxCodeRef_ListID:I CustSalesTaxCodeRef_FullName:S Other:S " &
            "ExternalGUID:S CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S " &
            "CustomField6:S CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S " &
            "CustomField12:S CustomField13:S CustomField14:S CustomField15:S UserData:S LSData:S Operation:S")
        ' A group-line child table ending with PARENT_IDKEY, GroupPARENT_IDKEY and SeqNum. It
        ' lacks the UnitOfMeasure columns that the estimate and invoice group tables hold.
        Add("salesorderlinegroupret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemGroupRef_ListID:I ItemGroupRef_FullName:S Desc:S Quantity:A IsPrintItemsInGroup:B " &
            "TotalAmount:A CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S " &
            "CustomField6:S CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S " &
            "CustomField12:S CustomField13:S CustomField14:S CustomField15:S PARENT_IDKEY:I GroupPARENT_IDKEY:I " &
            "SeqNum:N")
        ' Invoiced is typed A and IsManuallyClosed B.
        Add("salesorderlineret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemRef_ListID:I ItemRef_FullName:S Desc:S Quantity:A UnitOfMeasure:S " &
            "OverrideUOMSetRef_ListID:I OverrideUOMSetRef_FullName:S Rate:A RatePercent:P ClassRef_ListID:I " &
            "ClassRef_FullName:S Amount:A InvSiteRef_ListID:I InvSiteRef_FullName:S InvSiteLocRef_ListID:I " &
            "InvSiteLocRef_FullName:S SerialNumber:S LotNumber:S SalesTaxCodeRef_ListID:I " &
            "SalesTaxCodeRef_FullName:S Invoiced:A IsManuallyClosed:B Other1:S Other2:S CustomField1:S " &
            "CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S CustomField7:S " &
            "CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S CustomField13:S " &
            "CustomField14:S CustomField15:S PARENT_IDKEY:I GroupPARENT_IDKEY:I SeqNum:N")
        ' Line items and data extensions but no linked transactions, with all writes allowed. Here
        ' UserData comes before Other and ExternalGUID, which the other sales tables list before
        ' their custom fields.
        Add("salesreceipt", "SalesReceipt", qbTableName.SalesReceipt, 1, True, True, False, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N CustomerRef_ListID:I " &
            "CustomerRef_FullName:S ClassRef_ListID:I ClassRef_FullName:S TemplateRef_ListID:I " &
            "TemplateRef_FullName:S TxnDate:D RefNumber:S BillAddress_Addr1:S BillAddress_Addr2:S " &
            "BillAddress_Addr3:S BillAddress_Addr4:S BillAddress_Addr5:S BillAddress_City:S BillAddress_State:S " &
            "BillAddress_PostalCode:S BillAddress_Country:S BillAddress_Note:S ShipAddress_Addr1:S " &
            "ShipAddress_Addr2:S ShipAddress_Addr3:S ShipAddress_Addr4:S ShipAddress_Addr5:S ShipAddress_City:S " &
            "ShipAddress_State:S ShipAddress_PostalCode:S ShipAddress_Country:S ShipAddress_Note:S IsPending:B " &
            "CheckNumber:S PaymentMethodRef_ListID:I PaymentMethodRef_FullName:S DueDate:D SalesRepRef_ListID:I " &
            "SalesRepRef_FullName:S ShipDate:D ShipMethodRef_ListID:I ShipMethodRef_FullName:S FOB:S Subtotal:A " &
            "ItemSalesTaxRef_ListID:I ItemSalesTaxRef_FullName:S SalesTaxPercentage:P SalesTaxTotal:A " &
            "TotalAmount:A CurrencyRef_ListID:I CurrencyRef_FullName:S ExchangeRate:A TotalAmountInHomeCurrency:A " &
            "Memo:S CustomerMsgRef_ListID:I CustomerMsgRef_FullName:S IsToBePrinted:B IsToBeEmailed:B " &
            "IsTaxIncluded:B CustSalesTaxCodeRef_ListID:I CustSalesTaxCodeRef_FullName:S " &
            "DepositToAccountRef_ListID:I DepositToAccountRef_FullName:S CCTII_CreditCardNumber:S " &
            "CCTII_ExpirationMonth:N CCTII_ExpirationYear:N CCTII_NameOnCard:S CCTII_CreditCardAddress:S " &
            "CCTII_CreditCardPostalCode:S CCTII_CommercialCardCode:S CCTII_TransactionMode:S " &
            "CCTII_CreditCardTxnType:S CCTRI_ResultCode:N CCTRI_ResultMessage:S CCTRI_CreditCardTransID:S " &
            "CCTRI_MerchantAccountNumber:S CCTRI_AuthorizationCode:S CCTRI_AVSStreet:S CCTRI_AVSZip:S " &
            "CCTRI_CardSecurityCodeMatch:S CCTRI_ReconBatchID:S CCTRI_PaymentGroupingCode:N CCTRI_PaymentStatus:S " &
            "CCTRI_TxnAuthorizationTime:T CCTRI_TxnAuthorizationStamp:N CCTRI_ClientTransID:S CustomField1:S " &
            "CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S CustomField7:S " &
            "CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S CustomField13:S " &
            "CustomField14:S CustomField15:S UserData:S Other:S ExternalGUID:S LSData:S Operation:S")
        ' A group-line child table with UnitOfMeasure, ServiceDate and GroupPARENT_IDKEY.
        Add("salesreceiptlinegroupret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemGroupRef_ListID:I ItemGroupRef_FullName:S Desc:S Quantity:A UnitOfMeasure:S " &
            "OverrideUOMSetRef_ListID:I OverrideUOMSetRef_FullName:S IsPrintItemsInGroup:B TotalAmount:A " &
            "ServiceDate:D CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S " &
            "CustomField6:S CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S " &
            "CustomField12:S CustomField13:S CustomField14:S CustomField15:S PARENT_IDKEY:I GroupPARENT_IDKEY:I " &
            "SeqNum:N")
        ' Card columns are stored per line here too. The key columns end the list as PARENT_IDKEY,
        ' GroupPARENT_IDKEY and SeqNum.
        Add("salesreceiptlineret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemRef_ListID:I ItemRef_FullName:S Desc:S Quantity:A UnitOfMeasure:S " &
            "OverrideUOMSetRef_ListID:I OverrideUOMSetRef_FullName:S Rate:A RatePercent:P ClassRef_ListID:I " &
            "ClassRef_FullName:S Amount:A TaxAmount:A InvSiteRef_ListID:I InvSiteRef_FullName:S " &
            "InvSiteLocRef_ListID:I InvSiteLocRef_FullName:S SerialNumber:S LotNumber:S ServiceDate:D " &
            "SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S Other1:S Other2:S CCTII_CreditCardNumber:S " &
            "CCTII_ExpirationMonth:N CCTII_ExpirationYear:N CCTII_NameOnCard:S CCTII_CreditCardAddress:S " &
            "CCTII_CreditCardPostalCode:S CCTII_CommercialCardCode:S CCTII_TransactionMode:S " &
            "CCTII_CreditCardTxnType:S CCTRI_ResultCode:N CCTRI_ResultMessage:S CCTRI_CreditCardTransID:S " &
            "CCTRI_MerchantAccountNumber:S CCTRI_AuthorizationCode:S CCTRI_AVSStreet:S CCTRI_AVSZip:S " &
            "CCTRI_CardSecurityCodeMatch:S CCTRI_ReconBatchID:S CCTRI_PaymentGroupingCode:N CCTRI_PaymentStatus:S " &
            "CCTRI_TxnAuthorizationTime:T CCTRI_TxnAuthorizationStamp:N CCTRI_ClientTransID:S CustomField1:S " &
            "CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S CustomField7:S " &
            "CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S CustomField13:S " &
            "CustomField14:S CustomField15:S PARENT_IDKEY:I GroupPARENT_IDKEY:I SeqNum:N")
        ' Every write allowed. It has Initial and SalesRepEntityRef but no Name column.
        Add("salesrep", "SalesRep", qbTableName.SalesRep, 1, False, False, False, False, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Initial:S IsActive:B SalesRepEntityRef_ListID:I " &
            "SalesRepEntityRef_FullName:S UserData:S LSData:S Operation:S")
        ' Every write allowed. It refers to a purchase tax item and a sales tax item and uses
        ' Desc.
        Add("salestaxcode", "SalesTaxCode", qbTableName.SalesTaxCode, 1, False, False, False, False, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B IsTaxable:B Desc:S " &
            "ItemPurchaseTaxRef_ListID:I ItemPurchaseTaxRef_FullName:S ItemSalesTaxRef_ListID:I " &
            "ItemSalesTaxRef_FullName:S UserData:S LSData:S Operation:S")
        ' Enum value qbSalesTaxPaymentCheck. A transaction with line items but no linked
        ' transactions or data extensions, with all writes allowed.
        Add("salestaxpaymentcheck", "SalesTaxPaymentCheck", qbTableName.qbSalesTaxPaymentCheck, 1, True, True, False, False, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N PayeeEntityRef_ListID:I " &
            "PayeeEntityRef_FullName:S TxnDate:D BankAccountRef_ListID:I BankAccountRef_FullName:S Amount:A " &
            "RefNumber:S Memo:S Address_Addr1:S Address_Addr2:S Address_Addr3:S Address_Addr4:S Address_Addr5:S " &
            "Address_City:S Address_State:S Address_PostalCode:S Address_Country:S Address_Note:S IsToBePrinted:B " &
            "ExternalGUID:S UserData:S LSData:S Operation:S")
        ' QuickBooks name SalesTaxPaymentCheckLineRet; Amount and TaxAmount are typed A.
        Add("salestaxpaymentchecklineret", "SalesTaxPaymentCheckLineRet", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemSalesTaxRef_ListID:I ItemSalesTaxRef_FullName:S Amount:A TaxAmount:A PARENT_IDKEY:I " &
            "SeqNum:N")
        ' Insert and delete allowed, update not. It has the same six data columns as customermsg.
        Add("shipmethod", "ShipMethod", qbTableName.ShipMethod, 1, False, False, False, False, True, False, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B UserData:S LSData:S " &
            "Operation:S")
        ' No QuickBooks name. Its address fields are unprefixed (Addr1, City, Notes), and
        ' DefaultShipTo is typed B.
        Add("shiptoaddressret", "", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "Name:S Addr1:S Addr2:S Addr3:S Addr4:S Addr5:S City:S State:S PostalCode:S Country:S Notes:S " &
            "DefaultShipTo:B PARENT_IDKEY:I SeqNum:N")
        ' Like datedriventerms: SelectableVersion 1 and an Operation column, but no QuickBooks
        ' name, UnknownType, and LSData without UserData.
        Add("standardterms", "", qbTableName.UnknownType, 1, False, False, False, False, False, False, False,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B StdDueDays:N " &
            "StdDiscountDays:N DiscountPct:P LSData:S Operation:S")
        ' Enum value TemplateQuery, with SelectableVersion 1 and every write flag False.
        Add("template", "Template", qbTableName.TemplateQuery, 1, False, False, False, False, False, False, False,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B TemplateType:S UserData:S " &
            "LSData:S Operation:S")
        ' QuickBooks name Terms, enum value qbTerms. It has six columns, TableName among them, and
        ' every write flag False.
        Add("terms", "Terms", qbTableName.qbTerms, 1, False, False, False, False, False, False, False,
            "ListID:I Name:S TableName:S UserData:S LSData:S Operation:S")
        ' A transaction with no line items, linked transactions or data extensions, with all
        ' writes allowed. Duration is typed S and Rate A.
        Add("timetracking", "TimeTracking", qbTableName.TimeTracking, 1, True, False, False, False, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N TxnDate:D EntityRef_ListID:I " &
            "EntityRef_FullName:S CustomerRef_ListID:I CustomerRef_FullName:S ItemServiceRef_ListID:I " &
            "ItemServiceRef_FullName:S Rate:A Duration:S ClassRef_ListID:I ClassRef_FullName:S " &
            "PayrollItemWageRef_ListID:I PayrollItemWageRef_FullName:S Notes:S IsBillable:B IsBilled:B " &
            "BillableStatus:S ExternalGUID:S UserData:S LSData:S Operation:S")
        ' A list table with every write allowed. ReminderDate is typed D and ReminderTime S.
        Add("todo", "ToDo", qbTableName.ToDo, 1, False, False, False, False, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Notes:S Type:S Priority:S IsActive:B IsDone:B " &
            "ReminderDate:D ReminderTime:S CustomerRef_ListID:I CustomerRef_FullName:S EmployeeRef_ListID:I " &
            "EmployeeRef_FullName:S LeadRef_ListID:I LeadRef_FullName:S VendorRef_ListID:I VendorRef_FullName:S " &
            "UserData:S LSData:S Operation:S")
        ' IsTxn True and every other flag False. It has TxnLineID but no EditSequence or
        ' TxnNumber.
        Add("transaction", "Transaction", qbTableName.Transaction, 1, True, False, False, False, False, False, False,
            "TxnID:I TimeCreated:T TimeModified:T TxnType:S TxnLineID:I EntityRef_ListID:I EntityRef_FullName:S " &
            "AccountRef_ListID:I AccountRef_FullName:S TxnDate:D RefNumber:S Amount:A CurrencyRef_ListID:I " &
            "CurrencyRef_FullName:S ExchangeRate:A AmountInHomeCurrency:A Memo:S UserData:S LSData:S Operation:S")
        ' A transaction with every write allowed and no line items. FromAccountBalance and
        ' ToAccountBalance are typed A.
        Add("transfer", "Transfer", qbTableName.Transfer, 1, True, False, False, False, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N TxnDate:D " &
            "TransferFromAccountRef_ListID:I TransferFromAccountRef_FullName:S FromAccountBalance:A " &
            "TransferToAccountRef_ListID:I TransferToAccountRef_FullName:S ToAccountBalance:A ClassRef_ListID:I " &
            "ClassRef_FullName:S Amount:A Memo:S UserData:S LSData:S Operation:S")
        ' A transaction with line items but no linked transactions or data extensions, with all
        ' writes allowed. It holds from and to site and site-location references.
        Add("transferinventory", "TransferInventory", qbTableName.TransferInventory, 1, True, True, False, False, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N TxnDate:D RefNumber:S " &
            "FromInvSiteRef_ListID:I FromInvSiteRef_FullName:S ToInvSiteRef_ListID:I ToInvSiteRef_FullName:S " &
            "FromInvSiteLocRef_ListID:I FromInvSiteLocRef_FullName:S ToInvSiteLocRef_ListID:I " &
            "ToInvSiteLocRef_FullName:S Memo:S ExternalGUID:S UserData:S LSData:S Operation:S")
        ' QuickBooks name TransferInventoryLineRet; QuantityTransferred is typed A.
        Add("transferinventorylineret", "TransferInventoryLineRet", qbTableName.UnknownType, 0, False, False, False, False, False, False, False,
            "TxnLineID:I ItemRef_ListID:I ItemRef_FullName:S QuantityTransferred:A SerialNumber:S LotNumber:S " &
            "FromInvSiteLocRef_ListID:I FromInvSiteLocRef_FullName:S ToInvSiteLocRef_ListID:I " &
            "ToInvSiteLocRef_FullName:S PARENT_IDKEY:I SeqNum:N")
        ' Insert is the only allowed write.
        Add("unitofmeasureset", "UnitOfMeasureSet", qbTableName.UnitOfMeasureSet, 1, False, False, False, False, True, False, False,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B UnitOfMeasureType:S " &
            "BaseUnitName:S BaseUnitAbbreviation:S UserData:S LSData:S Operation:S")
        ' Every write allowed. It uses Desc for its text column.
        Add("vehicle", "Vehicle", qbTableName.Vehicle, 1, False, False, False, False, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B Desc:S UserData:S LSData:S " &
            "Operation:S")
        ' QuickBooks name VehicleMileage, enum value VehicleMileages. A transaction with insert
        ' and delete allowed but not update. The odometer readings and TotalMiles are typed A.
        Add("vehiclemileage", "VehicleMileage", qbTableName.VehicleMileages, 1, True, False, False, False, True, False, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S VehicleRef_ListID:I VehicleRef_FullName:S " &
            "CustomerRef_ListID:I CustomerRef_FullName:S ItemRef_ListID:I ItemRef_FullName:S ClassRef_ListID:I " &
            "ClassRef_FullName:S TripStartDate:D TripEndDate:D OdometerStart:A OdometerEnd:A TotalMiles:A Notes:S " &
            "BillableStatus:S StandardMileageRate:A StandardMileageTotalAmount:A BillableRate:A BillableAmount:A " &
            "UserData:S LSData:S Operation:S")
        ' A list table with data extensions and every write allowed. It holds vendor and ship
        ' address blocks and the sales-tax columns flat on the row.
        Add("vendor", "Vendor", qbTableName.Vendor, 1, False, False, False, True, True, True, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S IsActive:B ClassRef_ListID:I " &
            "ClassRef_FullName:S IsTaxAgency:B CompanyName:S Salutation:S FirstName:S MiddleName:S LastName:S " &
            "JobTitle:S VendorAddress_Addr1:S VendorAddress_Addr2:S VendorAddress_Addr3:S VendorAddress_Addr4:S " &
            "VendorAddress_Addr5:S VendorAddress_City:S VendorAddress_State:S VendorAddress_PostalCode:S " &
            "VendorAddress_Country:S VendorAddress_Note:S ShipAddress_Addr1:S ShipAddress_Addr2:S " &
            "ShipAddress_Addr3:S ShipAddress_Addr4:S ShipAddress_Addr5:S ShipAddress_City:S ShipAddress_State:S " &
            "ShipAddress_PostalCode:S ShipAddress_Country:S ShipAddress_Note:S Phone:S Mobile:S Pager:S " &
            "AltPhone:S Fax:S Email:S Cc:S Contact:S AltContact:S NameOnCheck:S AccountNumber:S Notes:S " &
            "VendorTypeRef_ListID:I VendorTypeRef_FullName:S TermsRef_ListID:I TermsRef_FullName:S CreditLimit:A " &
            "VendorTaxIdent:S IsVendorEligibleFor1099:B Balance:A BillingRateRef_ListID:I " &
            "BillingRateRef_FullName:S ExternalGUID:S SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S " &
            "OpenBalanceDate:D CurrencyRef_ListID:I CurrencyRef_FullName:S SalesTaxCountry:S IsSalesTaxAgency:B " &
            "SalesTaxReturnRef_ListID:I SalesTaxReturnRef_FullName:S TaxRegistrationNumber:S ReportingPeriod:S " &
            "IsTaxTrackedOnPurchases:B TaxOnPurchasesAccountRef_ListID:I TaxOnPurchasesAccountRef_FullName:S " &
            "IsTaxTrackedOnSales:B TaxOnSalesAccountRef_ListID:I TaxOnSalesAccountRef_FullName:S IsTaxOnTax:B " &
            "CustomField1:S CustomField2:S CustomField3:S CustomField4:S CustomField5:S CustomField6:S " &
            "CustomField7:S CustomField8:S CustomField9:S CustomField10:S CustomField11:S CustomField12:S " &
            "CustomField13:S CustomField14:S CustomField15:S UserData:S LSData:S Operation:S")
        ' Every flag True. CreditAmount is held in both currencies, beside OpenAmount.
        Add("vendorcredit", "VendorCredit", qbTableName.VendorCredit, 1, True, True, True, True, True, True, True,
            "TxnID:I TimeCreated:T TimeModified:T EditSequence:S TxnNumber:N VendorRef_ListID:I " &
            "VendorRef_FullName:S APAccountRef_ListID:I APAccountRef_FullName:S IsTaxIncluded:B " &
            "SalesTaxCodeRef_ListID:I SalesTaxCodeRef_FullName:S TxnDate:D CreditAmount:A CurrencyRef_ListID:I " &
            "CurrencyRef_FullName:S ExchangeRate:A CreditAmountInHomeCurrency:A RefNumber:S Memo:S OpenAmount:A " &
            "ExternalGUID:S UserData:S LSData:S Operation:S")
        ' Insert and delete allowed, update not, with the tree columns FullName, ParentRef and
        ' Sublevel.
        Add("vendortype", "VendorType", qbTableName.VendorType, 1, False, False, False, False, True, False, True,
            "ListID:I TimeCreated:T TimeModified:T EditSequence:S Name:S FullName:S IsActive:B ParentRef_ListID:I " &
            "ParentRef_FullName:S Sublevel:N UserData:S LSData:S Operation:S")
    End Sub

    ''' <summary>
    ''' Builds one QBTable from its arguments and appends it. Nothing checks for a repeated name, so
    ''' a second entry with the same database name would be hidden from GetTableByTableNameDB by the
    ''' first.
    ''' </summary>
    Private Sub Add(tableNameDB As String, tableNameQB As String, tableNameEnumValue As qbTableName, selectableVersion As Integer,
                    isTxn As Boolean, hasLineItems As Boolean, hasLinkedTxns As Boolean, hasDataExts As Boolean,
                    insertAllows As Boolean, updateAllows As Boolean, deleteAllows As Boolean, columns As String)
        ' The object initializer copies each argument onto the property of the same name. Columns
        ' starts as the empty list that the property creates.
        Dim table As New QBTable With {.TableNameDB = tableNameDB, .TableNameQB = tableNameQB, .TableNameEnumValue = tableNameEnumValue,
            .SelectableVersion = selectableVersion, .IsTxn = isTxn, .HasLineItems = hasLineItems, .HasLinkedTxns = hasLinkedTxns,
            .HasDataExts = hasDataExts, .InsertAllows = insertAllows, .UpdateAllows = updateAllows, .DeleteAllows = deleteAllows}
        ' Splits on single spaces only. A double or trailing space gives an empty token, which has
        ' no type part and throws IndexOutOfRangeException at parts(1).
        For Each column As String In columns.Split(" "c)
            ' "ListID:I" gives the parts "ListID" and "I", so a column name must not contain a
            ' colon.
            Dim parts() As String = column.Split(":"c)
            ' The letter goes through columnTypes, so "ListID:I" becomes ("ListID", IDTYPE). An
            ' unknown letter throws KeyNotFoundException, and since the constructor calls this,
            ' QBTables is then not built.
            table.Columns.Add((parts(0), columnTypes(parts(1))))
        Next
        ' Appended last, so catalogue order is call order.
        tableList.Add(table)
    End Sub

    Public Function GetTableList() As List(Of QBTable)
        ' Returns the catalogue list itself, not a copy. A caller that adds or removes entries
        ' changes what the lookups below find.
        Return tableList
    End Function

    ''' <summary>
    ''' The table of that database name, or Nothing.
    ''' </summary>
    Public Function GetTableByTableNameDB(_tableNameDB As String) As QBTable
        ' Find walks the list in order and returns the first table whose name is equal, or Nothing
        ' when none is.
        Return tableList.Find(Function(t) t.TableNameDB = _tableNameDB)
    End Function

    ''' <summary>
    ''' The table of that qbTableName, or Nothing.
    ''' </summary>
    Public Function GetTableByTableNameEnumValue(_tableNameEnumValue As qbTableName) As QBTable
        ' Many tables share UnknownType, so asking for it returns the first one added,
        ' additionalcontactret. Values that no entry carries, such as Budget, give Nothing.
        Return tableList.Find(Function(t) t.TableNameEnumValue = _tableNameEnumValue)
    End Function

End Class
