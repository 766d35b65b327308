Imports System.Xml

Partial Public Class SalesReceipts

#Region "WalkSalesReceiptRet Helper Functions"
    ''' <summary>
    ''' Builds one SalesReceipt, with its header, ungrouped lines and grouped lines, from a single
    ''' SalesReceiptRet node and appends it to the caller's list. The list is modified in place and
    ''' is owned by the caller. This method only ever appends to it and never clears or reorders it.
    ''' </summary>
    Private Sub WalkSalesReceiptRet(ByVal SalesReceiptRet As XmlNode, ByVal _salesReceiptList As List(Of SalesReceipt))
        ' Everything below, including the two early exits, sits inside this Try. The Catch handles
        ' the error and returns normally, so no exception from parsing one receipt reaches the
        ' caller. A caller walking many receipts goes on to the next one, and the only signs of a
        ' failure here are the log and error entries and a list that did not grow.
        Try

            ' Cancellation is checked only once, on entry. A receipt that has started parsing is
            ' always completed, or dropped on error, even if the flag is set while it is being
            ' parsed. A cancelled call adds nothing to the list.
            If gCancel = True Then Exit Sub
            ' A missing node returns without adding anything and without logging, so the list
            ' simply stays one entry shorter.
            If SalesReceiptRet Is Nothing Then Exit Sub

            ' The receipt is built in a local variable and stays out of the caller's sight until
            ' the final Add. Later steps call Add on its salesReceiptLineRetList and
            ' salesReceiptLineGroupRetList without creating those lists here, so this method
            ' relies on a new SalesReceipt already holding both.
            Dim _salesReceipt As New SalesReceipt

            ' This With stays open until just before the final Add, so it also spans the line and
            ' group loops. While the inner With blocks on XML nodes are open, a leading dot means
            ' the node instead, which is why those blocks name every target object in full.
            With _salesReceipt
                ' Each field follows the same pattern: an absent element leaves the property at
                ' its default, while an element that is present but empty assigns an empty string.
                ' Absent and empty can therefore be told apart afterwards. The path is written
                ' twice, once for the test and once for the read, and both copies must match
                ' exactly. If the read path differs and names an element that is missing, it
                ' throws and the whole receipt is dropped.
                If SalesReceiptRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = SalesReceiptRet.SelectSingleNode("./TxnID").InnerText
                ' TimeCreated is copied as the element's text, so whatever date and time format
                ' and offset the XML carries is kept character for character. Nothing here parses
                ' or reformats it.
                If SalesReceiptRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = SalesReceiptRet.SelectSingleNode("./TimeCreated").InnerText
                ' TimeModified is read independently of TimeCreated, and no check is made that one
                ' comes after the other.
                If SalesReceiptRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = SalesReceiptRet.SelectSingleNode("./TimeModified").InnerText
                ' EditSequence is stored only as the text read from the node. This method neither
                ' compares nor changes it.
                If SalesReceiptRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = SalesReceiptRet.SelectSingleNode("./EditSequence").InnerText
                ' When an element name occurs more than once under the receipt, SelectSingleNode
                ' returns the first match in document order. Only the first TxnNumber, or the
                ' first copy of any other repeated field, is kept, and later copies are ignored.
                If SalesReceiptRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = SalesReceiptRet.SelectSingleNode("./TxnNumber").InnerText
                ' The outer check on the reference element only spares the two inner lookups when
                ' the reference is absent. A reference element that carries only a ListID or only
                ' a FullName fills just that one property.
                If SalesReceiptRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                    ' The paths here start again from the receipt node rather than from the
                    ' CustomerRef node, so each inner test walks down through CustomerRef again.
                    ' Because every step in the path selects direct children only, the result is
                    ' the same child as a lookup made from CustomerRef itself.
                    If SalesReceiptRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = SalesReceiptRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    ' FullName is read even when ListID is missing, so a reference known only by
                    ' name still records that name.
                    If SalesReceiptRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = SalesReceiptRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If
                ' A ClassRef element with neither a ListID nor a FullName child passes the outer
                ' test but fills nothing. The receipt then looks the same as one with no ClassRef
                ' at all.
                If SalesReceiptRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                    If SalesReceiptRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = SalesReceiptRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If SalesReceiptRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = SalesReceiptRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                ' TemplateRef follows the same two-property pattern. If both ListID and FullName
                ' are present, they are stored side by side with no check that they name the same
                ' template.
                If SalesReceiptRet.SelectSingleNode("./TemplateRef") IsNot Nothing Then
                    If SalesReceiptRet.SelectSingleNode("./TemplateRef/ListID") IsNot Nothing Then .TemplateRef_ListID = SalesReceiptRet.SelectSingleNode("./TemplateRef/ListID").InnerText
                    If SalesReceiptRet.SelectSingleNode("./TemplateRef/FullName") IsNot Nothing Then .TemplateRef_FullName = SalesReceiptRet.SelectSingleNode("./TemplateRef/FullName").InnerText
                End If
                ' Dates, amounts, flags and percentages are all taken as the raw element text. Any
                ' conversion depends on the property types of SalesReceipt, not on this code.
                If SalesReceiptRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = SalesReceiptRet.SelectSingleNode("./TxnDate").InnerText
                ' Because RefNumber is taken as text, a value such as "00042" keeps its leading
                ' zeros and any letters or punctuation it contains.
                If SalesReceiptRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = SalesReceiptRet.SelectSingleNode("./RefNumber").InnerText
                ' Each of the ten address children is read on its own, so gaps stay gaps. For
                ' example, an address with Addr1 and Addr3 but no Addr2 sets BillAddress_Addr1 and
                ' BillAddress_Addr3 and leaves BillAddress_Addr2 at its default. Later lines are
                ' not shifted up to fill the hole.
                If SalesReceiptRet.SelectSingleNode("./BillAddress") IsNot Nothing Then
                    If SalesReceiptRet.SelectSingleNode("./BillAddress/Addr1") IsNot Nothing Then .BillAddress_Addr1 = SalesReceiptRet.SelectSingleNode("./BillAddress/Addr1").InnerText
                    ' Addr2 through Addr5 are tested in order, but each test stands alone, so
                    ' filling one never depends on whether the line before it was present.
                    If SalesReceiptRet.SelectSingleNode("./BillAddress/Addr2") IsNot Nothing Then .BillAddress_Addr2 = SalesReceiptRet.SelectSingleNode("./BillAddress/Addr2").InnerText
                    If SalesReceiptRet.SelectSingleNode("./BillAddress/Addr3") IsNot Nothing Then .BillAddress_Addr3 = SalesReceiptRet.SelectSingleNode("./BillAddress/Addr3").InnerText
                    If SalesReceiptRet.SelectSingleNode("./BillAddress/Addr4") IsNot Nothing Then .BillAddress_Addr4 = SalesReceiptRet.SelectSingleNode("./BillAddress/Addr4").InnerText
                    If SalesReceiptRet.SelectSingleNode("./BillAddress/Addr5") IsNot Nothing Then .BillAddress_Addr5 = SalesReceiptRet.SelectSingleNode("./BillAddress/Addr5").InnerText
                    ' City, State, PostalCode and Country are separate elements and are stored in
                    ' separate properties. Nothing here splits or joins them into a single address
                    ' string.
                    If SalesReceiptRet.SelectSingleNode("./BillAddress/City") IsNot Nothing Then .BillAddress_City = SalesReceiptRet.SelectSingleNode("./BillAddress/City").InnerText
                    If SalesReceiptRet.SelectSingleNode("./BillAddress/State") IsNot Nothing Then .BillAddress_State = SalesReceiptRet.SelectSingleNode("./BillAddress/State").InnerText
                    If SalesReceiptRet.SelectSingleNode("./BillAddress/PostalCode") IsNot Nothing Then .BillAddress_PostalCode = SalesReceiptRet.SelectSingleNode("./BillAddress/PostalCode").InnerText
                    If SalesReceiptRet.SelectSingleNode("./BillAddress/Country") IsNot Nothing Then .BillAddress_Country = SalesReceiptRet.SelectSingleNode("./BillAddress/Country").InnerText
                    ' Note is the last child read from BillAddress. Any element under BillAddress
                    ' with a name not listed in this block is skipped.
                    If SalesReceiptRet.SelectSingleNode("./BillAddress/Note") IsNot Nothing Then .BillAddress_Note = SalesReceiptRet.SelectSingleNode("./BillAddress/Note").InnerText
                End If
                ' ShipAddress fills its own ShipAddress_ properties and never falls back to the
                ' billing values. A receipt that carries only BillAddress therefore leaves every
                ' ShipAddress_ property at its default.
                If SalesReceiptRet.SelectSingleNode("./ShipAddress") IsNot Nothing Then
                    If SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr1") IsNot Nothing Then .ShipAddress_Addr1 = SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    If SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr2") IsNot Nothing Then .ShipAddress_Addr2 = SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    If SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr3") IsNot Nothing Then .ShipAddress_Addr3 = SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    If SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr4") IsNot Nothing Then .ShipAddress_Addr4 = SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    If SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr5") IsNot Nothing Then .ShipAddress_Addr5 = SalesReceiptRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    If SalesReceiptRet.SelectSingleNode("./ShipAddress/City") IsNot Nothing Then .ShipAddress_City = SalesReceiptRet.SelectSingleNode("./ShipAddress/City").InnerText
                    If SalesReceiptRet.SelectSingleNode("./ShipAddress/State") IsNot Nothing Then .ShipAddress_State = SalesReceiptRet.SelectSingleNode("./ShipAddress/State").InnerText
                    If SalesReceiptRet.SelectSingleNode("./ShipAddress/PostalCode") IsNot Nothing Then .ShipAddress_PostalCode = SalesReceiptRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    If SalesReceiptRet.SelectSingleNode("./ShipAddress/Country") IsNot Nothing Then .ShipAddress_Country = SalesReceiptRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    If SalesReceiptRet.SelectSingleNode("./ShipAddress/Note") IsNot Nothing Then .ShipAddress_Note = SalesReceiptRet.SelectSingleNode("./ShipAddress/Note").InnerText
                End If
                ' IsPending, IsToBePrinted, IsToBeEmailed and IsTaxIncluded are assigned from the
                ' element text as given, with no normalisation of case or value here.
                If SalesReceiptRet.SelectSingleNode("./IsPending") IsNot Nothing Then .IsPending = SalesReceiptRet.SelectSingleNode("./IsPending").InnerText
                ' CheckNumber is copied as text, so it keeps any letters or leading zeros exactly
                ' as they appear in the XML.
                If SalesReceiptRet.SelectSingleNode("./CheckNumber") IsNot Nothing Then .CheckNumber = SalesReceiptRet.SelectSingleNode("./CheckNumber").InnerText
                ' PaymentMethodRef uses the same reference pattern. With only a FullName present,
                ' PaymentMethodRef_ListID stays at its default, and the method makes no attempt to
                ' look the ID up.
                If SalesReceiptRet.SelectSingleNode("./PaymentMethodRef") IsNot Nothing Then
                    If SalesReceiptRet.SelectSingleNode("./PaymentMethodRef/ListID") IsNot Nothing Then .PaymentMethodRef_ListID = SalesReceiptRet.SelectSingleNode("./PaymentMethodRef/ListID").InnerText
                    If SalesReceiptRet.SelectSingleNode("./PaymentMethodRef/FullName") IsNot Nothing Then .PaymentMethodRef_FullName = SalesReceiptRet.SelectSingleNode("./PaymentMethodRef/FullName").InnerText
                End If
                ' DueDate is read independently of TxnDate, and no ordering between the two dates
                ' is checked here.
                If SalesReceiptRet.SelectSingleNode("./DueDate") IsNot Nothing Then .DueDate = SalesReceiptRet.SelectSingleNode("./DueDate").InnerText
                ' SalesRepRef is a plain reference block, and its ListID and FullName are filled
                ' independently, as with the other Ref elements.
                If SalesReceiptRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                    If SalesReceiptRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = SalesReceiptRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                    If SalesReceiptRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = SalesReceiptRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                End If
                ' ShipDate is stored whether or not a ShipAddress or ShipMethodRef is present,
                ' since no header field here depends on another being there.
                If SalesReceiptRet.SelectSingleNode("./ShipDate") IsNot Nothing Then .ShipDate = SalesReceiptRet.SelectSingleNode("./ShipDate").InnerText
                ' ShipMethodRef follows the reference pattern, with the usual independent checks
                ' on ListID and FullName.
                If SalesReceiptRet.SelectSingleNode("./ShipMethodRef") IsNot Nothing Then
                    If SalesReceiptRet.SelectSingleNode("./ShipMethodRef/ListID") IsNot Nothing Then .ShipMethodRef_ListID = SalesReceiptRet.SelectSingleNode("./ShipMethodRef/ListID").InnerText
                    If SalesReceiptRet.SelectSingleNode("./ShipMethodRef/FullName") IsNot Nothing Then .ShipMethodRef_FullName = SalesReceiptRet.SelectSingleNode("./ShipMethodRef/FullName").InnerText
                End If
                ' FOB is stored as its element text, with no interpretation by this method.
                If SalesReceiptRet.SelectSingleNode("./FOB") IsNot Nothing Then .FOB = SalesReceiptRet.SelectSingleNode("./FOB").InnerText
                ' Subtotal is taken from the XML, not recomputed from the lines. The lines are
                ' read further down, and nothing in this method sums their Amount values to
                ' compare with it.
                If SalesReceiptRet.SelectSingleNode("./Subtotal") IsNot Nothing Then .Subtotal = SalesReceiptRet.SelectSingleNode("./Subtotal").InnerText
                ' ItemSalesTaxRef identifies a tax item by reference only. The percentage and
                ' total come from their own elements below and are not derived from this
                ' reference.
                If SalesReceiptRet.SelectSingleNode("./ItemSalesTaxRef") IsNot Nothing Then
                    If SalesReceiptRet.SelectSingleNode("./ItemSalesTaxRef/ListID") IsNot Nothing Then .ItemSalesTaxRef_ListID = SalesReceiptRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    If SalesReceiptRet.SelectSingleNode("./ItemSalesTaxRef/FullName") IsNot Nothing Then .ItemSalesTaxRef_FullName = SalesReceiptRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                End If
                ' The percentage is passed on as its text. A value written as "7.5" is not scaled
                ' to 0.075 by this code.
                If SalesReceiptRet.SelectSingleNode("./SalesTaxPercentage") IsNot Nothing Then .SalesTaxPercentage = SalesReceiptRet.SelectSingleNode("./SalesTaxPercentage").InnerText
                ' SalesTaxTotal is read on its own, and no check is made that it equals Subtotal
                ' times SalesTaxPercentage.
                If SalesReceiptRet.SelectSingleNode("./SalesTaxTotal") IsNot Nothing Then .SalesTaxTotal = SalesReceiptRet.SelectSingleNode("./SalesTaxTotal").InnerText
                ' TotalAmount is likewise taken as read, and nothing here tests that Subtotal plus
                ' SalesTaxTotal adds up to it. For example, a Subtotal of 100.00 and a
                ' SalesTaxTotal of 7.50 are never compared with a TotalAmount of 107.50.
                If SalesReceiptRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = SalesReceiptRet.SelectSingleNode("./TotalAmount").InnerText
                ' CurrencyRef only names the currency. The amounts read above are not converted
                ' using it.
                If SalesReceiptRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If SalesReceiptRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = SalesReceiptRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If SalesReceiptRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = SalesReceiptRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                ' ExchangeRate and TotalAmountInHomeCurrency are read independently of
                ' CurrencyRef. Any of them can be present without the others, and no cross-check
                ' between them is made here.
                If SalesReceiptRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = SalesReceiptRet.SelectSingleNode("./ExchangeRate").InnerText
                ' TotalAmountInHomeCurrency is stored from its own element. When that element is
                ' absent, TotalAmount is not copied into it, so the property keeps its default.
                If SalesReceiptRet.SelectSingleNode("./TotalAmountInHomeCurrency") IsNot Nothing Then .TotalAmountInHomeCurrency = SalesReceiptRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                ' Memo is copied through InnerText, so line breaks and spacing inside the element
                ' are kept as they are.
                If SalesReceiptRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = SalesReceiptRet.SelectSingleNode("./Memo").InnerText
                ' CustomerMsgRef is another plain reference, and only its ListID and FullName are
                ' taken.
                If SalesReceiptRet.SelectSingleNode("./CustomerMsgRef") IsNot Nothing Then
                    If SalesReceiptRet.SelectSingleNode("./CustomerMsgRef/ListID") IsNot Nothing Then .CustomerMsgRef_ListID = SalesReceiptRet.SelectSingleNode("./CustomerMsgRef/ListID").InnerText
                    If SalesReceiptRet.SelectSingleNode("./CustomerMsgRef/FullName") IsNot Nothing Then .CustomerMsgRef_FullName = SalesReceiptRet.SelectSingleNode("./CustomerMsgRef/FullName").InnerText
                End If
                ' IsToBePrinted is read without regard to IsToBeEmailed, so both can be set on the
                ' same receipt.
                If SalesReceiptRet.SelectSingleNode("./IsToBePrinted") IsNot Nothing Then .IsToBePrinted = SalesReceiptRet.SelectSingleNode("./IsToBePrinted").InnerText
                If SalesReceiptRet.SelectSingleNode("./IsToBeEmailed") IsNot Nothing Then .IsToBeEmailed = SalesReceiptRet.SelectSingleNode("./IsToBeEmailed").InnerText
                ' IsTaxIncluded is stored as text and has no effect on how SalesTaxTotal or
                ' TotalAmount were read above.
                If SalesReceiptRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then .IsTaxIncluded = SalesReceiptRet.SelectSingleNode("./IsTaxIncluded").InnerText
                ' The element is named CustomerSalesTaxCodeRef, but the properties it fills begin
                ' with CustSalesTaxCodeRef_. A search for the element name alone will not find
                ' where the values land.
                If SalesReceiptRet.SelectSingleNode("./CustomerSalesTaxCodeRef") IsNot Nothing Then
                    If SalesReceiptRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID") IsNot Nothing Then .CustSalesTaxCodeRef_ListID = SalesReceiptRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID").InnerText
                    If SalesReceiptRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName") IsNot Nothing Then .CustSalesTaxCodeRef_FullName = SalesReceiptRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName").InnerText
                End If
                ' DepositToAccountRef follows the reference pattern and is read regardless of the
                ' payment method recorded above.
                If SalesReceiptRet.SelectSingleNode("./DepositToAccountRef") IsNot Nothing Then
                    If SalesReceiptRet.SelectSingleNode("./DepositToAccountRef/ListID") IsNot Nothing Then .DepositToAccountRef_ListID = SalesReceiptRet.SelectSingleNode("./DepositToAccountRef/ListID").InnerText
                    If SalesReceiptRet.SelectSingleNode("./DepositToAccountRef/FullName") IsNot Nothing Then .DepositToAccountRef_FullName = SalesReceiptRet.SelectSingleNode("./DepositToAccountRef/FullName").InnerText
                End If
                ' Card data is nested two levels deep. The input block and the result block are
                ' checked independently, so a receipt can have either one without the other, and
                ' the properties of the missing block stay at their defaults.
                If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo") IsNot Nothing Then
                    ' Each field in this block is tested with its full path from the receipt node,
                    ' so the CreditCardTxnInputInfo step is resolved again for every field rather
                    ' than once for the block.
                    If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") IsNot Nothing Then
                        ' The card number is copied as the element's text, under the same
                        ' present-versus-empty rule as every other field. This method applies no
                        ' formatting to it.
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") IsNot Nothing Then .CCTII_CreditCardNumber = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                        ' ExpirationMonth and ExpirationYear are stored in separate properties.
                        ' They are not combined into a date or checked against each other.
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") IsNot Nothing Then .CCTII_ExpirationMonth = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") IsNot Nothing Then .CCTII_ExpirationYear = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") IsNot Nothing Then .CCTII_NameOnCard = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                        ' CreditCardAddress and CreditCardPostalCode come from inside the card
                        ' input block. They are kept apart from the BillAddress properties filled
                        ' above, even when the XML holds the same text in both places.
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") IsNot Nothing Then .CCTII_CreditCardAddress = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") IsNot Nothing Then .CCTII_CreditCardPostalCode = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") IsNot Nothing Then .CCTII_CommercialCardCode = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                        ' TransactionMode and CreditCardTxnType are both stored as raw text, and
                        ' neither value changes which other fields are read.
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") IsNot Nothing Then .CCTII_TransactionMode = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") IsNot Nothing Then .CCTII_CreditCardTxnType = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                    End If
                    ' The result block is tested under the same CreditCardTxnInfo parent as the
                    ' input block, so it is read even when CreditCardTxnInputInfo is missing.
                    If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") IsNot Nothing Then
                        ' ResultCode and ResultMessage are stored separately, and this method does
                        ' not derive the message from the code.
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") IsNot Nothing Then .CCTRI_ResultCode = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") IsNot Nothing Then .CCTRI_ResultMessage = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                        ' CreditCardTransID and ClientTransID, the latter near the end of this
                        ' block, fill different properties and are not compared.
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") IsNot Nothing Then .CCTRI_CreditCardTransID = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") IsNot Nothing Then .CCTRI_MerchantAccountNumber = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") IsNot Nothing Then .CCTRI_AuthorizationCode = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                        ' AVSStreet, AVSZip and CardSecurityCodeMatch are stored as their text
                        ' values, without mapping them to any other form.
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") IsNot Nothing Then .CCTRI_AVSStreet = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") IsNot Nothing Then .CCTRI_AVSZip = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") IsNot Nothing Then .CCTRI_CardSecurityCodeMatch = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") IsNot Nothing Then .CCTRI_ReconBatchID = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") IsNot Nothing Then .CCTRI_PaymentGroupingCode = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") IsNot Nothing Then .CCTRI_PaymentStatus = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                        ' TxnAuthorizationTime and TxnAuthorizationStamp are two separate elements
                        ' kept in two separate properties, and neither is computed from the other.
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") IsNot Nothing Then .CCTRI_TxnAuthorizationTime = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") IsNot Nothing Then .CCTRI_TxnAuthorizationStamp = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                        ' ClientTransID is the last card result field read. Any other child of
                        ' CreditCardTxnResultInfo is ignored.
                        If SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") IsNot Nothing Then .CCTRI_ClientTransID = SalesReceiptRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText
                    End If
                End If
                ' This Other is a single receipt-level element, separate from the Other1 and
                ' Other2 elements read on each line.
                If SalesReceiptRet.SelectSingleNode("./Other") IsNot Nothing Then .Other = SalesReceiptRet.SelectSingleNode("./Other").InnerText
                ' Other and ExternalGUID are the last header fields read before the collections.
                ' Everything after this point is child lists and custom fields.
                If SalesReceiptRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = SalesReceiptRet.SelectSingleNode("./ExternalGUID").InnerText

                ' iNodeList is reused for three queries in turn: the receipt's custom fields, its
                ' direct lines, and its groups. Each query replaces the previous result, so it
                ' must not be held across blocks.
                Dim iNodeList As XmlNodeList
                ' iEnum serves only the receipt's own custom-field loop. The line and group loops
                ' use their own counters, so changing how iEnum is used cannot disturb them.
                Dim iEnum As Integer

                'Custom Fields
                iNodeList = SalesReceiptRet.SelectNodes("./DataExtRet")
                ' When there are no matches, Count is 0 and the loop runs from 0 to -1, which is
                ' zero passes. A receipt with no custom fields therefore leaves all fifteen slots
                ' at their defaults.
                If Not iNodeList Is Nothing Then
                    ' In Visual Basic the upper bound of a For loop is evaluated once, before the
                    ' first pass, so Count is read a single time here.
                    For iEnum = 0 To iNodeList.Count - 1
                        ' Custom fields are mapped by position, not by name: the first DataExtRet
                        ' in document order fills CustomField1, the second CustomField2, and so on
                        ' up to CustomField15. Entries from the sixteenth on match no Case and are
                        ' silently ignored. If the XML lists the entries in a different order, the
                        ' same value lands in a different slot, so consumers must not assume a
                        ' fixed name per slot.
                        Select Case iEnum
                            ' Each slot holds the name and value joined by a colon. For example, a
                            ' DataExtName of "Color" and a DataExtValue of "Red" give "Color:Red",
                            ' and an empty value gives "Color:".
                            Case 0
                                ' Both DataExtName and DataExtValue are read without a presence
                                ' check, so each DataExtRet must carry both. If either is missing,
                                ' InnerText is read from Nothing and throws, and the Catch at the
                                ' end then drops the entire receipt, not just this field.
                                .CustomField1 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            ' With three DataExtRet children, passes 0, 1 and 2 fill CustomField1,
                            ' CustomField2 and CustomField3, and CustomField4 through
                            ' CustomField15 keep their defaults.
                            Case 1
                                .CustomField2 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            ' Each Case reads DataExtName and DataExtValue from the same
                            ' DataExtRet node, iNodeList.Item(iEnum), so the name and value in one
                            ' slot always come from one entry.
                            Case 2
                                .CustomField3 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            Case 3
                                .CustomField4 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            Case 4
                                .CustomField5 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            Case 5
                                .CustomField6 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            Case 6
                                .CustomField7 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            ' A slot number is the zero-based Case value plus one. Case 7, the
                            ' eighth DataExtRet, lands in CustomField8.
                            Case 7
                                .CustomField8 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            Case 8
                                .CustomField9 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            Case 9
                                .CustomField10 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            Case 10
                                .CustomField11 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            Case 11
                                .CustomField12 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            Case 12
                                .CustomField13 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            Case 13
                                .CustomField14 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                            ' Case 14 is the last branch. A list of 18 DataExtRet children fills
                            ' all fifteen slots, and the last three pass through the Select
                            ' without effect.
                            Case 14
                                ' A sixteenth slot would need both a new property on SalesReceipt
                                ' and a new Case here. The loop itself already visits every entry.
                                .CustomField15 = iNodeList.Item(iEnum).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList.Item(iEnum).SelectSingleNode("./DataExtValue").InnerText
                        End Select
                    Next
                End If

                'Fill Sales Receipt Line 
                iNodeList = SalesReceiptRet.SelectNodes("./SalesReceiptLineRet")
                ' This block fills only the ungrouped lines, meaning SalesReceiptLineRet elements
                ' that are direct children of the receipt. Lines inside a SalesReceiptLineGroupRet
                ' are not matched by this "./" path and are read in the group block below.
                If Not iNodeList Is Nothing Then
                    ' The initial value 0 is overwritten by the For statement, so it has no effect
                    ' on the loop.
                    Dim iEnum2 As Integer = 0
                    ' The object created here is replaced at the start of every pass before it is
                    ' used, so its initial value never reaches the list.
                    Dim _srLine As New SalesReceiptLineRet
                    ' Lines are visited in document order, so the order of salesReceiptLineRetList
                    ' matches both the XML and the SeqNum values assigned below.
                    For iEnum2 = 0 To iNodeList.Count - 1
                        ' A fresh object is created on every pass. Without this line every list
                        ' entry would be the same instance, and all entries would end up holding
                        ' the last line's values.
                        _srLine = New SalesReceiptLineRet
                        ' This With on _srLine stays open around both the node With and the
                        ' custom-field loop. That is what lets the custom-field assignments
                        ' further down use a bare leading dot.
                        With _srLine

                            ' Inside this inner With the leading dot means the XML node, not
                            ' _srLine, so every assignment in this block names _srLine in full.
                            ' Writing ".TxnLineID = ..." here would target the XmlNode and fail to
                            ' compile or set the wrong object, so keep the explicit prefix when
                            ' adding fields.
                            With iNodeList.Item(iEnum2)
                                ' TxnLineID is read first among the line fields, but nothing later
                                ' in this loop uses _srLine.TxnLineID. This differs from the group
                                ' block, where TxnLineID must come before the nested lines.
                                If .SelectSingleNode("./TxnLineID") IsNot Nothing Then _srLine.TxnLineID = .SelectSingleNode("./TxnLineID").InnerText
                                ' ItemRef on a line follows the same reference pattern as the
                                ' header. The paths are relative to the line node, so only the
                                ' line's own ItemRef is picked up.
                                If .SelectSingleNode("./ItemRef") IsNot Nothing Then
                                    If .SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then _srLine.ItemRef_ListID = .SelectSingleNode("./ItemRef/ListID").InnerText
                                    If .SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then _srLine.ItemRef_FullName = .SelectSingleNode("./ItemRef/FullName").InnerText
                                End If
                                ' Desc is kept as InnerText, so any line breaks inside the
                                ' description remain in the stored text.
                                If .SelectSingleNode("./Desc") IsNot Nothing Then _srLine.Desc = .SelectSingleNode("./Desc").InnerText
                                ' Quantity is taken as text and is not multiplied by Rate or
                                ' checked against Amount here.
                                If .SelectSingleNode("./Quantity") IsNot Nothing Then _srLine.Quantity = .SelectSingleNode("./Quantity").InnerText
                                ' UnitOfMeasure and OverrideUOMSetRef are read independently, so a
                                ' line can carry either one alone.
                                If .SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then _srLine.UnitOfMeasure = .SelectSingleNode("./UnitOfMeasure").InnerText
                                If .SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                    If .SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then _srLine.OverrideUOMSetRef_ListID = .SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                    If .SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then _srLine.OverrideUOMSetRef_FullName = .SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                End If
                                ' Rate and RatePercent are both read if present, and neither takes
                                ' precedence in this code. A line holding both gets both
                                ' properties filled.
                                If .SelectSingleNode("./Rate") IsNot Nothing Then _srLine.Rate = .SelectSingleNode("./Rate").InnerText
                                If .SelectSingleNode("./RatePercent") IsNot Nothing Then _srLine.RatePercent = .SelectSingleNode("./RatePercent").InnerText
                                ' The line's ClassRef fills the line's own ClassRef_ properties
                                ' and is unrelated to the receipt's ClassRef. A line without its
                                ' own ClassRef does not inherit the receipt's.
                                If .SelectSingleNode("./ClassRef") IsNot Nothing Then
                                    If .SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then _srLine.ClassRef_ListID = .SelectSingleNode("./ClassRef/ListID").InnerText
                                    If .SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then _srLine.ClassRef_FullName = .SelectSingleNode("./ClassRef/FullName").InnerText
                                End If
                                ' Amount is stored as read. For example, a Quantity of 2 and a
                                ' Rate of 5.00 are not turned into 10.00 here, and a different
                                ' Amount in the XML is kept unchanged.
                                If .SelectSingleNode("./Amount") IsNot Nothing Then _srLine.Amount = .SelectSingleNode("./Amount").InnerText
                                ' TaxAmount belongs to the line and is not added into the
                                ' receipt's SalesTaxTotal by this method.
                                If .SelectSingleNode("./TaxAmount") IsNot Nothing Then _srLine.TaxAmount = .SelectSingleNode("./TaxAmount").InnerText
                                ' InventorySiteRef fills properties prefixed InvSiteRef_, not
                                ' InventorySiteRef_, so the XML name and the property name differ.
                                If .SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                    If .SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then _srLine.InvSiteRef_ListID = .SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                    If .SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then _srLine.InvSiteRef_FullName = .SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                End If
                                ' InventorySiteLocationRef likewise maps to InvSiteLocRef_
                                ' properties, and it is read even when InventorySiteRef is absent.
                                If .SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                    If .SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then _srLine.InvSiteLocRef_ListID = .SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                    If .SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then _srLine.InvSiteLocRef_FullName = .SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                End If
                                ' SerialNumber and LotNumber are both read when present, and no
                                ' rule here limits a line to one of them.
                                If .SelectSingleNode("./SerialNumber") IsNot Nothing Then _srLine.SerialNumber = .SelectSingleNode("./SerialNumber").InnerText
                                If .SelectSingleNode("./LotNumber") IsNot Nothing Then _srLine.LotNumber = .SelectSingleNode("./LotNumber").InnerText
                                ' ServiceDate belongs to the line and does not fall back to the
                                ' receipt's TxnDate when it is missing.
                                If .SelectSingleNode("./ServiceDate") IsNot Nothing Then _srLine.ServiceDate = .SelectSingleNode("./ServiceDate").InnerText
                                ' SalesTaxCodeRef on the line is separate from the receipt's
                                ' CustomerSalesTaxCodeRef and fills the line's own
                                ' SalesTaxCodeRef_ properties.
                                If .SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                    If .SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then _srLine.SalesTaxCodeRef_ListID = .SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                    If .SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then _srLine.SalesTaxCodeRef_FullName = .SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                End If
                                ' Other1 and Other2 are the last plain line fields read before the
                                ' card block.
                                If .SelectSingleNode("./Other1") IsNot Nothing Then _srLine.Other1 = .SelectSingleNode("./Other1").InnerText
                                If .SelectSingleNode("./Other2") IsNot Nothing Then _srLine.Other2 = .SelectSingleNode("./Other2").InnerText
                                ' Line-level card data is read with the same two independent
                                ' blocks as the header, input and result. The values are stored on
                                ' the line object, separately from any card data on the receipt.
                                If .SelectSingleNode("./CreditCardTxnInfo") IsNot Nothing Then
                                    ' These paths start at the line node, so a line's card block
                                    ' is found only under that line and never under the receipt.
                                    If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") IsNot Nothing Then
                                        ' As at receipt level, the line's card number is stored as
                                        ' the element's text, under the same presence check as
                                        ' every other field.
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") IsNot Nothing Then _srLine.CCTII_CreditCardNumber = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") IsNot Nothing Then _srLine.CCTII_ExpirationMonth = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") IsNot Nothing Then _srLine.CCTII_ExpirationYear = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") IsNot Nothing Then _srLine.CCTII_NameOnCard = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") IsNot Nothing Then _srLine.CCTII_CreditCardAddress = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") IsNot Nothing Then _srLine.CCTII_CreditCardPostalCode = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") IsNot Nothing Then _srLine.CCTII_CommercialCardCode = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") IsNot Nothing Then _srLine.CCTII_TransactionMode = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") IsNot Nothing Then _srLine.CCTII_CreditCardTxnType = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                                    End If
                                    ' The line's result block is tested under the same
                                    ' CreditCardTxnInfo parent as its input block, so either can
                                    ' be filled without the other.
                                    If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") IsNot Nothing Then
                                        ' The result fields appear in the same order as in the
                                        ' receipt-level block, so the two blocks can be compared
                                        ' field by field when one of them is changed.
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") IsNot Nothing Then _srLine.CCTRI_ResultCode = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") IsNot Nothing Then _srLine.CCTRI_ResultMessage = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") IsNot Nothing Then _srLine.CCTRI_CreditCardTransID = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") IsNot Nothing Then _srLine.CCTRI_MerchantAccountNumber = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") IsNot Nothing Then _srLine.CCTRI_AuthorizationCode = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") IsNot Nothing Then _srLine.CCTRI_AVSStreet = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") IsNot Nothing Then _srLine.CCTRI_AVSZip = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") IsNot Nothing Then _srLine.CCTRI_CardSecurityCodeMatch = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") IsNot Nothing Then _srLine.CCTRI_ReconBatchID = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") IsNot Nothing Then _srLine.CCTRI_PaymentGroupingCode = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") IsNot Nothing Then _srLine.CCTRI_PaymentStatus = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") IsNot Nothing Then _srLine.CCTRI_TxnAuthorizationTime = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") IsNot Nothing Then _srLine.CCTRI_TxnAuthorizationStamp = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                                        ' ClientTransID closes the line's result block. Any other
                                        ' child element of CreditCardTxnResultInfo on a line is
                                        ' ignored.
                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") IsNot Nothing Then _srLine.CCTRI_ClientTransID = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText
                                    End If
                                End If
                            End With

                            ' From here to the End With below, the leading dot again means
                            ' _srLine, because the node With has closed. That is why the
                            ' custom-field assignments that follow have no prefix yet still land
                            ' on the line object.
                            Dim iNodeList3 As XmlNodeList
                            ' iEnum3 is declared inside the per-line block, and the For below sets
                            ' it to 0 for every line, so no count carries over from one line to
                            ' the next.
                            Dim iEnum3 As Integer

                            'Custom Fields
                            iNodeList3 = iNodeList.Item(iEnum2).SelectNodes("./DataExtRet")
                            ' When the line has no DataExtRet children, the loop runs zero times
                            ' and the line's CustomField slots keep their defaults.
                            If Not iNodeList3 Is Nothing Then
                                ' The DataExtRet children come from the current line node,
                                ' iNodeList.Item(iEnum2), so each line's custom fields stay on
                                ' that line and never mix with the receipt's own.
                                For iEnum3 = 0 To iNodeList3.Count - 1
                                    ' Only entries 0 to 14 reach a Case. On a line with twenty
                                    ' DataExtRet children, the last five are skipped without
                                    ' error.
                                    Select Case iEnum3
                                        Case 0
                                            ' The first custom field of this line goes to the
                                            ' line's CustomField1, by position, in the same
                                            ' "Name:Value" form as the header, for example
                                            ' "Size:Large".
                                            .CustomField1 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        ' The line's second DataExtRet fills its CustomField2.
                                        ' Slot n holds entry n in document order, whatever the
                                        ' entry's name.
                                        Case 1
                                            .CustomField2 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        ' Case 8, the ninth DataExtRet of the line, goes to the
                                        ' line's CustomField9.
                                        Case 8
                                            .CustomField9 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            ' Even a failure here on the last line of a long
                                            ' receipt discards every line and group already built,
                                            ' because none of them has reached the caller's list
                                            ' yet.
                                            .CustomField15 = iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList3.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If
                        End With

                        ' Lines are tied to their receipt through the receipt's TxnID. This works
                        ' only because TxnID is read at the top of the header block, before the
                        ' line loop runs. If the receipt has no TxnID element, every line gets
                        ' whatever default TxnID the new SalesReceipt object holds.
                        _srLine.PARENT_IDKEY = _salesReceipt.TxnID
                        ' SeqNum is the 1-based position of the line among the receipt's direct
                        ' SalesReceiptLineRet children. For example, the third such element gets
                        ' SeqNum 3. Lines nested inside groups are numbered separately, so SeqNum
                        ' is unique only within one list.
                        _srLine.SeqNum = iEnum2 + 1
                        ' The line is added after its PARENT_IDKEY and SeqNum are set, so each
                        ' entry already carries both keys when it goes into the list.
                        _salesReceipt.salesReceiptLineRetList.Add(_srLine)
                    Next
                End If

                'Fill Sales Receipt Line Group
                iNodeList = SalesReceiptRet.SelectNodes("./SalesReceiptLineGroupRet")
                ' Only SalesReceiptLineGroupRet elements that are direct children of the receipt
                ' are read here, in document order.
                If Not iNodeList Is Nothing Then
                    ' iEnum2 can be declared again because each Dim is scoped to its own If block.
                    ' This counter is unrelated to the one used in the ungrouped-line loop.
                    Dim iEnum2 As Integer = 0
                    ' This first object is replaced at the top of each pass, so it never reaches
                    ' the group list.
                    Dim _srLineGroup As New SalesReceiptLineGroupRet
                    ' Each pass handles one group completely, including its custom fields and all
                    ' of its nested lines, before moving on to the next group.
                    For iEnum2 = 0 To iNodeList.Count - 1
                        ' A new group object is created on each pass so that every group entry in
                        ' the receipt's list is a distinct instance.
                        _srLineGroup = New SalesReceiptLineGroupRet

                        ' With _srLineGroup wraps the node With. The node With stays open until
                        ' the group's work is done, so a bare leading dot inside refers to the XML
                        ' node throughout.
                        With _srLineGroup
                            ' As with the ungrouped lines, the dot inside this block is the
                            ' group's XML node. Unlike there, the custom-field loop and the
                            ' nested-line loop both sit inside this node With, so every assignment
                            ' to the group names _srLineGroup in full.
                            With iNodeList.Item(iEnum2)
                                ' TxnLineID must be read before the nested-line loop below,
                                ' because that loop copies it into each line's GroupPARENT_IDKEY.
                                ' If the group has no TxnLineID element, its lines receive the
                                ' group object's default value instead.
                                If .SelectSingleNode("./TxnLineID") IsNot Nothing Then _srLineGroup.TxnLineID = .SelectSingleNode("./TxnLineID").InnerText
                                ' ItemGroupRef fills ItemGroupRef_ListID and ItemGroupRef_FullName
                                ' on the group. The nested lines carry their own ItemRef values,
                                ' read below.
                                If .SelectSingleNode("./ItemGroupRef") IsNot Nothing Then
                                    If .SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then _srLineGroup.ItemGroupRef_ListID = .SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                    If .SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then _srLineGroup.ItemGroupRef_FullName = .SelectSingleNode("./ItemGroupRef/FullName").InnerText
                                End If
                                ' The group's Desc, Quantity and UnitOfMeasure are read from the
                                ' group node itself, not from any of its nested lines.
                                If .SelectSingleNode("./Desc") IsNot Nothing Then _srLineGroup.Desc = .SelectSingleNode("./Desc").InnerText
                                If .SelectSingleNode("./Quantity") IsNot Nothing Then _srLineGroup.Quantity = .SelectSingleNode("./Quantity").InnerText
                                If .SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then _srLineGroup.UnitOfMeasure = .SelectSingleNode("./UnitOfMeasure").InnerText
                                ' The group's OverrideUOMSetRef is stored on the group only and is
                                ' not copied down to its lines.
                                If .SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                    If .SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then _srLineGroup.OverrideUOMSetRef_ListID = .SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                    If .SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then _srLineGroup.OverrideUOMSetRef_FullName = .SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                End If
                                ' IsPrintItemsInGroup is kept as text and does not decide whether
                                ' nested lines are read. They are read whatever its value.
                                If .SelectSingleNode("./IsPrintItemsInGroup") IsNot Nothing Then _srLineGroup.IsPrintItemsInGroup = .SelectSingleNode("./IsPrintItemsInGroup").InnerText
                                ' The group's TotalAmount is taken as read, not summed from the
                                ' Amount values of its nested lines.
                                If .SelectSingleNode("./TotalAmount") IsNot Nothing Then _srLineGroup.TotalAmount = .SelectSingleNode("./TotalAmount").InnerText
                                ' The group's ServiceDate is kept apart from the ServiceDate of
                                ' each nested line.
                                If .SelectSingleNode("./ServiceDate") IsNot Nothing Then _srLineGroup.ServiceDate = .SelectSingleNode("./ServiceDate").InnerText

                                ' iNodeList2 holds the group's own DataExtRet children. It is
                                ' declared inside the node With, so it exists only for the current
                                ' group.
                                Dim iNodeList2 As XmlNodeList
                                ' This iEnum3 belongs to the group block. It is separate from the
                                ' iEnum3 in the ungrouped line loop because each Dim is scoped to
                                ' its own block.
                                Dim iEnum3 As Integer

                                'Custom Fields
                                iNodeList2 = .SelectNodes("./DataExtRet")
                                ' The SelectNodes call above is on the node With, so these custom
                                ' fields come from the group node and not from the receipt.
                                If Not iNodeList2 Is Nothing Then
                                    ' Count is read once when the loop starts, as in the other
                                    ' custom-field loops.
                                    For iEnum3 = 0 To iNodeList2.Count - 1
                                        Select Case iEnum3
                                            Case 0
                                                ' The group's custom fields map by position in
                                                ' document order into CustomField1 through
                                                ' CustomField15, and entries beyond the fifteenth
                                                ' are ignored. As elsewhere, a DataExtRet missing
                                                ' its name or value throws and drops the whole
                                                ' receipt.
                                                _srLineGroup.CustomField1 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            ' As an example, group entries named "A" with value
                                            ' "1" and "B" with value "2" give CustomField1 = "A:1"
                                            ' and CustomField2 = "B:2".
                                            Case 1
                                                _srLineGroup.CustomField2 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 2
                                                _srLineGroup.CustomField3 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 3
                                                _srLineGroup.CustomField4 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 4
                                                _srLineGroup.CustomField5 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 5
                                                _srLineGroup.CustomField6 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 6
                                                _srLineGroup.CustomField7 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 7
                                                _srLineGroup.CustomField8 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 8
                                                _srLineGroup.CustomField9 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 9
                                                _srLineGroup.CustomField10 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 10
                                                _srLineGroup.CustomField11 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 11
                                                _srLineGroup.CustomField12 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 12
                                                _srLineGroup.CustomField13 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 13
                                                _srLineGroup.CustomField14 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                            Case 14
                                                ' Case 14 fills the group's last slot. The Select
                                                ' has no Case Else, so any later entries are passed
                                                ' over.
                                                _srLineGroup.CustomField15 = iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2.Item(iEnum3).SelectSingleNode("./DataExtValue").InnerText
                                        End Select
                                    Next
                                End If

                                ' iNodeList must still hold the list of groups when the next group
                                ' pass reads iNodeList.Item(iEnum2). That is why the nested lines
                                ' get a variable of their own here.
                                Dim iNodeList_ As XmlNodeList

                                ' iNodeList.Item(iEnum2) is the same group node that the enclosing
                                ' With refers to. The "./" path takes only the lines nested
                                ' directly under this group.
                                iNodeList_ = iNodeList.Item(iEnum2).SelectNodes("./SalesReceiptLineRet")
                                ' Lines are collected only from this group's node, so lines of
                                ' other groups, or ungrouped lines, can never land in this group's
                                ' list.
                                If Not iNodeList_ Is Nothing Then
                                    ' The initial value 0 is replaced by the For statement that
                                    ' follows.
                                    Dim iEnum2_ As Integer = 0
                                    ' This object is replaced at the top of each pass, so its
                                    ' initial value never reaches the group's list.
                                    Dim oReceiptLine As New SalesReceiptLineRet
                                    ' When a group has no nested lines, this loop runs zero times
                                    ' and the group is still added, with an empty line list.
                                    For iEnum2_ = 0 To iNodeList_.Count - 1
                                        ' A new line object is created for each nested element,
                                        ' for the same reason as in the ungrouped loop: reusing
                                        ' one instance would make every list entry share the last
                                        ' line's values.
                                        oReceiptLine = New SalesReceiptLineRet

                                        ' This With on oReceiptLine stays open around the node
                                        ' With and the custom-field loop for the nested line.
                                        With oReceiptLine
                                            ' The dot in this block refers to the nested line's
                                            ' XML node; assignments name oReceiptLine explicitly
                                            ' for that reason.
                                            With iNodeList_.Item(iEnum2_)
                                                ' The nested line's TxnLineID is its own value, kept
                                                ' apart from the group's TxnLineID, which goes into
                                                ' GroupPARENT_IDKEY below.
                                                If .SelectSingleNode("./TxnLineID") IsNot Nothing Then oReceiptLine.TxnLineID = .SelectSingleNode("./TxnLineID").InnerText
                                                ' This reads the nested line's ItemRef, not the
                                                ' group's ItemGroupRef.
                                                If .SelectSingleNode("./ItemRef") IsNot Nothing Then
                                                    If .SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then oReceiptLine.ItemRef_ListID = .SelectSingleNode("./ItemRef/ListID").InnerText
                                                    If .SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then oReceiptLine.ItemRef_FullName = .SelectSingleNode("./ItemRef/FullName").InnerText
                                                End If
                                                ' From here to Other2 the fields match the ungrouped
                                                ' line block one for one, with paths relative to the
                                                ' nested line node.
                                                If .SelectSingleNode("./Desc") IsNot Nothing Then oReceiptLine.Desc = .SelectSingleNode("./Desc").InnerText
                                                If .SelectSingleNode("./Quantity") IsNot Nothing Then oReceiptLine.Quantity = .SelectSingleNode("./Quantity").InnerText
                                                If .SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then oReceiptLine.UnitOfMeasure = .SelectSingleNode("./UnitOfMeasure").InnerText
                                                If .SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                                    If .SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then oReceiptLine.OverrideUOMSetRef_ListID = .SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                                    If .SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then oReceiptLine.OverrideUOMSetRef_FullName = .SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                                End If
                                                ' Rate and RatePercent on a nested line follow the
                                                ' same rule as on ungrouped lines: both are stored
                                                ' when both are present.
                                                If .SelectSingleNode("./Rate") IsNot Nothing Then oReceiptLine.Rate = .SelectSingleNode("./Rate").InnerText
                                                If .SelectSingleNode("./RatePercent") IsNot Nothing Then oReceiptLine.RatePercent = .SelectSingleNode("./RatePercent").InnerText
                                                If .SelectSingleNode("./ClassRef") IsNot Nothing Then
                                                    If .SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then oReceiptLine.ClassRef_ListID = .SelectSingleNode("./ClassRef/ListID").InnerText
                                                    If .SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then oReceiptLine.ClassRef_FullName = .SelectSingleNode("./ClassRef/FullName").InnerText
                                                End If
                                                ' Amount on a nested line is kept as read and is not
                                                ' added into the group's TotalAmount.
                                                If .SelectSingleNode("./Amount") IsNot Nothing Then oReceiptLine.Amount = .SelectSingleNode("./Amount").InnerText
                                                If .SelectSingleNode("./TaxAmount") IsNot Nothing Then oReceiptLine.TaxAmount = .SelectSingleNode("./TaxAmount").InnerText
                                                ' InventorySiteRef maps to the InvSiteRef_
                                                ' properties here as well.
                                                If .SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                                    If .SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then oReceiptLine.InvSiteRef_ListID = .SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                                    If .SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then oReceiptLine.InvSiteRef_FullName = .SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                                End If
                                                ' InventorySiteLocationRef maps to InvSiteLocRef_
                                                ' here too, independent of InventorySiteRef.
                                                If .SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                                    If .SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then oReceiptLine.InvSiteLocRef_ListID = .SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                                    If .SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then oReceiptLine.InvSiteLocRef_FullName = .SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                                End If
                                                ' SerialNumber and LotNumber are read independently
                                                ' on nested lines, just as on ungrouped ones.
                                                If .SelectSingleNode("./SerialNumber") IsNot Nothing Then oReceiptLine.SerialNumber = .SelectSingleNode("./SerialNumber").InnerText
                                                If .SelectSingleNode("./LotNumber") IsNot Nothing Then oReceiptLine.LotNumber = .SelectSingleNode("./LotNumber").InnerText
                                                If .SelectSingleNode("./ServiceDate") IsNot Nothing Then oReceiptLine.ServiceDate = .SelectSingleNode("./ServiceDate").InnerText
                                                ' Each nested line keeps its own SalesTaxCodeRef,
                                                ' and the group does not supply one for it.
                                                If .SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                                    If .SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then oReceiptLine.SalesTaxCodeRef_ListID = .SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                                    If .SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then oReceiptLine.SalesTaxCodeRef_FullName = .SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                                End If
                                                ' Other1 and Other2 are the last plain fields of the
                                                ' nested line before its card block.
                                                If .SelectSingleNode("./Other1") IsNot Nothing Then oReceiptLine.Other1 = .SelectSingleNode("./Other1").InnerText
                                                If .SelectSingleNode("./Other2") IsNot Nothing Then oReceiptLine.Other2 = .SelectSingleNode("./Other2").InnerText
                                                ' Nested lines read card data exactly as ungrouped
                                                ' lines do. Any field added to the ungrouped line
                                                ' block has to be added here as well, or grouped
                                                ' lines will miss it.
                                                If .SelectSingleNode("./CreditCardTxnInfo") IsNot Nothing Then
                                                    ' These paths are relative to the nested line node.
                                                    ' A CreditCardTxnInfo placed directly on the group
                                                    ' element is not read anywhere in the group block.
                                                    If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") IsNot Nothing Then
                                                        ' The nested line's card number is copied under the
                                                        ' same presence check as the other fields.
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") IsNot Nothing Then oReceiptLine.CCTII_CreditCardNumber = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") IsNot Nothing Then oReceiptLine.CCTII_ExpirationMonth = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") IsNot Nothing Then oReceiptLine.CCTII_ExpirationYear = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") IsNot Nothing Then oReceiptLine.CCTII_NameOnCard = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") IsNot Nothing Then oReceiptLine.CCTII_CreditCardAddress = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") IsNot Nothing Then oReceiptLine.CCTII_CreditCardPostalCode = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") IsNot Nothing Then oReceiptLine.CCTII_CommercialCardCode = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") IsNot Nothing Then oReceiptLine.CCTII_TransactionMode = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") IsNot Nothing Then oReceiptLine.CCTII_CreditCardTxnType = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                                                    End If
                                                    ' The nested line's result block is checked
                                                    ' independently of its input block.
                                                    If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") IsNot Nothing Then
                                                        ' Result fields for nested lines follow the same
                                                        ' order as the receipt and ungrouped line blocks.
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") IsNot Nothing Then oReceiptLine.CCTRI_ResultCode = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") IsNot Nothing Then oReceiptLine.CCTRI_ResultMessage = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") IsNot Nothing Then oReceiptLine.CCTRI_CreditCardTransID = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") IsNot Nothing Then oReceiptLine.CCTRI_MerchantAccountNumber = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") IsNot Nothing Then oReceiptLine.CCTRI_AuthorizationCode = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") IsNot Nothing Then oReceiptLine.CCTRI_AVSStreet = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") IsNot Nothing Then oReceiptLine.CCTRI_AVSZip = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") IsNot Nothing Then oReceiptLine.CCTRI_CardSecurityCodeMatch = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") IsNot Nothing Then oReceiptLine.CCTRI_ReconBatchID = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") IsNot Nothing Then oReceiptLine.CCTRI_PaymentGroupingCode = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") IsNot Nothing Then oReceiptLine.CCTRI_PaymentStatus = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") IsNot Nothing Then oReceiptLine.CCTRI_TxnAuthorizationTime = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") IsNot Nothing Then oReceiptLine.CCTRI_TxnAuthorizationStamp = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                                                        ' ClientTransID is the last nested-line card field.
                                                        ' Other children of the result block are ignored.
                                                        If .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") IsNot Nothing Then oReceiptLine.CCTRI_ClientTransID = .SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText
                                                    End If
                                                End If
                                            End With

                                            ' From here the dot refers to oReceiptLine again, but
                                            ' the custom-field assignments still name it in full,
                                            ' which has the same effect.
                                            Dim iNodeList2_ As XmlNodeList
                                            ' iEnum3_ is declared per nested line, and the For
                                            ' below sets it to 0 for each one.
                                            Dim iEnum3_ As Integer

                                            'Custom Fields
                                            iNodeList2_ = iNodeList_.Item(iEnum2_).SelectNodes("./DataExtRet")
                                            ' The custom fields come from
                                            ' iNodeList_.Item(iEnum2_), which is the current
                                            ' nested line, and not from the group node.
                                            If Not iNodeList2_ Is Nothing Then
                                                ' Count is read once, and a nested line with no
                                                ' DataExtRet children runs zero passes.
                                                For iEnum3_ = 0 To iNodeList2_.Count - 1
                                                    Select Case iEnum3_
                                                        Case 0
                                                            ' The nested line's first DataExtRet fills its
                                                            ' CustomField1 in "Name:Value" form.
                                                            oReceiptLine.CustomField1 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 1
                                                            oReceiptLine.CustomField2 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 2
                                                            oReceiptLine.CustomField3 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 3
                                                            oReceiptLine.CustomField4 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 4
                                                            oReceiptLine.CustomField5 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 5
                                                            oReceiptLine.CustomField6 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 6
                                                            oReceiptLine.CustomField7 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 7
                                                            ' Case 7 fills CustomField8 on the nested line.
                                                            oReceiptLine.CustomField8 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 8
                                                            oReceiptLine.CustomField9 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 9
                                                            oReceiptLine.CustomField10 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 10
                                                            oReceiptLine.CustomField11 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 11
                                                            oReceiptLine.CustomField12 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 12
                                                            oReceiptLine.CustomField13 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 13
                                                            oReceiptLine.CustomField14 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                        Case 14
                                                            ' CustomField15 is the last nested-line slot.
                                                            ' Entries after the fifteenth are ignored.
                                                            oReceiptLine.CustomField15 = iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtName").InnerText & ":" & iNodeList2_.Item(iEnum3_).SelectSingleNode("./DataExtValue").InnerText
                                                    End Select
                                                Next
                                            End If
                                        End With

                                        ' A nested line carries two keys: the receipt's TxnID and
                                        ' its group's TxnLineID. The group's TxnLineID is read at
                                        ' the top of the group block, before this loop, so it is
                                        ' already set here.
                                        oReceiptLine.PARENT_IDKEY = _salesReceipt.TxnID
                                        ' GroupPARENT_IDKEY is assigned only to nested lines in
                                        ' this method. On ungrouped lines it keeps whatever
                                        ' default a new SalesReceiptLineRet holds.
                                        oReceiptLine.GroupPARENT_IDKEY = _srLineGroup.TxnLineID
                                        ' SeqNum restarts at 1 inside each group. For example, the
                                        ' second line of any group gets SeqNum 2, so a nested line
                                        ' is identified by its GroupPARENT_IDKEY together with its
                                        ' SeqNum.
                                        oReceiptLine.SeqNum = iEnum2_ + 1
                                        ' Nested lines go into the group's own list, not the
                                        ' receipt's list. Anything that reads only
                                        ' salesReceiptLineRetList on the receipt will not see
                                        ' grouped lines.
                                        _srLineGroup.salesReceiptLineRetList.Add(oReceiptLine)
                                    Next
                                End If
                            End With
                        End With

                        ' Groups are keyed to the receipt's TxnID and numbered 1-based in document
                        ' order. This numbering is independent of the ungrouped lines, so line
                        ' SeqNum 1 and group SeqNum 1 can coexist on the same receipt.
                        _srLineGroup.PARENT_IDKEY = _salesReceipt.TxnID
                        ' The group's SeqNum uses iEnum2 from the group loop, and the nested loop
                        ' uses iEnum2_, so the lines inside a group do not shift group numbering.
                        ' For example, the third group gets SeqNum 3 however many lines the first
                        ' two held.
                        _srLineGroup.SeqNum = iEnum2 + 1
                        ' The group is added only after all of its nested lines have been read. If
                        ' a nested line throws, neither the group nor the receipt is added.
                        _salesReceipt.salesReceiptLineGroupRetList.Add(_srLineGroup)

                    Next
                End If

            End With

            ' The receipt is appended only after every header field, custom field, line and group
            ' has been read without error. Any exception above skips this line, so the caller's
            ' list never holds a half-filled receipt: each receipt is added whole or not at all.
            _salesReceiptList.Add(_salesReceipt)

        Catch ex As Exception
            ' Only the exception message is passed to the log and the error record; the stack
            ' trace and inner exception are not kept.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            ' NewError runs after the log entry. If either call throws, that exception leaves this
            ' method, because nothing inside the Catch handles it.
            NewError(TableNameQB, "WalkItemServiceRet", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region

End Class
