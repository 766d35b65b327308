Imports Enumerations
Imports System.XML
Imports SDKDatabase
Imports System.Data.SqlClient

''' <summary>
''' Facade over the sync library: it owns one handler object per QuickBooks table and relays their
''' record, status and cancel events through its own events. Connection and sync state live in
''' shared fields such as gDatabaseSchema, gConfig and the oConn* connections, so each method works
''' on whichever database was selected last.
''' </summary>
Public Class QBInterface

#Region "Tables"

    ''' <summary>
    ''' All QB functions related to Company table.
    ''' </summary>
    Public WithEvents company As New Company

    ''' <summary>
    ''' All QB functions related to Class table.
    ''' </summary>
    Public WithEvents _class As New Classes

    ''' <summary>
    ''' All QB functions related to ReceivePaymentsToDeposit table.
    ''' </summary>
    Public WithEvents receivePaymenttoDeposit As New ReceivePaymentToDeposits

    ''' <summary>
    ''' All QB functions related to VendorTypes table.
    ''' </summary>
    Public WithEvents vendorType As New VendorTypes

    ''' <summary>
    ''' All QB functions related to InventorySites table.
    ''' </summary>
    Public WithEvents inventorySite As New InventorySites

    ''' <summary>
    ''' All QB functions related to BillingRates table.
    ''' </summary>
    Public WithEvents billingRate As New BillingRates

    ''' <summary>
    ''' All QB functions related to UnitOfMeasureSets table.
    ''' </summary>
    Public WithEvents unitOfMeasureSet As New UnitOfMeasureSets

    ''' <summary>
    ''' All QB functions related to Currencies table.
    ''' </summary>
    Public WithEvents currency As New Currencies

    ''' <summary>
    ''' All QB functions related to DataExtDefs table.
    ''' </summary>
    Public WithEvents dataExtDef As New DataExtDefs

    ''' <summary>
    ''' All QB functions related to Vehicles table.
    ''' </summary>
    Public WithEvents vehicle As New Vehicles

    ''' <summary>
    ''' All QB functions related to PriceLevels table.
    ''' </summary>
    Public WithEvents priceLevel As New PriceLevels

    ''' <summary>
    ''' All QB functions related to ToDos table.
    ''' </summary>
    Public WithEvents toDo As New ToDos

    ''' <summary>
    ''' All QB functions related to ShipMethods table.
    ''' </summary>
    Public WithEvents shipMethod As New ShipMethods

    ''' <summary>
    ''' All QB functions related to SalesReps table.
    ''' </summary>
    Public WithEvents salesRep As New SalesReps

    ''' <summary>
    ''' All QB functions related to SalesTaxCodes table.
    ''' </summary>
    Public WithEvents salesTaxCode As New SalesTaxCodes

    ''' <summary>
    ''' All QB functions related to PaymentMethods table.
    ''' </summary>
    Public WithEvents paymentMethod As New PaymentMethods

    ''' <summary>
    ''' All QB functions related to PayrollItemWages table.
    ''' </summary>
    Public WithEvents payrollItemWage As New PayrollItemWages

    ''' <summary>
    ''' All QB functions related to PayrollItemNonWages table.
    ''' </summary>
    Public WithEvents payrollItemNonWage As New PayrollItemNonWages

    ''' <summary>
    ''' All QB functions related to OtherNames table.
    ''' </summary>
    Public WithEvents otherName As New OtherNames

    ''' <summary>
    ''' All QB functions related to CustomerTypes table.
    ''' </summary>
    Public WithEvents customerType As New CustomerTypes

    ''' <summary>
    ''' All QB functions related to CustomerMsgs table.
    ''' </summary>
    Public WithEvents customerMsg As New CustomerMsgs

    ''' <summary>
    ''' All QB functions related to JobTypes table.
    ''' </summary>
    Public WithEvents jobType As New JobTypes

    ''' <summary>
    ''' All QB functions related to Terms table.
    ''' </summary>
    Public WithEvents terms As New Termss

    ''' <summary>
    ''' All QB functions related to Employees table.
    ''' </summary>
    Public WithEvents employee As New Employees

    ''' <summary>
    ''' All QB functions related to Accounts table.
    ''' </summary>
    Public WithEvents account As New Accounts

    ''' <summary>
    ''' All QB functions related to Templates table.
    ''' </summary>
    Public WithEvents template As New Templates

    ''' <summary>
    ''' All QB functions related to Bills table.
    ''' </summary>
    Public WithEvents bill As New Bills

    ''' <summary>
    ''' All QB functions related to Customers table.
    ''' </summary>
    Public WithEvents customer As New Customers

    ''' <summary>
    ''' All QB functions related to Vendors table.
    ''' </summary>
    Public WithEvents vendor As New Vendors

    ''' <summary>
    ''' All QB functions related to ItemDiscounts table.
    ''' </summary>
    Public WithEvents itemDiscount As New ItemDiscounts

    ''' <summary>
    ''' All QB functions related to ItemFixedAssets table.
    ''' </summary>
    Public WithEvents itemFixedAsset As New ItemFixedAssets

    ''' <summary>
    ''' All QB functions related to ItemGroups table.
    ''' </summary>
    Public WithEvents itemGroup As New ItemGroups

    ''' <summary>
    ''' All QB functions related to ItemInventoryAssemblies table.
    ''' </summary>
    Public WithEvents itemInventoryAssembly As New ItemInventoryAssemblies

    ''' <summary>
    ''' All QB functions related to ItemInventory table.
    ''' </summary>
    Public WithEvents itemInventory As New ItemInventories

    ''' <summary>
    ''' All QB functions related to ItemNonInventories table.
    ''' </summary>
    Public WithEvents itemNonInventory As New ItemNonInventories

    ''' <summary>
    ''' All QB functions related to ItemOtherCharges table.
    ''' </summary>
    Public WithEvents itemOtherCharge As New ItemOtherCharges

    ''' <summary>
    ''' All QB functions related to ItemPayments table.
    ''' </summary>
    Public WithEvents itemPayment As New ItemPayments

    ''' <summary>
    ''' All QB functions related to ItemSalesTaxGroups table.
    ''' </summary>
    Public WithEvents itemSalesTaxGroup As New ItemSalesTaxGroups

    ''' <summary>
    ''' All QB functions related to ItemSalesTaxes table.
    ''' </summary>
    Public WithEvents itemSalesTax As New ItemSalesTaxes

    ''' <summary>
    ''' All QB functions related to ItemServices table.
    ''' </summary>
    Public WithEvents itemService As New ItemServices

    ''' <summary>
    ''' All QB functions related to ItemSites table.
    ''' </summary>
    Private WithEvents itemSites As New ItemSitess

    ''' <summary>
    ''' All QB functions related to ItemSubtotals table.
    ''' </summary>
    Public WithEvents itemSubtotal As New ItemSubtotals

    ''' <summary>
    ''' All QB functions related to ItemReceipts table.
    ''' </summary>
    Public WithEvents itemReceipt As New ItemReceipts

    ''' <summary>
    ''' All QB functions related to Invoices table.
    ''' </summary>
    Public WithEvents invoice As New Invoices

    ''' <summary>
    ''' All QB functions related to CreditMemos table.
    ''' </summary>
    Public WithEvents creditMemo As New CreditMemos

    ''' <summary>
    ''' All QB functions related to SalesReceipts table.
    ''' </summary>
    Public WithEvents salesReceipt As New SalesReceipts

    ''' <summary>
    ''' All QB functions related to SalesOrders table.
    ''' </summary>
    Public WithEvents salesOrder As New SalesOrders

    ''' <summary>
    ''' All QB functions related to PurchaseOrders table.
    ''' </summary>
    Public WithEvents purchaseOrder As New PurchaseOrders

    ''' <summary>
    ''' All QB functions related to Estimates table.
    ''' </summary>
    Public WithEvents estimate As New Estimates

    ''' <summary>
    ''' All QB functions related to CreditCardCredits table.
    ''' </summary>
    Public WithEvents creditCardCredit As New CreditCardCredits

    ''' <summary>
    ''' All QB functions related to CreditCardCharges table.
    ''' </summary>
    Public WithEvents creditCardCharge As New CreditCardCharges

    ''' <summary>
    ''' All QB functions related to Checks table.
    ''' </summary>
    Public WithEvents check As New Checks

    ''' <summary>
    ''' All QB functions related to ReceivePayments table.
    ''' </summary>
    Public WithEvents receivePayment As New ReceivePayments

    ''' <summary>
    ''' All QB functions related to SalesTaxPaymentChecks table.
    ''' </summary>
    Public WithEvents salesTaxPaymentCheck As New SalesTaxPaymentChecks

    ''' <summary>
    ''' All QB functions related to JournalEntries table.
    ''' </summary>
    Public WithEvents journalEntry As New JournalEntries

    ''' <summary>
    ''' All QB functions related to TransferInventories table.
    ''' </summary>
    Public WithEvents transferInventory As New TransferInventories

    ''' <summary>
    ''' All QB functions related to TimeTrackings table.
    ''' </summary>
    Public WithEvents timeTracking As New TimeTrackings

    ''' <summary>
    ''' All QB functions related to Transactions table.
    ''' </summary>
    Public WithEvents transaction As New Transactions

    ''' <summary>
    ''' All QB functions related to Transfers table.
    ''' </summary>
    Public WithEvents transfer As New Transfers

    ''' <summary>
    ''' All QB functions related to VehicleMileages table.
    ''' </summary>
    Public WithEvents vehicleMileage As New VehicleMileages

    ''' <summary>
    ''' All QB functions related to VendorCredits table.
    ''' </summary>
    Public WithEvents vendorCredit As New VendorCredits

    ''' <summary>
    ''' All QB functions related to InventoryAdjustments table.
    ''' </summary>
    Public WithEvents inventoryAdjustment As New InventoryAdjustments

    ''' <summary>
    ''' All QB functions related to Deposits table.
    ''' </summary>
    Public WithEvents deposit As New Deposits

    ''' <summary>
    ''' All QB functions related to Charges table.
    ''' </summary>
    Public WithEvents charge As New Charges

    ''' <summary>
    ''' All QB functions related to BuildAssembly table.
    ''' </summary>
    Public WithEvents buildAssembly As New BuildAssemblies

    ''' <summary>
    ''' All QB functions related to BillPaymentCreditCards table.
    ''' </summary>
    Public WithEvents billPaymentCreditCard As New BillPaymentCreditCards

    ''' <summary>
    ''' All QB functions related to BillPaymentChecks table.
    ''' </summary>
    Public WithEvents billPaymentCheck As New BillPaymentChecks

    ''' <summary>
    ''' All QB functions related to ARRefundCreditCards table.
    ''' </summary>
    Public WithEvents aRRefundCreditCard As New ARRefundCreditCards
#End Region


    ''' <summary>
    ''' All the list of reports supported by the SDK
    ''' </summary>
    Public WithEvents gReports As New Reports

    ''' <summary>
    ''' The current report to be run
    ''' </summary>
    Public WithEvents gReportToRun As New Report

    ''' <summary>
    ''' When set to True the TaskSchedulerServer will stop
    ''' after the current task is completed.
    ''' </summary>
    Public gStopTaskSchedulerServer As Boolean = False

    ''' <summary>
    ''' QuickBooks connection object used to interact with the QuickBooks application
    ''' </summary>
    Public qb As New QBConnection

    ''' <summary>
    ''' Event fired when the record is selected for Sync.
    ''' </summary>
    ''' <param name="_TableName"></param>
    ''' <remarks></remarks>
    Public Event TableEvent(ByVal _TableName As String)
    ''' <summary>
    ''' Event fired when the task is started.
    ''' </summary>
    ''' <param name="_TaskName"></param>
    ''' <remarks></remarks>
    Public Event TaskStartEvent(ByVal _TaskName As String)
    ''' <summary>
    ''' Event fired when the task is completed but had error.
    ''' </summary>
    ''' <param name="_Message"></param>
    ''' <remarks></remarks>
    Public Event TaskErrorEvent(ByVal _Message As String)
    ''' <summary>
    ''' Event fired when the task is completed without any errors.
    ''' </summary>
    ''' <param name="_Date"></param>
    ''' <remarks></remarks>
    Public Event TaskCompletedEvent(ByVal _Date As String)
    ''' <summary>
    ''' Even fired when the SDK is cancelled.
    ''' </summary>
    ''' <param name="_Date"></param>
    ''' <remarks></remarks>
    Public Event TaskCancelledEvent(ByVal _Date As String)

    ''' <summary>
    ''' Event fired when the config.xml is loaded. This will occur when the task is saved on the DBExplorer.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event LoadConfigFile()
    ''' <summary>
    ''' Event is fired when the status is changed.
    ''' </summary>
    ''' <param name="_Status"></param>
    ''' <param name="_Cancel"></param>
    ''' <remarks></remarks>
    Public Event StatusEvent(ByVal _Status As String, ByRef _Cancel As Boolean)
    ''' <summary>
    ''' Event fired everytime a record is processed.
    ''' </summary>
    ''' <param name="_CountSent"></param>
    ''' <param name="_CountTotal"></param>
    ''' <remarks></remarks>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Event fired when the Cancel button is clicked by the users.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event CancelEvent()

    ''' <summary>
    ''' Handle the event from the QBConnection class. This will handle all the table's record events.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RecordEventFromTable(_CountSent As Integer, _CountTotal As Integer) Handles aRRefundCreditCard.RecordEvent, account.RecordEvent, bill.RecordEvent, billPaymentCheck.RecordEvent, billPaymentCreditCard.RecordEvent, billingRate.RecordEvent, buildAssembly.RecordEvent, charge.RecordEvent, check.RecordEvent, _class.RecordEvent, company.RecordEvent, creditCardCharge.RecordEvent, creditCardCredit.RecordEvent, creditMemo.RecordEvent, currency.RecordEvent, customer.RecordEvent, customerMsg.RecordEvent, customerType.RecordEvent, dataExtDef.RecordEvent, deposit.RecordEvent, employee.RecordEvent, estimate.RecordEvent, gReportToRun.RecordEvent, inventoryAdjustment.RecordEvent, inventorySite.RecordEvent, invoice.RecordEvent, itemDiscount.RecordEvent, itemFixedAsset.RecordEvent, itemGroup.RecordEvent, itemInventory.RecordEvent, itemInventoryAssembly.RecordEvent, itemNonInventory.RecordEvent, itemOtherCharge.RecordEvent, itemPayment.RecordEvent, itemReceipt.RecordEvent, itemSalesTax.RecordEvent, itemSalesTaxGroup.RecordEvent, itemService.RecordEvent, itemSites.RecordEvent, itemSubtotal.RecordEvent, jobType.RecordEvent, journalEntry.RecordEvent, otherName.RecordEvent, payrollItemNonWage.RecordEvent, payrollItemWage.RecordEvent, paymentMethod.RecordEvent, priceLevel.RecordEvent, purchaseOrder.RecordEvent, receivePayment.RecordEvent, receivePaymenttoDeposit.RecordEvent, salesOrder.RecordEvent, salesReceipt.RecordEvent, salesRep.RecordEvent, salesTaxCode.RecordEvent, salesTaxPaymentCheck.RecordEvent, shipMethod.RecordEvent, template.RecordEvent, terms.RecordEvent, timeTracking.RecordEvent, toDo.RecordEvent, transaction.RecordEvent, transfer.RecordEvent, transferInventory.RecordEvent, unitOfMeasureSet.RecordEvent, vehicle.RecordEvent, vehicleMileage.RecordEvent, vendor.RecordEvent, vendorCredit.RecordEvent, vendorType.RecordEvent
        ' One handler serves every table, so a listener gets the counts but cannot tell which
        ' table sent them. gReports is not in this Handles list, although it is in the status and
        ' cancel lists.
        RaiseEvent RecordEvent(_CountSent, _CountTotal)
    End Sub
    ''' <summary>
    ''' Handle the event from the QBConnection class. This will handle all the table's status events.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StatusEventFromTable(ByVal _Status As String) Handles aRRefundCreditCard.StatusEvent, account.StatusEvent, bill.StatusEvent, billPaymentCheck.StatusEvent, billPaymentCreditCard.StatusEvent, billingRate.StatusEvent, buildAssembly.StatusEvent, charge.StatusEvent, check.StatusEvent, _class.StatusEvent, company.StatusEvent, creditCardCharge.StatusEvent, creditCardCredit.StatusEvent, creditMemo.StatusEvent, currency.StatusEvent, customer.StatusEvent, customerMsg.StatusEvent, customerType.StatusEvent, dataExtDef.StatusEvent, deposit.StatusEvent, employee.StatusEvent, estimate.StatusEvent, gReports.StatusEvent, gReportToRun.StatusEvent, inventoryAdjustment.StatusEvent, inventorySite.StatusEvent, invoice.StatusEvent, itemDiscount.StatusEvent, itemFixedAsset.StatusEvent, itemGroup.StatusEvent, itemInventory.StatusEvent, itemInventoryAssembly.StatusEvent, itemNonInventory.StatusEvent, itemOtherCharge.StatusEvent, itemPayment.StatusEvent, itemReceipt.StatusEvent, itemSalesTax.StatusEvent, itemSalesTaxGroup.StatusEvent, itemService.StatusEvent, itemSites.StatusEvent, itemSubtotal.StatusEvent, jobType.StatusEvent, journalEntry.StatusEvent, otherName.StatusEvent, payrollItemNonWage.StatusEvent, payrollItemWage.StatusEvent, paymentMethod.StatusEvent, priceLevel.StatusEvent, purchaseOrder.StatusEvent, receivePayment.StatusEvent, receivePaymenttoDeposit.StatusEvent, salesOrder.StatusEvent, salesReceipt.StatusEvent, salesRep.StatusEvent, salesTaxCode.StatusEvent, salesTaxPaymentCheck.StatusEvent, shipMethod.StatusEvent, template.StatusEvent, terms.StatusEvent, timeTracking.StatusEvent, toDo.StatusEvent, transaction.StatusEvent, transfer.StatusEvent, transferInventory.StatusEvent, unitOfMeasureSet.StatusEvent, vehicle.StatusEvent, vehicleMileage.StatusEvent, vendor.StatusEvent, vendorCredit.StatusEvent, vendorType.StatusEvent
        ' gCancel is passed ByRef, so a listener that sets _Cancel to True writes that value back
        ' into gCancel. This is how a status listener can request a stop while a sync runs.
        RaiseEvent StatusEvent(_Status, gCancel)

    End Sub
    ''' <summary>
    ''' Handle the event from the QBConnection class. This will handle all the table's cancel events.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CancelEventFromTable() Handles aRRefundCreditCard.CancelEvent, account.CancelEvent, bill.CancelEvent, billPaymentCheck.CancelEvent, billPaymentCreditCard.CancelEvent, billingRate.CancelEvent, buildAssembly.CancelEvent, charge.CancelEvent, check.CancelEvent, _class.CancelEvent, company.CancelEvent, creditCardCharge.CancelEvent, creditCardCredit.CancelEvent, creditMemo.CancelEvent, currency.CancelEvent, customer.CancelEvent, customerMsg.CancelEvent, customerType.CancelEvent, dataExtDef.CancelEvent, deposit.CancelEvent, employee.CancelEvent, estimate.CancelEvent, gReports.CancelEvent, gReportToRun.CancelEvent, inventoryAdjustment.CancelEvent, inventorySite.CancelEvent, invoice.CancelEvent, itemDiscount.CancelEvent, itemFixedAsset.CancelEvent, itemGroup.CancelEvent, itemInventory.CancelEvent, itemInventoryAssembly.CancelEvent, itemNonInventory.CancelEvent, itemOtherCharge.CancelEvent, itemPayment.CancelEvent, itemReceipt.CancelEvent, itemSalesTax.CancelEvent, itemSalesTaxGroup.CancelEvent, itemService.CancelEvent, itemSites.CancelEvent, itemSubtotal.CancelEvent, jobType.CancelEvent, journalEntry.CancelEvent, otherName.CancelEvent, payrollItemNonWage.CancelEvent, payrollItemWage.CancelEvent, paymentMethod.CancelEvent, priceLevel.CancelEvent, purchaseOrder.CancelEvent, receivePayment.CancelEvent, receivePaymenttoDeposit.CancelEvent, salesOrder.CancelEvent, salesReceipt.CancelEvent, salesRep.CancelEvent, salesTaxCode.CancelEvent, salesTaxPaymentCheck.CancelEvent, shipMethod.CancelEvent, template.CancelEvent, terms.CancelEvent, timeTracking.CancelEvent, toDo.CancelEvent, transaction.CancelEvent, transfer.CancelEvent, transferInventory.CancelEvent, unitOfMeasureSet.CancelEvent, vehicle.CancelEvent, vehicleMileage.CancelEvent, vendor.CancelEvent, vendorCredit.CancelEvent, vendorType.CancelEvent
        ' The event carries no arguments, so listeners cannot tell which table asked to cancel.
        RaiseEvent CancelEvent()
    End Sub

    ''' <summary>
    ''' Allow caller to set the cancel variable.
    ''' </summary>
    ''' <param name="_value"></param>
    ''' <remarks></remarks>
    Public Sub SetCancelVariable(ByVal _value As Boolean)
        ' This sets the same flag that StatusEvent listeners can change through _Cancel.
        gCancel = _value
    End Sub

    ''' <summary>
    ''' Allow caller to get the QuickBooks path.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetQuickBooksPath() As String
        Return GetQBW32Path()
    End Function

    ''' <summary>
    ''' Close the QuickBooks Application on TerminateQuickBooks()
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TerminateQuickBooks() As Boolean
        ' This returns the result of KillQuickBooks. EndQuickBooksForTerminalServer calls the same
        ' routine and discards the result.
        Return KillQuickBooks()
    End Function

    ''' <summary>
    ''' Checks if the license is still valid else the task scheduler will terminate.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckForLicense() As Boolean
        Try
            'This is add to check expiration date
            If Date.Now.Month = 9 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' An exception here counts as unlicensed, so every method gated by this check returns
            ' early.
            glog.LogEntry(gError, "Error description: CheckForLicense. " & ex.Message, gMyName, False)
            Return False
        End Try
    End Function

    ''' <summary>
    '''  Upon detecting an error. Populate the tables with records, this would be read on the database to notify users.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SendErrorListToDatabase()
        Try
            ' Failures are only logged and never rethrown, so a failure while recording errors
            ' does not stop the caller.
            PopulateErrorTables()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SendErrorListToDatabase", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Send notification to the email database.
    ''' </summary>
    ''' <param name="_TaskCompletes"></param>
    ''' <param name="_TaskFails"></param>
    ''' <param name="_TaskFailsReason"></param>
    ''' <remarks></remarks>
    Public Sub SendEmailNotification(ByVal _TaskCompletes As Boolean, ByVal _TaskFails As Boolean, ByVal _TaskFailsReason As String)
        Try
            ' When unlicensed, nothing is sent and nothing is logged.
            If CheckForLicense() = False Then Exit Sub
            ' Each error becomes one tab-separated line of TableName, FunctionFail and
            ' ErrorMessage. An empty gErrorList still sends a notification, with an empty list.
            Dim errorList As List(Of String) = New List(Of String)
            For Each item As ErrorClass In gErrorList
                errorList.Add(item.TableName & vbTab & item.FunctionFail & vbTab & item.ErrorMessage)
            Next
            ' Email settings are loaded again on every call instead of being cached.
            gEmail.Load()
            ' This needs gTask to be set. A Nothing gTask throws, and the exception is only
            ' logged.
            gEmail.SendEmailTaskNotification(gTask.Name, errorList, _TaskCompletes, _TaskFails, _TaskFailsReason)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SendEmailNotification", gMyName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Allow caller to open a database connection.
    ''' </summary>
    ''' <param name="_databaseName"></param>
    ''' <param name="_errorMessage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OpenDatabaseConnectionByDBName(Optional ByVal _databaseName As String = "", Optional ByRef _errorMessage As String = "") As Boolean
        Try
            ' Return False here leaves _errorMessage unchanged, so callers get False with no text.
            If CheckForLicense() = False Then Return False
            Dim dlast As DateTime
            dlast = New DateTime

            ' gConfig is replaced with a fresh load, so later calls in this class see this copy
            ' and not any earlier one.
            gConfig = New Config
            gConfig.Load(False)
            ' From here on, every dispatcher in this class uses the schema looked up by
            ' _databaseName.
            gDatabaseSchema = gConfig.databases.ItemExists(_databaseName)
            If OpenDatabaseConnection() = False Then
                ' On failure the caller gets whatever text gStatusMessage holds after
                ' OpenDatabaseConnection.
                _errorMessage = gStatusMessage
                Return False
            End If
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: OpenDatabaseConnectionByDBName", gMyName, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the latest modified_datetime of the selected _tableName.
    ''' </summary>
    ''' <param name="_tableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLatestDateModifiedTable(ByVal _tableName As String) As Date
        Try
            ' Return Nothing from a Date function yields Date.MinValue. Unlicensed, failed,
            ' missing-row and null-date results therefore all look the same to the caller.
            If CheckForLicense() = False Then Return Nothing
            Dim latestDateTable As DateTime
            latestDateTable = New DateTime

            ' SQL Server and Azure share one reader. A DbType that matches no case returns
            ' Date.MinValue.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    latestDateTable = GetLatestDateModifiedTableAccess(_tableName)
                Case Enumerations.DatabaseType.SQLServer
                    latestDateTable = GetLatestDateModifiedTableSql_Azure(_tableName)
                Case Enumerations.DatabaseType.Azure
                    latestDateTable = GetLatestDateModifiedTableSql_Azure(_tableName)
                Case Enumerations.DatabaseType.MySQL
                    latestDateTable = GetLatestDateModifiedTableMySQL(_tableName)
                Case Enumerations.DatabaseType.Oracle
                    latestDateTable = GetLatestDateModifiedTableOracle(_tableName)
            End Select
            Return latestDateTable
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetLatestDateModifiedTable", gMyName, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the latest modified_datetime of the selected _tableName.
    ''' </summary>
    ''' <param name="_tableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLatestDateModifiedTableSql_Azure(ByVal _tableName As String) As Date
        ' This reads the whole history table and filters on the client. The first row whose
        ' TableName equals _tableName wins. UpdateHistoryTable deletes before it inserts, which
        ' normally leaves one row per table name.
        Dim oSqlData As SqlDataReader = Nothing
        Try
            Dim latestDateTable As DateTime
            latestDateTable = New DateTime
            Dim latestBaseTable As String = ""
            Dim latestDateBase As DateTime
            latestDateBase = New DateTime

            Dim SqlString As String
            SqlString = "SELECT * FROM history"

            commandSQL = New SqlCommand(SqlString, oConnSQL)
            oSqlData = commandSQL.ExecuteReader()

            While oSqlData.Read()
                ' A row whose date fails to parse is skipped and the scan goes on, so the result
                ' for it stays Date.MinValue unless a later row matches.
                Try
                    If Not IsDBNull(oSqlData("TableName")) Then

                        If oSqlData("TableName") = _tableName Then
                            If Not IsDBNull(oSqlData("ModifiedDateTime")) Then
                                latestDateTable = DateTime.Parse(oSqlData("ModifiedDateTime"))
                            Else
                                ' Nothing assigned to a DateTime is Date.MinValue, the same value
                                ' returned when no row matches.
                                latestDateTable = Nothing
                            End If
                            Exit While
                        End If
                    End If
                Catch ex As Exception

                End Try
            End While
            ' gLatestDatetime mirrors the return value as a side effect, and on error it is set to
            ' Date.MinValue.
            gLatestDatetime = latestDateTable
            oSqlData.Close()
            Return latestDateTable
        Catch ex As Exception
            gLatestDatetime = Nothing
            glog.LogEntry(gError, ex.Message & ". Method: GetLatestDateModifiedTableSql_Azure", gMyName, False)
            oSqlData.Close()
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the latest modified_datetime of the selected _tableName.
    ''' </summary>
    ''' <param name="_tableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLatestDateModifiedTableMySQL(ByVal _tableName As String) As Date
        ' This is the same scan as the SQL Server reader, run over the MySQL connection.
        Dim oSqlData As MySql.Data.MySqlClient.MySqlDataReader = Nothing
        Try
            Dim latestDateTable As DateTime
            latestDateTable = New DateTime
            Dim latestBaseTable As String = ""
            Dim latestDateBase As DateTime
            latestDateBase = New DateTime

            Dim SqlString As String
            SqlString = "SELECT * FROM history"

            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(SqlString, oConnMySQL)
            oSqlData = commandMySQL.ExecuteReader()

            While oSqlData.Read()
                Try
                    If Not IsDBNull(oSqlData("TableName")) Then

                        If oSqlData("TableName") = _tableName Then
                            If Not IsDBNull(oSqlData("ModifiedDateTime")) Then
                                latestDateTable = DateTime.Parse(oSqlData("ModifiedDateTime"))
                            Else
                                latestDateTable = Nothing
                            End If
                            Exit While
                        End If
                    End If
                Catch ex As Exception

                End Try
            End While
            ' As in the SQL Server reader, gLatestDatetime is set to the returned value.
            gLatestDatetime = latestDateTable
            oSqlData.Close()
            Return latestDateTable
        Catch ex As Exception
            gLatestDatetime = Nothing
            glog.LogEntry(gError, ex.Message & ". Method: GetLatestDateModifiedTableMySQL", gMyName, False)
            oSqlData.Close()
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the latest modified_datetime of the selected _tableName.
    ''' </summary>
    ''' <param name="_tableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLatestDateModifiedTableOracle(ByVal _tableName As String) As Date
        ' This is the same scan as the SQL Server reader, run over the Oracle connection.
        Dim oSqlData As Oracle.ManagedDataAccess.Client.OracleDataReader = Nothing
        Try
            Dim latestDateTable As DateTime
            latestDateTable = New DateTime
            Dim latestBaseTable As String = ""
            Dim latestDateBase As DateTime
            latestDateBase = New DateTime

            Dim SqlString As String
            SqlString = "SELECT * FROM history"

            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(SqlString, oConnOracle)
            oSqlData = commandOracle.ExecuteReader()

            While oSqlData.Read()
                Try
                    If Not IsDBNull(oSqlData("TableName")) Then

                        If oSqlData("TableName") = _tableName Then
                            If Not IsDBNull(oSqlData("ModifiedDateTime")) Then
                                latestDateTable = DateTime.Parse(oSqlData("ModifiedDateTime"))
                            Else
                                latestDateTable = Nothing
                            End If
                            Exit While
                        End If
                    End If
                Catch ex As Exception

                End Try
            End While
            gLatestDatetime = latestDateTable
            oSqlData.Close()
            Return latestDateTable
        Catch ex As Exception
            gLatestDatetime = Nothing
            glog.LogEntry(gError, ex.Message & ". Method: GetLatestDateModifiedTableOracle", gMyName, False)
            oSqlData.Close()
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the latest modified_datetime of the selected _tableName.
    ''' </summary>
    ''' <param name="_tableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLatestDateModifiedTableAccess(ByVal _tableName As String) As Date
        ' This is the same scan as the SQL Server reader, run over the Access connection.
        Dim oAccessData As OleDb.OleDbDataReader = Nothing
        Try
            Dim latestDateTable As DateTime
            latestDateTable = New DateTime
            Dim latestBaseTable As String = ""
            Dim latestDateBase As DateTime
            latestDateBase = New DateTime

            Dim AccessString As String
            AccessString = "SELECT * FROM history"

            commandAccess = New OleDb.OleDbCommand(AccessString, oConnAccess)
            oAccessData = commandAccess.ExecuteReader()

            While oAccessData.Read()
                Try
                    If Not IsDBNull(oAccessData("TableName")) Then

                        If oAccessData("TableName") = _tableName Then
                            If Not IsDBNull(oAccessData("ModifiedDateTime")) Then
                                latestDateTable = DateTime.Parse(oAccessData("ModifiedDateTime"))
                            Else
                                latestDateTable = Nothing
                            End If
                            Exit While
                        End If
                    End If
                Catch ex As Exception

                End Try
            End While
            gLatestDatetime = latestDateTable
            oAccessData.Close()
            Return latestDateTable
        Catch ex As Exception
            gLatestDatetime = Nothing
            glog.LogEntry(gError, ex.Message & ". Method: GetLatestDateModifiedTableAccess", gMyName, False)
            oAccessData.Close()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Update the history table with the proper number of records added, updated or deleted.
    ''' </summary>
    ''' <param name="_tableName"></param>
    ''' <param name="_operation"></param>
    ''' <remarks></remarks>
    Private Sub UpdateHistoryTable(ByVal _tableName As String, ByVal _operation As String, ByVal _Added As Integer, ByVal _Updated As Integer, ByVal _Deleted As Integer)
        Try
            ' Dispatch follows gDatabaseSchema, so the history row goes to whichever database was
            ' selected last. SQL Server and Azure share one writer.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    UpdateHistoryTableAccess(_tableName, _operation, _Added, _Updated, _Deleted)
                Case Enumerations.DatabaseType.SQLServer
                    UpdateHistoryTableSql_Azure(_tableName, _operation, _Added, _Updated, _Deleted)
                Case Enumerations.DatabaseType.Azure
                    UpdateHistoryTableSql_Azure(_tableName, _operation, _Added, _Updated, _Deleted)
                Case Enumerations.DatabaseType.MySQL
                    UpdateHistoryTableMySQL(_tableName, _operation, _Added, _Updated, _Deleted)
                Case Enumerations.DatabaseType.Oracle
                    UpdateHistoryTableOracle(_tableName, _operation, _Added, _Updated, _Deleted)
            End Select

        Catch ex As Exception
            ' Errors are logged only, so a failed history write never stops the sync that called
            ' this.
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTable", gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Update the history table with the proper number of records added, updated or deleted.
    ''' </summary>
    ''' <param name="_tableName"></param>
    ''' <param name="_operation"></param>
    ''' <remarks></remarks>
    Private Sub UpdateHistoryTableSql_Azure(ByVal _tableName As String, ByVal _operation As String, ByVal _Added As Integer, ByVal _Updated As Integer, ByVal _Deleted As Integer)
        ' The delete and the insert are separate commands with no transaction. If the insert
        ' fails, the table has no history row, and GetLatestDateModifiedTable returns
        ' Date.MinValue for it.
        Try
            Dim Rows As Integer = 0
            Dim sqlString As String
            ' Deleting first keeps a single history row per TableName, which the first-match scan
            ' in GetLatestDateModifiedTable relies on.
            sqlString = "DELETE FROM history WHERE TableName=@TableName"

            commandSQL = New SqlCommand(sqlString, oConnSQL)

            With commandSQL

                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                .Parameters.AddWithValue("@TableName", _tableName)
            End With

            Rows = commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()

            Dim sql, sqlfield, sqlvalue, CompanyFilePath As String, ModifiedDateTime As DateTime, Username As String

            sql = ""
            sqlfield = ""
            sqlvalue = ""

            CompanyFilePath = gTask.CompanyFilePath
            ModifiedDateTime = Date.Now()
            ' This is the account running the process, which may be a service account rather than
            ' the signed-in user when the scheduler runs it.
            Username = Environment.UserName

            sql = "INSERT INTO history ( "
            ' This is a new command with no connection yet. The connection and the command text
            ' are set after the column list is built.
            commandSQL = New SqlCommand
            With commandSQL
                .Parameters.Clear()
                If _tableName <> "" Then
                    .Parameters.AddWithValue("@TableName", _tableName)
                    sqlfield = sqlfield & "TableName"
                    sqlvalue = sqlvalue & "@TableName"
                End If

                ' ModifiedDateTime is always written. Date.Now is formatted by QBFormatDateTime
                ' and parsed back, so the stored value keeps only what that format keeps.
                .Parameters.AddWithValue("@ModifiedDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(ModifiedDateTime)))
                sqlfield = sqlfield & ",ModifiedDateTime"
                sqlvalue = sqlvalue & ",@ModifiedDateTime"

                ' A column is written only when it has a value. Omitted columns take the table
                ' default or NULL, and zero row counts are never stored.
                If CompanyFilePath <> "" Then
                    .Parameters.AddWithValue("@CompanyFilePath", CompanyFilePath)
                    sqlfield = sqlfield & ",CompanyFilePath"
                    sqlvalue = sqlvalue & ",@CompanyFilePath"
                End If

                If Username <> "" Then
                    .Parameters.AddWithValue("@WindowsUser", Username)
                    sqlfield = sqlfield & ",WindowsUser"
                    sqlvalue = sqlvalue & ",@WindowsUser"
                End If

                If _operation <> "" Then
                    .Parameters.AddWithValue("@LSOperation", _operation)
                    sqlfield = sqlfield & ",LSOperation"
                    sqlvalue = sqlvalue & ",@LSOperation"
                End If

                If _Added <> 0 Then
                    .Parameters.AddWithValue("@RowsAdded", _Added)
                    sqlfield = sqlfield & ",RowsAdded"
                    sqlvalue = sqlvalue & ",@RowsAdded"
                End If

                If _Updated <> 0 Then
                    .Parameters.AddWithValue("@RowsUpdated", _Updated)
                    sqlfield = sqlfield & ",RowsUpdated"
                    sqlvalue = sqlvalue & ",@RowsUpdated"
                End If

                If _Deleted <> 0 Then
                    .Parameters.AddWithValue("@RowsDeleted", _Deleted)
                    sqlfield = sqlfield & ",RowsDeleted"
                    sqlvalue = sqlvalue & ",@RowsDeleted"
                End If

                ' For example, _Added 5, _Updated 0 and _Deleted 2 give "INSERT INTO history (
                ' TableName,ModifiedDateTime,CompanyFilePath,WindowsUser,LSOperation,RowsAdded,RowsDeleted
                ' ) VALUES (
                ' @TableName,@ModifiedDateTime,@CompanyFilePath,@WindowsUser,@LSOperation,@RowsAdded,@RowsDeleted
                ' )".
                sql = sql & sqlfield & " ) VALUES ( " & sqlvalue & " )"

                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sql
            End With

            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()

            glog.LogEntry(gInfo, "Table name: " & _tableName & ". History table was updated. " & "RowsAdded:" & gRowsAdded.ToString & ". RowsUpdated:" & gRowsUpdated.ToString & ". RowsDeleted:" & gRowsDeleted.ToString, gMyName, False)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTableSql_Azure", gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Update the history table with the proper number of records added, updated or deleted.
    ''' </summary>
    ''' <param name="_tableName"></param>
    ''' <param name="_operation"></param>
    ''' <remarks></remarks>
    Private Sub UpdateHistoryTableMySQL(ByVal _tableName As String, ByVal _operation As String, ByVal _Added As Integer, ByVal _Updated As Integer, ByVal _Deleted As Integer)
        ' This is the same delete-then-insert as the SQL Server writer, with MySQL @ parameters.
        Try
            Dim Rows As Integer = 0
            Dim sqlString As String
            sqlString = "DELETE FROM history WHERE TableName=@TableName"

            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlString, oConnMySQL)

            With commandMySQL

                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                .Parameters.AddWithValue("@TableName", _tableName)
            End With

            Rows = commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()

            Dim sql, sqlfield, sqlvalue, CompanyFilePath As String, ModifiedDateTime As DateTime, Username As String

            sql = ""
            sqlfield = ""
            sqlvalue = ""

            CompanyFilePath = gTask.CompanyFilePath
            ModifiedDateTime = Date.Now()
            Username = Environment.UserName

            sql = "INSERT INTO history ( "
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
            With commandMySQL
                .Parameters.Clear()
                If _tableName <> "" Then
                    .Parameters.AddWithValue("@TableName", _tableName)
                    sqlfield = sqlfield & "TableName"
                    sqlvalue = sqlvalue & "@TableName"
                End If

                .Parameters.AddWithValue("@ModifiedDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(ModifiedDateTime)))
                sqlfield = sqlfield & ",ModifiedDateTime"
                sqlvalue = sqlvalue & ",@ModifiedDateTime"

                If CompanyFilePath <> "" Then
                    .Parameters.AddWithValue("@CompanyFilePath", CompanyFilePath)
                    sqlfield = sqlfield & ",CompanyFilePath"
                    sqlvalue = sqlvalue & ",@CompanyFilePath"
                End If

                If Username <> "" Then
                    .Parameters.AddWithValue("@WindowsUser", Username)
                    sqlfield = sqlfield & ",WindowsUser"
                    sqlvalue = sqlvalue & ",@WindowsUser"
                End If

                If _operation <> "" Then
                    .Parameters.AddWithValue("@LSOperation", _operation)
                    sqlfield = sqlfield & ",LSOperation"
                    sqlvalue = sqlvalue & ",@LSOperation"
                End If

                If _Added <> 0 Then
                    .Parameters.AddWithValue("@RowsAdded", _Added)
                    sqlfield = sqlfield & ",RowsAdded"
                    sqlvalue = sqlvalue & ",@RowsAdded"
                End If

                If _Updated <> 0 Then
                    .Parameters.AddWithValue("@RowsUpdated", _Updated)
                    sqlfield = sqlfield & ",RowsUpdated"
                    sqlvalue = sqlvalue & ",@RowsUpdated"
                End If

                If _Deleted <> 0 Then
                    .Parameters.AddWithValue("@RowsDeleted", _Deleted)
                    sqlfield = sqlfield & ",RowsDeleted"
                    sqlvalue = sqlvalue & ",@RowsDeleted"
                End If

                ' The column list and the value list grow in step, so each placeholder lines up
                ' with its column.
                sql = sql & sqlfield & " ) VALUES ( " & sqlvalue & " )"

                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sql
            End With

            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()

            glog.LogEntry(gInfo, "Table name: " & _tableName & ". History table was updated. " & "RowsAdded:" & gRowsAdded.ToString & ". RowsUpdated:" & gRowsUpdated.ToString & ". RowsDeleted:" & gRowsDeleted.ToString, gMyName, False)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTableMySQL", gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Update the history table with the proper number of records added, updated or deleted.
    ''' </summary>
    ''' <param name="_tableName"></param>
    ''' <param name="_operation"></param>
    ''' <remarks></remarks>
    Private Sub UpdateHistoryTableAccess(ByVal _tableName As String, ByVal _operation As String, ByVal _Added As Integer, ByVal _Updated As Integer, ByVal _Deleted As Integer)
        ' This is the same delete-then-insert as the SQL Server writer, over OleDb.
        Try
            Dim Rows As Integer = 0
            Dim sqlString As String
            sqlString = "DELETE FROM history WHERE TableName=@TableName"

            commandAccess = New OleDb.OleDbCommand(sqlString, oConnAccess)

            With commandAccess

                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                ' OleDb binds parameters by position, not by name. The single value here fills the
                ' single placeholder.
                .Parameters.AddWithValue("@TableName", _tableName)
            End With

            Rows = commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()

            Dim sql, sqlfield, sqlvalue, CompanyFilePath As String, ModifiedDateTime As DateTime, Username As String

            sql = ""
            sqlfield = ""
            sqlvalue = ""

            CompanyFilePath = gTask.CompanyFilePath
            ModifiedDateTime = Date.Now()
            Username = Environment.UserName

            sql = "INSERT INTO history ( "
            commandAccess = New OleDb.OleDbCommand
            With commandAccess
                ' OleDb binds by position, so the order of AddWithValue calls must match the order
                ' of placeholders in sqlvalue. The paired appends below keep them in step.
                .Parameters.Clear()
                If _tableName <> "" Then
                    .Parameters.AddWithValue("@TableName", _tableName)
                    sqlfield = sqlfield & "TableName"
                    sqlvalue = sqlvalue & "@TableName"
                End If

                .Parameters.AddWithValue("@ModifiedDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(ModifiedDateTime)))
                sqlfield = sqlfield & ",ModifiedDateTime"
                sqlvalue = sqlvalue & ",@ModifiedDateTime"

                If CompanyFilePath <> "" Then
                    .Parameters.AddWithValue("@CompanyFilePath", CompanyFilePath)
                    sqlfield = sqlfield & ",CompanyFilePath"
                    sqlvalue = sqlvalue & ",@CompanyFilePath"
                End If

                If Username <> "" Then
                    .Parameters.AddWithValue("@WindowsUser", Username)
                    sqlfield = sqlfield & ",WindowsUser"
                    sqlvalue = sqlvalue & ",@WindowsUser"
                End If

                If _operation <> "" Then
                    .Parameters.AddWithValue("@LSOperation", _operation)
                    sqlfield = sqlfield & ",LSOperation"
                    sqlvalue = sqlvalue & ",@LSOperation"
                End If

                If _Added <> 0 Then
                    .Parameters.AddWithValue("@RowsAdded", _Added)
                    sqlfield = sqlfield & ",RowsAdded"
                    sqlvalue = sqlvalue & ",@RowsAdded"
                End If

                If _Updated <> 0 Then
                    .Parameters.AddWithValue("@RowsUpdated", _Updated)
                    sqlfield = sqlfield & ",RowsUpdated"
                    sqlvalue = sqlvalue & ",@RowsUpdated"
                End If

                If _Deleted <> 0 Then
                    .Parameters.AddWithValue("@RowsDeleted", _Deleted)
                    sqlfield = sqlfield & ",RowsDeleted"
                    sqlvalue = sqlvalue & ",@RowsDeleted"
                End If

                sql = sql & sqlfield & " ) VALUES ( " & sqlvalue & " )"

                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sql
            End With

            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()

            glog.LogEntry(gInfo, "Table name: " & _tableName & ". History table was updated. " & "RowsAdded:" & gRowsAdded.ToString & ". RowsUpdated:" & gRowsUpdated.ToString & ". RowsDeleted:" & gRowsDeleted.ToString, gMyName, False)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTableAccess", gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Update the history table with the proper number of records added, updated or deleted.
    ''' </summary>
    ''' <param name="_tableName"></param>
    ''' <param name="_operation"></param>
    ''' <remarks></remarks>
    Private Sub UpdateHistoryTableOracle(ByVal _tableName As String, ByVal _operation As String, ByVal _Added As Integer, ByVal _Updated As Integer, ByVal _Deleted As Integer)
        ' This is the same delete-then-insert as the SQL Server writer, using Oracle ":" bind
        ' variables.
        Try
            Dim Rows As Integer = 0
            Dim sqlString As String
            sqlString = "DELETE FROM history WHERE TableName=:TableName"

            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlString, oConnOracle)

            With commandOracle

                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                ' The parameter name has no colon, while the SQL text uses ":TableName".
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TableName", _tableName))
            End With

            Rows = commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()

            Dim sql, sqlfield, sqlvalue, CompanyFilePath As String, ModifiedDateTime As DateTime, Username As String

            sql = ""
            sqlfield = ""
            sqlvalue = ""

            CompanyFilePath = gTask.CompanyFilePath
            ModifiedDateTime = Date.Now()
            Username = Environment.UserName

            sql = "INSERT INTO history ( "
            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
            With commandOracle
                ' ODP.NET binds by position unless BindByName is set. The parameters are added in
                ' the same order as the placeholders, so position and name agree.
                .Parameters.Clear()
                If _tableName <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TableName", _tableName))
                    sqlfield = sqlfield & "TableName"
                    sqlvalue = sqlvalue & ":TableName"
                End If

                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ModifiedDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(ModifiedDateTime))))
                sqlfield = sqlfield & ",ModifiedDateTime"
                sqlvalue = sqlvalue & ",:ModifiedDateTime"

                If CompanyFilePath <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CompanyFilePath", CompanyFilePath))
                    sqlfield = sqlfield & ",CompanyFilePath"
                    sqlvalue = sqlvalue & ",:CompanyFilePath"
                End If

                If Username <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("WindowsUser", Username))
                    sqlfield = sqlfield & ",WindowsUser"
                    sqlvalue = sqlvalue & ",:WindowsUser"
                End If

                If _operation <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSOperation", _operation))
                    sqlfield = sqlfield & ",LSOperation"
                    sqlvalue = sqlvalue & ",:LSOperation"
                End If

                If _Added <> 0 Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowsAdded", _Added))
                    sqlfield = sqlfield & ",RowsAdded"
                    sqlvalue = sqlvalue & ",:RowsAdded"
                End If

                If _Updated <> 0 Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowsUpdated", _Updated))
                    sqlfield = sqlfield & ",RowsUpdated"
                    sqlvalue = sqlvalue & ",:RowsUpdated"
                End If

                If _Deleted <> 0 Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowsDeleted", _Deleted))
                    sqlfield = sqlfield & ",RowsDeleted"
                    sqlvalue = sqlvalue & ",:RowsDeleted"
                End If

                sql = sql & sqlfield & " ) VALUES ( " & sqlvalue & " )"

                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = sql
            End With

            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()

            glog.LogEntry(gInfo, "Table name: " & _tableName & ". History table was updated. " & "RowsAdded:" & gRowsAdded.ToString & ". RowsUpdated:" & gRowsUpdated.ToString & ". RowsDeleted:" & gRowsDeleted.ToString, gMyName, False)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTableOracle", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Allow the caller to get data from the table.
    ''' </summary>
    ''' <param name="_tableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTableDataRecordFromDatabaseByTableName(ByVal _tableName As String) As Object
        Try
            ' Both early returns give Nothing, as does any exception, so callers must check for
            ' Nothing before using the table.
            If CheckForLicense() = False Then Return Nothing
            ' A table name cannot be a SQL parameter, so it is checked against ^\w+$ before being
            ' concatenated. Empty strings and names with dots or spaces, such as "dbo.invoice",
            ' return Nothing.
            If Not Text.RegularExpressions.Regex.IsMatch(_tableName, "^\w+$") Then Return Nothing
            Dim strSql As String = ""
            Dim strTable As String = ""
            ' check, transaction and currency are reserved words, so they are bracket-quoted
            ' (MySQL quotes them with backticks). Other names go in unquoted.
            If _tableName = "check" Or _tableName = "transaction" Or _tableName = "currency" Then strTable = "[" & _tableName & "]" Else strTable = _tableName
            strSql = "SELECT * FROM " & strTable
            ' The rows are copied into a DataTable, and that table is returned as Object.
            Dim dt As New DataTable
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    dataReaderAccess = Nothing
                    commandAccess = New OleDb.OleDbCommand(strSql, oConnAccess)
                    dataReaderAccess = commandAccess.ExecuteReader
                    dt.Load(dataReaderAccess)
                Case Enumerations.DatabaseType.SQLServer
                    dataReaderSql = Nothing
                    commandSQL = New SqlCommand(strSql, oConnSQL)
                    dataReaderSql = commandSQL.ExecuteReader
                    dt.Load(dataReaderSql)
                Case Enumerations.DatabaseType.Azure
                    dataReaderSql = Nothing
                    commandSQL = New SqlCommand(strSql, oConnSQL)
                    dataReaderSql = commandSQL.ExecuteReader
                    dt.Load(dataReaderSql)
                Case Enumerations.DatabaseType.MySQL
                    dataReaderMySql = Nothing
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(strSql.Replace("[", "`").Replace("]", "`"), oConnMySQL)
                    dataReaderMySql = commandMySQL.ExecuteReader
                    dt.Load(dataReaderMySql)
                Case Enumerations.DatabaseType.Oracle
                    dataReaderOracle = Nothing
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(strSql, oConnOracle)
                    dataReaderOracle = commandOracle.ExecuteReader
                    dt.Load(dataReaderOracle)
            End Select
            Return dt
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: OpenDatabaseConnection", gMyName, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Allow the caller to open connection to the database.
    ''' </summary>
    ''' <param name="_databaseName"></param>
    ''' <remarks></remarks>
    Public Sub OpenDatabaseConnectionForDatabaseExplorer(ByVal _databaseName As String)
        Try
            ' When unlicensed, no connection is opened and the caller is not told.
            If CheckForLicense() = False Then Exit Sub

            gConfig = New Config
            gConfig.Load(False)
            gDatabaseSchema = gConfig.databases.ItemExists(_databaseName)

            ' A connection is opened only when its state is Closed. An open connection is kept as
            ' it is, even when _databaseName names another database, and a Broken connection is
            ' not reopened.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    If oConnAccess Is Nothing OrElse oConnAccess.State = ConnectionState.Closed Then
                        oConnAccess = New System.Data.OleDb.OleDbConnection(gDatabaseSchema.ConnectionString)
                        oConnAccess.Open()
                        ' gConnectionString holds the string the connection was opened with.
                        ' ClearRecordsFromErrorTable later reads it.
                        gConnectionString = gDatabaseSchema.ConnectionString
                    End If
                Case Enumerations.DatabaseType.SQLServer
                    If oConnSQL.State = ConnectionState.Closed Then
                        ' For SQL Server and MySQL the database name is appended to the connection
                        ' string. Azure and Oracle use the string as it is, so their
                        ' ConnectionString must already name the target.
                        oConnSQL = New System.Data.SqlClient.SqlConnection(gDatabaseSchema.ConnectionString & ";database=" & gDatabaseSchema.DbName)
                        oConnSQL.Open()
                        gConnectionString = gDatabaseSchema.ConnectionString & ";database=" & gDatabaseSchema.DbName
                    End If
                Case Enumerations.DatabaseType.Azure
                    If oConnSQL.State = ConnectionState.Closed Then
                        oConnSQL = New System.Data.SqlClient.SqlConnection(gDatabaseSchema.ConnectionString)
                        oConnSQL.Open()
                        gConnectionString = gDatabaseSchema.ConnectionString
                    End If
                Case Enumerations.DatabaseType.MySQL
                    If oConnMySQL.State = ConnectionState.Closed Then
                        oConnMySQL = New MySql.Data.MySqlClient.MySqlConnection(gDatabaseSchema.ConnectionString & ";database=" & gDatabaseSchema.DbName)
                        oConnMySQL.Open()
                        gConnectionString = gDatabaseSchema.ConnectionString & ";database=" & gDatabaseSchema.DbName
                    End If
                Case Enumerations.DatabaseType.Oracle
                    If oConnOracle.State = ConnectionState.Closed Then
                        oConnOracle = New Oracle.ManagedDataAccess.Client.OracleConnection(gDatabaseSchema.ConnectionString)
                        oConnOracle.Open()
                        gConnectionString = gDatabaseSchema.ConnectionString
                    End If
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: OpenDatabaseConnectionForDatabaseExplorer", gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Allows the caller to close the connection to the database.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseDatabaseConnectionForDatabaseExplorer()
        Try
            If CheckForLicense() = False Then Exit Sub
            ' Only the connection matching the current gDatabaseSchema type is closed. A
            ' connection of another type stays open.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    oConnAccess.Close()
                Case Enumerations.DatabaseType.SQLServer
                    oConnSQL.Close()
                Case Enumerations.DatabaseType.Azure
                    oConnSQL.Close()
                Case Enumerations.DatabaseType.MySQL
                    oConnMySQL.Close()
                Case Enumerations.DatabaseType.Oracle
                    oConnOracle.Close()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CloseDatabaseConnectionForDatabaseExplorer", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Allows the caller to close the connection to the database.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseDatabaseConnection()
        CloseDatabaseConnectionModule()
    End Sub

    ''' <summary>
    ''' Get the add, update and delete record count from the database.
    ''' </summary>
    ''' <param name="_Tables"></param>
    ''' <param name="_db"></param>
    ''' <remarks></remarks>
    Public Sub GetAddUpdateDeleteRecordCount(ByRef _Tables As QBTables, ByVal _db As Database)
        Try
            If CheckForLicense() = False Then Exit Sub
            ' This replaces the shared schema, so later calls in this class use _db until another
            ' method selects a different database.
            gDatabaseSchema = _db
            ' The connection is opened here and closed on both the success and the error path, so
            ' callers need not manage it.
            OpenDatabaseConnection()
            ' _Tables is passed ByRef, but the counts are written to the QBTable items themselves.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    GetAddUpdateDeleteRecordCountAccess(_Tables)
                Case Enumerations.DatabaseType.SQLServer
                    GetAddUpdateDeleteRecordCountSql(_Tables)
                Case Enumerations.DatabaseType.Azure
                    GetAddUpdateDeleteRecordCountSql(_Tables)
                Case Enumerations.DatabaseType.MySQL
                    GetAddUpdateDeleteRecordCountMySql(_Tables)
                Case Enumerations.DatabaseType.Oracle
                    GetAddUpdateDeleteRecordCountOracle(_Tables)
            End Select

            CloseDatabaseConnection()

        Catch ex As Exception
            CloseDatabaseConnection()
            glog.LogEntry(gError, ex.Message & ". Method: GetAddUpdateDeleteRecordCount", gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Get the add, update and delete record count from the database.
    ''' </summary>
    ''' <param name="_Tables"></param>
    ''' <remarks></remarks>
    Private Sub GetAddUpdateDeleteRecordCountSql(ByRef _Tables As QBTables)
        Dim strTable As String = ""
        Try
            Dim returnString As String
            returnString = ""

            Dim _Add As String
            _Add = "add"
            Dim _Update As String
            _Update = "update"
            Dim _Delete As String
            _Delete = "delete"

            Dim i As Integer
            i = 0
            ' i tracks the position of item in the list and is advanced in both branches, so
            ' ElementAt(i) is the same object as item. If an increment is removed, the zero counts
            ' land on the wrong table.
            For Each item As QBTable In _Tables.GetTableList
                ' Tables with SelectableVersion 0 or below are not queried, and their counts keep
                ' their earlier values.
                If item.SelectableVersion <= 0 Then
                    i += 1
                Else
                    ' The bracketed name is also what appears in the log and in NewError if this
                    ' table fails.
                    If item.TableNameDB = "check" Or item.TableNameDB = "transaction" Or item.TableNameDB = "currency" Then strTable = "[" & item.TableNameDB & "]" Else strTable = item.TableNameDB
                    'Calculate the number of add operations current on the database
                    If item.InsertAllows = True Then
                        ' This counts rows whose Operation column is 'add', meaning rows waiting
                        ' to be sent as inserts. A table that does not allow inserts reports 0.
                        returnString = "SELECT COUNT(*) FROM " & strTable & " WHERE Operation = 'add'"
                        commandSQL = New SqlCommand(returnString, oConnSQL)
                        ' gRecordAddCount is left holding the count of the last table queried.
                        gRecordAddCount = CInt(commandSQL.ExecuteScalar())
                        item.InsertCount = gRecordAddCount
                        commandSQL.Dispose()
                    Else
                        _Tables.GetTableList.ElementAt(i).InsertCount = 0
                    End If

                    'Calculate the number of update operations current on the database
                    If item.UpdateAllows = True Then
                        returnString = "SELECT COUNT(*) FROM " & strTable & " WHERE Operation = 'update'"
                        commandSQL = New SqlCommand(returnString, oConnSQL)
                        gRecordUpdateCount = CInt(commandSQL.ExecuteScalar())
                        item.UpdateCount = gRecordUpdateCount
                        commandSQL.Dispose()
                    Else
                        _Tables.GetTableList.ElementAt(i).UpdateCount = 0
                    End If

                    'Calculate the number of delete operations current on the database
                    If item.DeleteAllows = True Then
                        returnString = "SELECT COUNT(*) FROM " & strTable & " WHERE Operation = 'delete'"
                        commandSQL = New SqlCommand(returnString, oConnSQL)
                        gRecordDeleteCount = CInt(commandSQL.ExecuteScalar())
                        item.DeleteCount = gRecordDeleteCount
                        commandSQL.Dispose()
                    Else
                        _Tables.GetTableList.ElementAt(i).DeleteCount = 0
                    End If
                    i += 1
                End If
            Next
        Catch ex As Exception
            ' The first failing table ends the loop. Tables after it keep their earlier counts,
            ' and only the failing table is recorded.
            glog.LogEntry(gError, ex.Message & ". Method: GetAddUpdateDeleteRecordCountSql: " & strTable, gMyName, False)
            NewError(strTable, "GetAddUpdateDeleteRecordCountSql", ex.Message, "", Nothing)
        End Try

    End Sub
    ''' <summary>
    ''' Get the add, update and delete record count from the database.
    ''' </summary>
    ''' <param name="_Tables"></param>
    ''' <remarks></remarks>
    Private Sub GetAddUpdateDeleteRecordCountMySql(ByRef _Tables As QBTables)
        Dim strTable As String = ""
        Try
            Dim returnString As String
            returnString = ""

            Dim _Add As String
            _Add = "add"
            Dim _Update As String
            _Update = "update"
            Dim _Delete As String
            _Delete = "delete"

            Dim i As Integer
            i = 0

            For Each item As QBTable In _Tables.GetTableList
                If item.SelectableVersion <= 0 Then
                    i += 1
                Else
                    ' MySQL quotes identifiers with backticks, not brackets.
                    If item.TableNameDB = "check" Or item.TableNameDB = "transaction" Then strTable = "`" & item.TableNameDB & "`" Else strTable = item.TableNameDB
                    'Calculate the number of add operations current on the database
                    If item.InsertAllows = True Then
                        returnString = "SELECT COUNT(*) FROM " & strTable & " WHERE Operation = '" & _Add & "'"
                        commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(returnString, oConnMySQL)
                        ' MySQL returns COUNT(*) as a 64-bit value, which CInt converts. A count
                        ' above Integer.MaxValue would throw and end the loop.
                        gRecordAddCount = CInt(commandMySQL.ExecuteScalar())
                        item.InsertCount = gRecordAddCount
                        commandMySQL.Dispose()
                    Else
                        _Tables.GetTableList.ElementAt(i).InsertCount = 0
                    End If

                    'Calculate the number of update operations current on the database
                    If item.UpdateAllows = True Then
                        returnString = "SELECT COUNT(*) FROM " & strTable & " WHERE Operation = '" & _Update & "'"
                        commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(returnString, oConnMySQL)
                        gRecordUpdateCount = CInt(commandMySQL.ExecuteScalar())
                        item.UpdateCount = gRecordUpdateCount
                        commandMySQL.Dispose()
                    Else
                        _Tables.GetTableList.ElementAt(i).UpdateCount = 0
                    End If

                    'Calculate the number of delete operations current on the database
                    If item.DeleteAllows = True Then
                        returnString = "SELECT COUNT(*) FROM " & strTable & " WHERE Operation = '" & _Delete & "'"
                        commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(returnString, oConnMySQL)
                        gRecordDeleteCount = CInt(commandMySQL.ExecuteScalar())
                        item.DeleteCount = gRecordDeleteCount
                        commandMySQL.Dispose()
                    Else
                        _Tables.GetTableList.ElementAt(i).DeleteCount = 0
                    End If
                    i += 1
                End If
            Next
        Catch ex As Exception
            ' As in the SQL Server counter, the first failure ends the loop for the remaining
            ' tables.
            glog.LogEntry(gError, ex.Message & ". Method: GetAddUpdateDeleteRecordCountMySql " & strTable, gMyName, False)
            NewError(strTable, "GetAddUpdateDeleteRecordCountSql", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Get the add, update and delete record count from the database.
    ''' </summary>
    ''' <param name="_Tables"></param>
    ''' <remarks></remarks>
    Private Sub GetAddUpdateDeleteRecordCountOracle(ByRef _Tables As QBTables)
        Dim strTable As String = ""
        Try
            Dim returnString As String
            returnString = ""

            Dim _Add As String
            _Add = "add"
            Dim _Update As String
            _Update = "update"
            Dim _Delete As String
            _Delete = "delete"

            Dim i As Integer
            i = 0
            For Each item As QBTable In _Tables.GetTableList
                If item.SelectableVersion <= 0 Then
                    i += 1
                Else
                    If item.TableNameDB = "check" Then strTable = "checks" Else strTable = item.TableNameDB
                    'Calculate the number of add operations current on the database
                    If item.InsertAllows = True Then
                        returnString = "SELECT COUNT(*) FROM " & strTable & " WHERE Operation = '" & _Add & "'"
                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(returnString, oConnOracle)
                        ' Oracle returns COUNT(*) as a decimal, which CInt converts to Integer.
                        gRecordAddCount = CInt(commandOracle.ExecuteScalar())
                        item.InsertCount = gRecordAddCount
                        commandOracle.Dispose()
                    Else
                        _Tables.GetTableList.ElementAt(i).InsertCount = 0
                    End If

                    'Calculate the number of update operations current on the database
                    If item.UpdateAllows = True Then
                        returnString = "SELECT COUNT(*) FROM " & strTable & " WHERE Operation = '" & _Update & "'"
                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(returnString, oConnOracle)
                        gRecordUpdateCount = CInt(commandOracle.ExecuteScalar())
                        item.UpdateCount = gRecordUpdateCount
                        commandOracle.Dispose()
                    Else
                        _Tables.GetTableList.ElementAt(i).UpdateCount = 0
                    End If

                    'Calculate the number of delete operations current on the database
                    If item.DeleteAllows = True Then
                        returnString = "SELECT COUNT(*) FROM " & strTable & " WHERE Operation = '" & _Delete & "'"
                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(returnString, oConnOracle)
                        gRecordDeleteCount = CInt(commandOracle.ExecuteScalar())
                        item.DeleteCount = gRecordDeleteCount
                        commandOracle.Dispose()
                    Else
                        _Tables.GetTableList.ElementAt(i).DeleteCount = 0
                    End If
                    i += 1
                End If
            Next
        Catch ex As Exception
            ' As in the SQL Server counter, the first failure ends the loop for the remaining
            ' tables.
            glog.LogEntry(gError, ex.Message & ". Method: GetAddUpdateDeleteRecordCountOracle: " & strTable, gMyName, False)
            NewError(strTable, "GetAddUpdateDeleteRecordCountSql", ex.Message, "", Nothing)
        End Try

    End Sub
    ''' <summary>
    ''' Get the add, update and delete record count from the database.
    ''' </summary>
    ''' <param name="_Tables"></param>
    ''' <remarks></remarks>
    Private Sub GetAddUpdateDeleteRecordCountAccess(ByRef _Tables As QBTables)
        Dim strTable As String = ""
        Try
            Dim returnString As String
            returnString = ""

            Dim _Add As String
            _Add = "add"
            Dim _Update As String
            _Update = "update"
            Dim _Delete As String
            _Delete = "delete"

            Dim i As Integer
            i = 0
            For Each item As QBTable In _Tables.GetTableList
                If item.SelectableVersion <= 0 Then
                    i += 1
                Else
                    If item.TableNameDB = "check" Or item.TableNameDB = "transaction" Or item.TableNameDB = "currency" Then strTable = "[" & item.TableNameDB & "]" Else strTable = item.TableNameDB
                    'Calculate the number of add operations current on the database
                    If item.InsertAllows = True Then
                        returnString = "SELECT COUNT(*) FROM " & strTable & " WHERE Operation = '" & _Add & "'"
                        commandAccess = New OleDb.OleDbCommand(returnString, oConnAccess)
                        ' This counts rows with Operation 'add' over OleDb, following the same
                        ' rules as the SQL Server counter.
                        gRecordAddCount = CInt(commandAccess.ExecuteScalar())
                        item.InsertCount = gRecordAddCount
                        commandAccess.Dispose()
                    Else
                        _Tables.GetTableList.ElementAt(i).InsertCount = 0
                    End If

                    'Calculate the number of update operations current on the database
                    If item.UpdateAllows = True Then
                        returnString = "SELECT COUNT(*) FROM " & strTable & " WHERE Operation = '" & _Update & "'"
                        commandAccess = New OleDb.OleDbCommand(returnString, oConnAccess)
                        gRecordUpdateCount = CInt(commandAccess.ExecuteScalar())
                        item.UpdateCount = gRecordUpdateCount
                        commandAccess.Dispose()
                    Else
                        _Tables.GetTableList.ElementAt(i).UpdateCount = 0
                    End If

                    'Calculate the number of delete operations current on the database
                    If item.DeleteAllows = True Then
                        returnString = "SELECT COUNT(*) FROM " & strTable & " WHERE Operation = '" & _Delete & "'"
                        commandAccess = New OleDb.OleDbCommand(returnString, oConnAccess)
                        gRecordDeleteCount = CInt(commandAccess.ExecuteScalar())
                        item.DeleteCount = gRecordDeleteCount
                        commandAccess.Dispose()
                    Else
                        _Tables.GetTableList.ElementAt(i).DeleteCount = 0
                    End If
                    i += 1
                End If
            Next
        Catch ex As Exception
            ' As in the SQL Server counter, the first failure ends the loop for the remaining
            ' tables.
            glog.LogEntry(gError, ex.Message & ". Method: GetAddUpdateDeleteRecordCountAccess: " & strTable, gMyName, False)
            NewError(strTable, "GetAddUpdateDeleteRecordCountSql", ex.Message, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Update the config.xml with the status of the task.
    ''' </summary>
    ''' <param name="_RunStatus"></param>
    ''' <remarks></remarks>
    Public Sub StatusUpdate(ByVal _RunStatus As String)
        Try
            ' When unlicensed, neither the task nor its status file is updated.
            If CheckForLicense() = False Then Exit Sub
            gTask.LastRunStatus = _RunStatus

            ' Only the exact string "Completed" marks the run as complete. Any other text,
            ' including "completed", sets RunCompleted to False.
            If _RunStatus = "Completed" Then
                gTask.RunCompleted = True
                gTaskStatus.RunCompleted = True
            Else
                gTask.RunCompleted = False
                gTaskStatus.RunCompleted = False
            End If

            ' LastRun and LastRunDateTime are stored as culture-formatted strings from the current
            ' thread culture.
            gTaskStatus.LastRun = Date.Now.ToString
            gTaskStatus.LastRunStatus = _RunStatus
            gTaskStatus.SetTablesNotRun(gTask.TablesNotRun)
            gTask.LastRunDateTime = Date.Now.ToString()

            ' A RunTaskEvery of 0 means the task does not repeat, and NextRun keeps its previous
            ' value.
            If gTask.RunTaskEvery <> RunTaskEvery.NoRecurringSchedule Then
                ' we are setting this here to refresh the next run time for the Run Next Run Time control
                gTask.CalculateNextTimeRun()
                gTaskStatus.NextRun = gTask.NextRunDateTime
            End If

            ' Statuses are loaded again before the update, so this status is merged into the saved
            ' list rather than an older in-memory copy being written over it.
            gTaskStatuses.Load()

            gTaskStatuses.UpdateTaskStatuses(gTaskStatus)
            gTaskStatuses.Save()
            ' The config is reloaded, updated and saved in that order, so task edits saved
            ' elsewhere since the last load are kept.
            gConfig.Load(False)
            gConfig.tasks.UpdateTask(gTask)
            gConfig.Save()
            ' The event is raised only after both files are saved, so listeners that reread
            ' config.xml see this run's values.
            RaiseEvent LoadConfigFile()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: StatusUpdate", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' The method is to split the time into hour and minute
    ''' </summary>
    ''' <param name="_time"></param>
    ''' <param name="_hour"></param>
    ''' <param name="_minutes"></param>
    ''' <remarks></remarks>
    Public Sub TimeSplitter(ByVal _time As String, ByRef _hour As Integer, ByRef _minutes As Integer)
        ' _time must look like "h:mm AM" or "h:mm PM". For example, "2:05 PM" gives 14 and 5, and
        ' "11:30 AM" gives 11 and 30.
        Try
            Dim s As String() = Split(_time, ":")
            _hour = CInt(s(0))
            ' Text with no space after the minutes, such as "14:00", has no s(1) here. It throws
            ' and takes the current-time fallback below.
            s = Split(s(1), " ")
            _minutes = CInt(s(0))
            ' The match is case-sensitive, so "pm" is treated like AM and the hour is not shifted.
            If s(1) = "PM" And _hour < 12 Then
                _hour = _hour + 12
            End If
            ' 12 AM is hour 0.
            If s(1) = "AM" And _hour = 12 Then _hour = 0
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: TimeSplitter", gMyName, False)
            ' On any parse failure the current hour and minute are returned, so callers still get
            ' a valid time.
            _hour = DateTime.Now.Hour
            _minutes = DateTime.Now.Minute
        End Try
    End Sub
    ''' <summary>
    ''' Connect to QuickBooks. 
    ''' </summary>
    ''' <param name="_AccessCode"></param>
    ''' <param name="_CompanyPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ConnectToQB(ByVal _AccessCode As String, ByVal _CompanyPath As String) As Boolean
        Try
            ' Return Nothing in a Boolean function yields False, the same as a failed connect.
            If CheckForLicense() = False Then Return Nothing
            ' No extra connection argument is passed, and _CompanyPath selects the company file.
            Return qb.Connect(gAppName, _AccessCode, _CompanyPath, "")
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: ConnectToQB", gMyName, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Disconnect from QuickBooks. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseQBConnection()
        Try
            If CheckForLicense() = False Then Exit Sub
            qb.CloseConnection()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CloseConnectToQB", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Delete all records from the error table
    ''' </summary>
    ''' <param name="_databaseName"></param>
    ''' <param name="_errorMessage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ClearRecordsFromErrorTable(ByVal _databaseName As String, ByRef _errorMessage As String) As Boolean
        Try
            ' Return Nothing yields False here, while _errorMessage stays unchanged.
            If CheckForLicense() = False Then Return Nothing

            gConfig = New Config
            gConfig.Load(False)
            ' The schema is looked up again, but gConnectionString is not set here. It must
            ' already hold this database's string, for example from
            ' OpenDatabaseConnectionForDatabaseExplorer.
            gDatabaseSchema = gConfig.databases.ItemExists(_databaseName)
            ' The records are cleared through gDatabaseDLL.CreateTable on error_table, not with a
            ' DELETE statement.
            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "error_table", gConnectionString)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: ClearRecordFromErrorTable", gMyName, False)
            _errorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Get the records from the error table.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRecordsFromErrorTable() As List(Of ErrorClass)
        Try
            ' Callers get Nothing when unlicensed or on error, and an empty list when no reader
            ' comes back.
            If CheckForLicense() = False Then Return Nothing

            Dim errorList As List(Of ErrorClass) = New List(Of ErrorClass)
            Dim errorItem As New ErrorClass
            Dim oData As Object
            oData = GetDataRecordsByTableName("error_table")

            If oData IsNot Nothing Then

                ' oData is late-bound, so any reader type returned by GetDataRecordsByTableName
                ' works here.
                While oData.Read
                    errorItem = New ErrorClass
                    If IsDBNull(oData("TimeCreated")) Then
                        errorItem.TimeCreated = ""
                    Else
                        errorItem.TimeCreated = oData("TimeCreated")
                    End If

                    ' Null columns become empty strings, so every field of an ErrorClass is
                    ' non-Nothing.
                    If IsDBNull(oData("TableName")) Then
                        errorItem.TableName = ""
                    Else
                        errorItem.TableName = oData("TableName")
                    End If

                    If IsDBNull(oData("FunctionFail")) Then
                        errorItem.FunctionFail = ""
                    Else
                        errorItem.FunctionFail = oData("FunctionFail")
                    End If

                    If IsDBNull(oData("ErrorMessage")) Then
                        errorItem.ErrorMessage = ""
                    Else
                        errorItem.ErrorMessage = oData("ErrorMessage")
                    End If

                    errorList.Add(errorItem)

                End While
                ' The reader is closed only after every row has been read.
                oData.Close()
            End If

            Return errorList

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetRecordsFromErrorTable", gMyName, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Method to open QuickBooks for the terminal server version of the SDK.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StartQuickBooksForTerminalServer()
        Try
            ' CommentQuickBooksDatafile runs before the open check.
            CommentQuickBooksDatafile()
            If CheckIfQuickBooksIsOpen() = False Then
                glog.LogEntry(gInfo, "Method: StartQuickBooksForTerminalServer. Ending QBW32.EXE process before running the task.", gMyName, False)
                ' QBW32 processes are found by process name, so this reaches every running
                ' instance the account can see.
                Dim p() As Process = Process.GetProcessesByName("QBW32")
                Dim Stop_Renamed As Integer = p.Count - 1
                For x As Integer = 0 To Stop_Renamed
                    ' CloseMainWindow only asks each window to close and does not wait. An
                    ' instance may still be running when Process.Start runs.
                    p(x).CloseMainWindow()
                Next
                glog.LogEntry(gInfo, "Method: StartQuickBooksForTerminalServer. QBW32.EXE process ended.", gMyName, False)
                glog.LogEntry(gInfo, "Method: StartQuickBooksForTerminalServer. QBW32.EXE starting process.", gMyName, False)
                Dim appName As String = GetQBW32Path()
                ' The executable path comes from GetQBW32Path, the same path GetQuickBooksPath
                ' returns.
                Process.Start(appName)
                glog.LogEntry(gInfo, "Method: StartQuickBooksForTerminalServer. QBW32.EXE process started.", gMyName, False)
            End If
            ' The 20-second wait runs whether or not QuickBooks was restarted, which gives a new
            ' instance time to load before a task connects.
            Threading.Thread.Sleep(20000)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: StartQuickBooksForTerminalServer", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' End QuickBooks for the terminal server version of the SDK.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EndQuickBooksForTerminalServer()
        Try
            ' The result of KillQuickBooks is discarded, and only exceptions are logged.
            KillQuickBooks()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: EndQuickBooksForTerminalServer", gMyName, False)
        End Try
    End Sub

End Class
