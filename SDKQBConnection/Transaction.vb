''' <summary>
''' Holds one transaction as public string fields, each starting empty rather than Nothing, so
''' amounts, rates and dates stay text that callers must parse.
''' </summary>
Public Class Transaction
    Public TxnID As String = ""
    Public TxnType As String = ""
    Public TxnLineID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Entity, account and currency references each come as a ListID and FullName pair.
    ''' </summary>
    Public EntityRef_ListID As String = ""
    Public EntityRef_FullName As String = ""
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public Amount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    Public AmountInHomeCurrency As String = ""
    Public Memo As String = ""
    Public UserData As String = ""
End Class
