''' <summary>
''' The quantities of one inventory item or assembly at one inventory site, as QuickBooks returns
''' them. Every field is text and "" means not set.
''' </summary>
Public Class ItemSites

    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public ItemInvAssemblyRef_ListID As String = ""
    Public ItemInvAssemblyRef_FullName As String = ""
    Public ItemInventoryRef_ListID As String = ""
    Public ItemInventoryRef_FullName As String = ""
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    Public ReorderLevel As String = ""
    Public QuantityOnHand As String = ""
    Public QuantityOnPurchaseOrders As String = ""
    Public QuantityOnSalesOrders As String = ""
    Public QuantityToBeBuiltByPendingBuildTxns As String = ""
    Public QuantityRequiredByPendingBuildTxns As String = ""
    Public QuantityOnPendingTransfers As String = ""
    Public AssemblyBuildPoint As String = ""
    Public UserData As String = ""

End Class
