Option Strict Off
Option Explicit On
Imports System.Xml
Imports Enumerations

Partial Public Class SalesOrders
   ''' <summary>
   ''' Parses one SalesOrderRet element into a new SalesOrder, including its linked transactions,
   ''' lines, line groups and the lines inside each group, then appends it to _salesOrderList. The
   ''' order is appended only after every part has been read. If anything throws, nothing is
   ''' appended for this element, the error is logged and recorded, and the exception does not reach
   ''' the caller, so a loop over many orders goes on to the next one.
   ''' </summary>
   Private Sub WalkSalesOrderRet(ByVal SalesOrderRet As XmlNode, _
                                                                    ByVal _salesOrderList As List(Of SalesOrder))
    ' Because the Try covers every statement, including the cancel check and the final Add, any
    ' exception from reading this element, its lines or its groups ends in the Catch. The list
    ' passed in is therefore either left as it was or made exactly one order longer.
    Try
      ' When gCancel is set, this element is skipped and nothing is added. The flag is checked
      ' only here, so setting it while an order is being read does not stop that order.
      If gCancel Then
        ' Exit Sub inside the Try leaves without touching the list and without logging. The caller
        ' cannot tell a cancelled element from a missing one, except that the list did not grow.
        Exit Sub
      End If
      ' A missing node adds nothing and records no error.
      If SalesOrderRet Is Nothing Then Exit Sub
      ' The order is built in this local object and reaches _salesOrderList only at the final Add.
      ' Further down, Add is called on its linkedTxnList, salesOrderLineRetList and
      ' salesOrderLineGroupRetList. A new SalesOrder must therefore come with those lists already
      ' created; if one were Nothing, the first Add to it would throw and the order would be
      ' dropped through the Catch.
      Dim _salesOrder As New SalesOrder()
      ' Go through all the elements of SalesOrderRet
      ' Get value of TxnID
      With _salesOrder
        ' Every element is optional. When absent, the property keeps the value a new SalesOrder
        ' gives it; when present but empty, InnerText yields an empty string. If an element
        ' repeats, SelectSingleNode takes the first one. Values are taken as raw text. With Option
        ' Strict Off, a property of another type gets an implicit conversion at run time, and a
        ' failed conversion ends in the Catch.
        If Not SalesOrderRet.SelectSingleNode("./TxnID") Is Nothing Then
          ' TxnID must be set before the child sections further down, which copy it into
          ' PARENT_IDKEY.
          .TxnID = SalesOrderRet.SelectSingleNode("./TxnID").InnerText
        End If
        ' Each field is looked up twice with the same relative path, once to test that it is there
        ' and once to read its text. The path reaches only direct children of SalesOrderRet, so an
        ' element of the same name nested inside a line or a group is never picked up here.
        If Not SalesOrderRet.SelectSingleNode("./TimeCreated") Is Nothing Then
          .TimeCreated = SalesOrderRet.SelectSingleNode("./TimeCreated").InnerText
        End If
        ' TimeModified is stored as received and is not compared with TimeCreated, so a value
        ' earlier than TimeCreated is kept as it is.
        If Not SalesOrderRet.SelectSingleNode("./TimeModified") Is Nothing Then
          .TimeModified = SalesOrderRet.SelectSingleNode("./TimeModified").InnerText
        End If
        ' EditSequence is copied through unchanged; nothing in this method reads it back or checks
        ' its form.
        If Not SalesOrderRet.SelectSingleNode("./EditSequence") Is Nothing Then
          .EditSequence = SalesOrderRet.SelectSingleNode("./EditSequence").InnerText
        End If
        ' TxnNumber and TxnID are stored independently, and only TxnID is used below as the key
        ' that children copy into PARENT_IDKEY.
        If Not SalesOrderRet.SelectSingleNode("./TxnNumber") Is Nothing Then
          .TxnNumber = SalesOrderRet.SelectSingleNode("./TxnNumber").InnerText
        End If
        ' For each *Ref element, ListID and FullName are checked separately, so either may be set
        ' without the other. The outer check only skips both lookups when the Ref element itself
        ' is absent.
        If Not SalesOrderRet.SelectSingleNode("./CustomerRef") Is Nothing Then
          ' The nested path is evaluated from the order node, not from the CustomerRef node, and
          ' returns the first match under any CustomerRef. If CustomerRef appeared twice and only
          ' the second held a FullName, ListID would come from the first element and FullName from
          ' the second.
          If Not SalesOrderRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then
            .CustomerRef_ListID = SalesOrderRet.SelectSingleNode("./CustomerRef/ListID").InnerText
          End If
          ' FullName is read whether or not ListID was found, so when both exist both are kept and
          ' neither replaces the other.
          If Not SalesOrderRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then
            .CustomerRef_FullName = SalesOrderRet.SelectSingleNode("./CustomerRef/FullName").InnerText
          End If
        End If
        ' This is the order-level class. Each line has its own ClassRef, read separately below,
        ' and neither value is copied into the other.
        If Not SalesOrderRet.SelectSingleNode("./ClassRef") Is Nothing Then
          If Not SalesOrderRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
            .ClassRef_ListID = SalesOrderRet.SelectSingleNode("./ClassRef/ListID").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
            .ClassRef_FullName = SalesOrderRet.SelectSingleNode("./ClassRef/FullName").InnerText
          End If
        End If
        ' An empty TemplateRef element passes the outer check but sets neither property, because
        ' its ListID and FullName children are absent.
        If Not SalesOrderRet.SelectSingleNode("./TemplateRef") Is Nothing Then
          If Not SalesOrderRet.SelectSingleNode("./TemplateRef/ListID") Is Nothing Then
            .TemplateRef_ListID = SalesOrderRet.SelectSingleNode("./TemplateRef/ListID").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./TemplateRef/FullName") Is Nothing Then
            .TemplateRef_FullName = SalesOrderRet.SelectSingleNode("./TemplateRef/FullName").InnerText
          End If
        End If
        ' TxnDate, DueDate and ShipDate are each read on their own and none is derived from
        ' another. An order with TxnDate but no DueDate leaves DueDate at its initial value.
        If Not SalesOrderRet.SelectSingleNode("./TxnDate") Is Nothing Then
          .TxnDate = SalesOrderRet.SelectSingleNode("./TxnDate").InnerText
        End If
        ' RefNumber is kept apart from TxnNumber and TxnID and is not used as a key anywhere in
        ' this method.
        If Not SalesOrderRet.SelectSingleNode("./RefNumber") Is Nothing Then
          .RefNumber = SalesOrderRet.SelectSingleNode("./RefNumber").InnerText
        End If
        ' Address parts are copied field by field with no compaction. If Addr1 and Addr3 are
        ' present but Addr2 is not, Addr3 stays in BillAddress_Addr3 and BillAddress_Addr2 keeps
        ' its initial value.
        If Not SalesOrderRet.SelectSingleNode("./BillAddress") Is Nothing Then
          If Not SalesOrderRet.SelectSingleNode("./BillAddress/Addr1") Is Nothing Then
            .BillAddress_Addr1 = SalesOrderRet.SelectSingleNode("./BillAddress/Addr1").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./BillAddress/Addr2") Is Nothing Then
            .BillAddress_Addr2 = SalesOrderRet.SelectSingleNode("./BillAddress/Addr2").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./BillAddress/Addr3") Is Nothing Then
            .BillAddress_Addr3 = SalesOrderRet.SelectSingleNode("./BillAddress/Addr3").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./BillAddress/Addr4") Is Nothing Then
            .BillAddress_Addr4 = SalesOrderRet.SelectSingleNode("./BillAddress/Addr4").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./BillAddress/Addr5") Is Nothing Then
            .BillAddress_Addr5 = SalesOrderRet.SelectSingleNode("./BillAddress/Addr5").InnerText
          End If
          ' City, State, PostalCode and Country are stored as received; no part is combined with
          ' another or checked against another.
          If Not SalesOrderRet.SelectSingleNode("./BillAddress/City") Is Nothing Then
            .BillAddress_City = SalesOrderRet.SelectSingleNode("./BillAddress/City").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./BillAddress/State") Is Nothing Then
            .BillAddress_State = SalesOrderRet.SelectSingleNode("./BillAddress/State").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./BillAddress/PostalCode") Is Nothing Then
            .BillAddress_PostalCode = SalesOrderRet.SelectSingleNode("./BillAddress/PostalCode").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./BillAddress/Country") Is Nothing Then
            .BillAddress_Country = SalesOrderRet.SelectSingleNode("./BillAddress/Country").InnerText
          End If
          ' Note is the last of the ten address children read. A BillAddress element that has none
          ' of these ten children changes no property.
          If Not SalesOrderRet.SelectSingleNode("./BillAddress/Note") Is Nothing Then
            .BillAddress_Note = SalesOrderRet.SelectSingleNode("./BillAddress/Note").InnerText
          End If
        End If
        ' ShipAddress fills its own ten properties and nothing falls back to the billing values.
        ' An order without ShipAddress leaves every ShipAddress_ property at its initial value,
        ' even when BillAddress is filled.
        If Not SalesOrderRet.SelectSingleNode("./ShipAddress") Is Nothing Then
          If Not SalesOrderRet.SelectSingleNode("./ShipAddress/Addr1") Is Nothing Then
            .ShipAddress_Addr1 = SalesOrderRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./ShipAddress/Addr2") Is Nothing Then
            .ShipAddress_Addr2 = SalesOrderRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./ShipAddress/Addr3") Is Nothing Then
            .ShipAddress_Addr3 = SalesOrderRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./ShipAddress/Addr4") Is Nothing Then
            .ShipAddress_Addr4 = SalesOrderRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./ShipAddress/Addr5") Is Nothing Then
            .ShipAddress_Addr5 = SalesOrderRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./ShipAddress/City") Is Nothing Then
            .ShipAddress_City = SalesOrderRet.SelectSingleNode("./ShipAddress/City").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./ShipAddress/State") Is Nothing Then
            .ShipAddress_State = SalesOrderRet.SelectSingleNode("./ShipAddress/State").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./ShipAddress/PostalCode") Is Nothing Then
            .ShipAddress_PostalCode = SalesOrderRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./ShipAddress/Country") Is Nothing Then
            .ShipAddress_Country = SalesOrderRet.SelectSingleNode("./ShipAddress/Country").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./ShipAddress/Note") Is Nothing Then
            .ShipAddress_Note = SalesOrderRet.SelectSingleNode("./ShipAddress/Note").InnerText
          End If
        End If
        ' PONumber keeps the exact characters of the element. A value written as 0042 stays 0042
        ' as text, unless the property's type forces a conversion.
        If Not SalesOrderRet.SelectSingleNode("./PONumber") Is Nothing Then
          .PONumber = SalesOrderRet.SelectSingleNode("./PONumber").InnerText
        End If
        If Not SalesOrderRet.SelectSingleNode("./TermsRef") Is Nothing Then
          If Not SalesOrderRet.SelectSingleNode("./TermsRef/ListID") Is Nothing Then
            .TermsRef_ListID = SalesOrderRet.SelectSingleNode("./TermsRef/ListID").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./TermsRef/FullName") Is Nothing Then
            .TermsRef_FullName = SalesOrderRet.SelectSingleNode("./TermsRef/FullName").InnerText
          End If
        End If
        ' DueDate is not worked out from TxnDate and TermsRef; it is set only if the XML carries
        ' it.
        If Not SalesOrderRet.SelectSingleNode("./DueDate") Is Nothing Then
          .DueDate = SalesOrderRet.SelectSingleNode("./DueDate").InnerText
        End If
        If Not SalesOrderRet.SelectSingleNode("./SalesRepRef") Is Nothing Then
          If Not SalesOrderRet.SelectSingleNode("./SalesRepRef/ListID") Is Nothing Then
            .SalesRepRef_ListID = SalesOrderRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./SalesRepRef/FullName") Is Nothing Then
            .SalesRepRef_FullName = SalesOrderRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
          End If
        End If
        If Not SalesOrderRet.SelectSingleNode("./FOB") Is Nothing Then
          .FOB = SalesOrderRet.SelectSingleNode("./FOB").InnerText
        End If
        If Not SalesOrderRet.SelectSingleNode("./ShipDate") Is Nothing Then
          .ShipDate = SalesOrderRet.SelectSingleNode("./ShipDate").InnerText
        End If
        If Not SalesOrderRet.SelectSingleNode("./ShipMethodRef") Is Nothing Then
          If Not SalesOrderRet.SelectSingleNode("./ShipMethodRef/ListID") Is Nothing Then
            .ShipMethodRef_ListID = SalesOrderRet.SelectSingleNode("./ShipMethodRef/ListID").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./ShipMethodRef/FullName") Is Nothing Then
            .ShipMethodRef_FullName = SalesOrderRet.SelectSingleNode("./ShipMethodRef/FullName").InnerText
          End If
        End If
        ' Subtotal, SalesTaxTotal and TotalAmount are read independently, and none is computed
        ' from the others or from the lines. A TotalAmount that does not equal Subtotal plus
        ' SalesTaxTotal is kept unchanged.
        If Not SalesOrderRet.SelectSingleNode("./Subtotal") Is Nothing Then
          .Subtotal = SalesOrderRet.SelectSingleNode("./Subtotal").InnerText
        End If
        ' ItemSalesTaxRef is stored only as a reference. SalesTaxPercentage and SalesTaxTotal are
        ' not looked up from it; each comes from its own element.
        If Not SalesOrderRet.SelectSingleNode("./ItemSalesTaxRef") Is Nothing Then
          If Not SalesOrderRet.SelectSingleNode("./ItemSalesTaxRef/ListID") Is Nothing Then
            .ItemSalesTaxRef_ListID = SalesOrderRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./ItemSalesTaxRef/FullName") Is Nothing Then
            .ItemSalesTaxRef_FullName = SalesOrderRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
          End If
        End If
        ' The percentage is kept as the text received, so a value of 8.25 is not divided by 100
        ' here. SalesTaxTotal is not recomputed from it.
        If Not SalesOrderRet.SelectSingleNode("./SalesTaxPercentage") Is Nothing Then
          .SalesTaxPercentage = SalesOrderRet.SelectSingleNode("./SalesTaxPercentage").InnerText
        End If
        If Not SalesOrderRet.SelectSingleNode("./SalesTaxTotal") Is Nothing Then
          .SalesTaxTotal = SalesOrderRet.SelectSingleNode("./SalesTaxTotal").InnerText
        End If
        If Not SalesOrderRet.SelectSingleNode("./TotalAmount") Is Nothing Then
          .TotalAmount = SalesOrderRet.SelectSingleNode("./TotalAmount").InnerText
        End If
        ' CurrencyRef, ExchangeRate and TotalAmountInHomeCurrency are three separate reads. With
        ' TotalAmount 100 and ExchangeRate 1.5, the home-currency total is whatever the XML says;
        ' 150 is not calculated here.
        If Not SalesOrderRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
          If Not SalesOrderRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then
            .CurrencyRef_ListID = SalesOrderRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then
            .CurrencyRef_FullName = SalesOrderRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
          End If
        End If
        If Not SalesOrderRet.SelectSingleNode("./ExchangeRate") Is Nothing Then
          .ExchangeRate = SalesOrderRet.SelectSingleNode("./ExchangeRate").InnerText
        End If
        If Not SalesOrderRet.SelectSingleNode("./TotalAmountInHomeCurrency") Is Nothing Then
          .TotalAmountInHomeCurrency = SalesOrderRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
        End If
        ' Flag fields such as IsManuallyClosed and IsFullyInvoiced take their element text as it
        ' is, for example true or false. An absent flag keeps its initial value rather than being
        ' set to false.
        If Not SalesOrderRet.SelectSingleNode("./IsManuallyClosed") Is Nothing Then
          .IsManuallyClosed = SalesOrderRet.SelectSingleNode("./IsManuallyClosed").InnerText
        End If
        If Not SalesOrderRet.SelectSingleNode("./IsFullyInvoiced") Is Nothing Then
          .IsFullyInvoiced = SalesOrderRet.SelectSingleNode("./IsFullyInvoiced").InnerText
        End If
        ' InnerText returns the unescaped text, so an &amp; in the XML is stored in Memo as a
        ' single ampersand. Line breaks inside the element are kept.
        If Not SalesOrderRet.SelectSingleNode("./Memo") Is Nothing Then
          .Memo = SalesOrderRet.SelectSingleNode("./Memo").InnerText
        End If
        If Not SalesOrderRet.SelectSingleNode("./CustomerMsgRef") Is Nothing Then
          If Not SalesOrderRet.SelectSingleNode("./CustomerMsgRef/ListID") Is Nothing Then
            .CustomerMsgRef_ListID = SalesOrderRet.SelectSingleNode("./CustomerMsgRef/ListID").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./CustomerMsgRef/FullName") Is Nothing Then
            .CustomerMsgRef_FullName = SalesOrderRet.SelectSingleNode("./CustomerMsgRef/FullName").InnerText
          End If
        End If
        If Not SalesOrderRet.SelectSingleNode("./IsToBePrinted") Is Nothing Then
          .IsToBePrinted = SalesOrderRet.SelectSingleNode("./IsToBePrinted").InnerText
        End If
        If Not SalesOrderRet.SelectSingleNode("./IsToBeEmailed") Is Nothing Then
          .IsToBeEmailed = SalesOrderRet.SelectSingleNode("./IsToBeEmailed").InnerText
        End If
        ' IsTaxIncluded is only stored. Subtotal, the tax values and line amounts are not adjusted
        ' according to it.
        If Not SalesOrderRet.SelectSingleNode("./IsTaxIncluded") Is Nothing Then
          .IsTaxIncluded = SalesOrderRet.SelectSingleNode("./IsTaxIncluded").InnerText
        End If
        If Not SalesOrderRet.SelectSingleNode("./CustomerSalesTaxCodeRef") Is Nothing Then
          If Not SalesOrderRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID") Is Nothing Then
            ' The XML element is CustomerSalesTaxCodeRef, but the properties are named
            ' CustSalesTaxCodeRef_ListID and CustSalesTaxCodeRef_FullName.
            .CustSalesTaxCodeRef_ListID = SalesOrderRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID").InnerText
          End If
          If Not SalesOrderRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName") Is Nothing Then
            .CustSalesTaxCodeRef_FullName = SalesOrderRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName").InnerText
          End If
        End If
        ' Other is read with InnerText, so if the element held child elements their text would be
        ' joined together with no separator.
        If Not SalesOrderRet.SelectSingleNode("./Other") Is Nothing Then
          .Other = SalesOrderRet.SelectSingleNode("./Other").InnerText
        End If
        ' ExternalGUID receives the element text exactly as written, braces and letter case
        ' included; this method does no parsing of it.
        If Not SalesOrderRet.SelectSingleNode("./ExternalGUID") Is Nothing Then
          .ExternalGUID = SalesOrderRet.SelectSingleNode("./ExternalGUID").InnerText
        End If
        ' Only DataExtRet elements directly under the order are gathered here. Those inside lines
        ' and groups are read into those objects further down and never reach the order's
        ' CustomField properties.
        Dim DataExtRetList As XmlNodeList = SalesOrderRet.SelectNodes("./DataExtRet")
        If DataExtRetList Is Nothing = False Then
          ' Each list section declares its own idx inside its If block, so the counters of the
          ' DataExtRet, LinkedTxn, line and group loops cannot affect one another.
          Dim idx As Integer = 0
          ' With no DataExtRet elements, Count is 0, the loop body never runs, and every
          ' CustomField keeps its initial value.
          For idx = 0 To DataExtRetList.Count - 1
            Dim nodeObj As XmlNode = DataExtRetList.Item(idx)
            ' Custom fields map by position, not by name: the first DataExtRet goes to
            ' CustomField1 and the fifteenth to CustomField15. A sixteenth or later one matches no
            ' Case and is dropped without notice. Each is stored as name, colon, value; for
            ' example, a DataExtName of "Color" with a DataExtValue of "Red" gives "Color:Red".
            Select Case idx
              Case 0
                ' Unlike the fields above, DataExtName and DataExtValue are read without a
                ' presence check. If either is absent, InnerText is called on Nothing, the Catch
                ' runs, and this whole order is left out of the list.
                .CustomField1 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              ' With three DataExtRet children, idx takes the values 0, 1 and 2 and fills
              ' CustomField1 to CustomField3. CustomField4 through CustomField15 keep their
              ' initial values.
              Case 1
                .CustomField2 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 2
                ' Name and value are joined with a plain colon and nothing is escaped. A name that
                ' itself contains a colon therefore cannot be separated from its value by
                ' splitting on the first colon.
                .CustomField3 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 3
                ' An empty DataExtValue element still exists, so it does not abort the order. It
                ' yields the name followed by a bare colon; for example, a name of Color with an
                ' empty value gives Color:.
                .CustomField4 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 4
                .CustomField5 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 5
                .CustomField6 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 6
                .CustomField7 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 7
                .CustomField8 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 8
                .CustomField9 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 9
                .CustomField10 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 10
                .CustomField11 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 11
                .CustomField12 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 12
                .CustomField13 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 13
                .CustomField14 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
              Case 14
                ' This is the last slot. A list of 16 DataExtRet elements has Count 16, so idx
                ' runs up to 15, and that final pass matches no Case.
                .CustomField15 = nodeObj.SelectSingleNode("./DataExtName").InnerText & ":" & nodeObj.SelectSingleNode("./DataExtValue").InnerText
            End Select
          Next
        End If
        ' LinkedTxn elements are taken only from directly under the order, and their document
        ' order sets the SeqNum given below.
        Dim linkedTxnList As XmlNodeList = SalesOrderRet.SelectNodes("./LinkedTxn")
        If linkedTxnList Is Nothing = False Then
          ' This first instance is replaced at the start of every pass and is never added itself.
          ' With no LinkedTxn elements it is simply discarded.
          Dim _LinkedTxn As New LinkedTxn()
          Dim idx As Integer
          ' With an empty list the upper bound is -1, so the body does not run and the order's
          ' linkedTxnList gets no entries.
          For idx = 0 To linkedTxnList.Count - 1
            ' A fresh instance per iteration is required because the list stores references.
            ' Reusing one object would leave every entry pointing at the last transaction read.
            _LinkedTxn = New LinkedTxn()
            ' nodeObj is scoped to this pass and refers to the current LinkedTxn element. The
            ' lookups below are relative to it, not to the order.
            Dim nodeObj As XmlNode = linkedTxnList.Item(idx)
            With _LinkedTxn
              ' The linked transaction's own TxnID goes into TxnID, while the order's TxnID goes
              ' into PARENT_IDKEY; the two are never compared.
              If Not nodeObj.SelectSingleNode("./TxnID") Is Nothing Then
                .TxnID = nodeObj.SelectSingleNode("./TxnID").InnerText
              End If
              ' TxnType and LinkType are copied as text, and no check limits them to particular
              ' values.
              If Not nodeObj.SelectSingleNode("./TxnType") Is Nothing Then
                .TxnType = nodeObj.SelectSingleNode("./TxnType").InnerText
              End If
              If Not nodeObj.SelectSingleNode("./TxnDate") Is Nothing Then
                .TxnDate = nodeObj.SelectSingleNode("./TxnDate").InnerText
              End If
              If Not nodeObj.SelectSingleNode("./RefNumber") Is Nothing Then
                .RefNumber = nodeObj.SelectSingleNode("./RefNumber").InnerText
              End If
              If Not nodeObj.SelectSingleNode("./LinkType") Is Nothing Then
                .LinkType = nodeObj.SelectSingleNode("./LinkType").InnerText
              End If
              ' Amount is the linked transaction's amount as received. It is not added into any
              ' order total.
              If Not nodeObj.SelectSingleNode("./Amount") Is Nothing Then
                .Amount = nodeObj.SelectSingleNode("./Amount").InnerText
              End If
              ' Children are keyed by the order's TxnID, so the header must be read before this
              ' point. If the order has no TxnID element, PARENT_IDKEY gets whatever TxnID holds
              ' on a new SalesOrder.
              .PARENT_IDKEY = _salesOrder.TxnID
              ' SeqNum is 1-based and follows document order within this list: the third LinkedTxn
              ' gets 3.
              .SeqNum = idx + 1
              ' The explicit _salesOrder name is needed because the enclosing With targets
              ' _LinkedTxn. A leading dot in this statement would refer to the LinkedTxn, not to
              ' the order.
              _salesOrder.linkedTxnList.Add(_LinkedTxn)
            End With
          Next
        End If
        ' The "./" prefix limits this to lines directly under the order. Lines inside a
        ' SalesOrderLineGroupRet are read with their group below and appear only in that group's
        ' list, so no line is collected twice.
        Dim salesOrderLineRetList As XmlNodeList = SalesOrderRet.SelectNodes("./SalesOrderLineRet")
        If salesOrderLineRetList Is Nothing = False Then
          Dim idx As Integer = 0
          ' As with the linked transactions, this first instance is never added, because each pass
          ' replaces it before use.
          Dim lineRet As New SalesOrderLineRet()
          For idx = 0 To salesOrderLineRetList.Count - 1
            ' A new object for each line, for the same reason as for linked transactions: the list
            ' keeps references, not copies.
            lineRet = New SalesOrderLineRet()
            Dim nodeObj As XmlNode = salesOrderLineRetList.Item(idx)
            With lineRet
              ' A top-level line's TxnLineID is stored, but unlike a group's it is not copied into
              ' any other object as a key.
              If Not nodeObj.SelectSingleNode("./TxnLineID") Is Nothing Then
                .TxnLineID = nodeObj.SelectSingleNode("./TxnLineID").InnerText
              End If
              ' A line with no ItemRef is still added. Its ItemRef_ListID and ItemRef_FullName
              ' keep their initial values.
              If Not nodeObj.SelectSingleNode("./ItemRef") Is Nothing Then
                If Not nodeObj.SelectSingleNode("./ItemRef/ListID") Is Nothing Then
                  .ItemRef_ListID = nodeObj.SelectSingleNode("./ItemRef/ListID").InnerText
                End If
                If Not nodeObj.SelectSingleNode("./ItemRef/FullName") Is Nothing Then
                  .ItemRef_FullName = nodeObj.SelectSingleNode("./ItemRef/FullName").InnerText
                End If
              End If
              If Not nodeObj.SelectSingleNode("./Desc") Is Nothing Then
                .Desc = nodeObj.SelectSingleNode("./Desc").InnerText
              End If
              ' Quantity, Rate and Amount are stored independently. For Quantity 2 and Rate 10,
              ' the stored Amount is whatever the element says; 20 is not computed here and a
              ' mismatch is not detected.
              If Not nodeObj.SelectSingleNode("./Quantity") Is Nothing Then
                .Quantity = nodeObj.SelectSingleNode("./Quantity").InnerText
              End If
              ' UnitOfMeasure and OverrideUOMSetRef are read separately, and neither one adjusts
              ' Quantity.
              If Not nodeObj.SelectSingleNode("./UnitOfMeasure") Is Nothing Then
                .UnitOfMeasure = nodeObj.SelectSingleNode("./UnitOfMeasure").InnerText
              End If
              If Not nodeObj.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                If Not nodeObj.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then
                  .OverrideUOMSetRef_ListID = nodeObj.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                End If
                If Not nodeObj.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then
                  .OverrideUOMSetRef_FullName = nodeObj.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                End If
              End If
              ' Rate and RatePercent are both read when both appear; neither is cleared because
              ' the other is present.
              If Not nodeObj.SelectSingleNode("./Rate") Is Nothing Then
                .Rate = nodeObj.SelectSingleNode("./Rate").InnerText
              End If
              If Not nodeObj.SelectSingleNode("./RatePercent") Is Nothing Then
                .RatePercent = nodeObj.SelectSingleNode("./RatePercent").InnerText
              End If
              ' This is the line's own class. When it is absent, the line does not inherit the
              ' order's ClassRef_ values.
              If Not nodeObj.SelectSingleNode("./ClassRef") Is Nothing Then
                If Not nodeObj.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
                  .ClassRef_ListID = nodeObj.SelectSingleNode("./ClassRef/ListID").InnerText
                End If
                If Not nodeObj.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
                  .ClassRef_FullName = nodeObj.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
              End If
              If Not nodeObj.SelectSingleNode("./Amount") Is Nothing Then
                .Amount = nodeObj.SelectSingleNode("./Amount").InnerText
              End If
              If Not nodeObj.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                If Not nodeObj.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then
                  ' The XML element InventorySiteRef maps to the InvSiteRef_ properties.
                  .InvSiteRef_ListID = nodeObj.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                End If
                If Not nodeObj.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then
                  .InvSiteRef_FullName = nodeObj.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                End If
              End If
              If Not nodeObj.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                If Not nodeObj.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then
                  ' The XML element InventorySiteLocationRef maps to the InvSiteLocRef_
                  ' properties.
                  .InvSiteLocRef_ListID = nodeObj.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                End If
                If Not nodeObj.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then
                  .InvSiteLocRef_FullName = nodeObj.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                End If
              End If
              ' SerialNumber and LotNumber are each taken as one text value per line, with no
              ' splitting into several numbers.
              If Not nodeObj.SelectSingleNode("./SerialNumber") Is Nothing Then
                .SerialNumber = nodeObj.SelectSingleNode("./SerialNumber").InnerText
              End If
              If Not nodeObj.SelectSingleNode("./LotNumber") Is Nothing Then
                .LotNumber = nodeObj.SelectSingleNode("./LotNumber").InnerText
              End If
              ' The line's SalesTaxCodeRef is kept apart from the order's CustomerSalesTaxCodeRef;
              ' no default is taken from the order.
              If Not nodeObj.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                If Not nodeObj.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then
                  .SalesTaxCodeRef_ListID = nodeObj.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                End If
                If Not nodeObj.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then
                  .SalesTaxCodeRef_FullName = nodeObj.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
              End If
              ' Invoiced is stored as received and is not compared with Quantity.
              If Not nodeObj.SelectSingleNode("./Invoiced") Is Nothing Then
                .Invoiced = nodeObj.SelectSingleNode("./Invoiced").InnerText
              End If
              ' A line's IsManuallyClosed is independent of the order-level IsManuallyClosed read
              ' above.
              If Not nodeObj.SelectSingleNode("./IsManuallyClosed") Is Nothing Then
                .IsManuallyClosed = nodeObj.SelectSingleNode("./IsManuallyClosed").InnerText
              End If
              ' Other1 and Other2 are read with InnerText, like the order's Other.
              If Not nodeObj.SelectSingleNode("./Other1") Is Nothing Then
                .Other1 = nodeObj.SelectSingleNode("./Other1").InnerText
              End If
              If Not nodeObj.SelectSingleNode("./Other2") Is Nothing Then
                .Other2 = nodeObj.SelectSingleNode("./Other2").InnerText
              End If
              ' Line-level custom fields follow the same positional rule as the order's: at most
              ' 15, stored as "name:value", later ones dropped, and a missing name or value aborts
              ' the whole order.
              Dim DataExtRetList2 As XmlNodeList = nodeObj.SelectNodes("./DataExtRet")
              ' This block sits inside With lineRet, so each .CustomField here writes to the line,
              ' not to the order, even though the property names are the same as the order's.
              If DataExtRetList2 Is Nothing = False Then
                Dim dataidx As Integer = 0
                ' dataidx is a separate counter, so the outer idx that later sets this line's
                ' SeqNum is not disturbed by the custom-field loop.
                For dataidx = 0 To DataExtRetList2.Count - 1
                  Dim dataideObj As XmlNode = DataExtRetList2.Item(dataidx)
                  Select Case dataidx
                    Case 0
                      ' For example, a line with one DataExtRet named Size and valued L gets
                      ' CustomField1 set to Size:L, and its other CustomField properties are left
                      ' alone.
                      .CustomField1 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 1
                      .CustomField2 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 2
                      .CustomField3 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 3
                      .CustomField4 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 4
                      .CustomField5 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 5
                      .CustomField6 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 6
                      .CustomField7 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 7
                      .CustomField8 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 8
                      .CustomField9 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 9
                      .CustomField10 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 10
                      .CustomField11 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 11
                      .CustomField12 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 12
                      .CustomField13 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 13
                      .CustomField14 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 14
                      .CustomField15 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                  End Select
                Next
              End If
              ' Lines use the same order key as linked transactions, the TxnID read at the top.
              .PARENT_IDKEY = _salesOrder.TxnID
              ' Top-level lines and groups are numbered separately, each starting from 1. A line
              ' and a group can both have SeqNum 1, and their relative order in the XML is not
              ' kept.
              .SeqNum = idx + 1
              ' The order's list is named explicitly because the enclosing With targets lineRet.
              _salesOrder.salesOrderLineRetList.Add(lineRet)
            End With
          Next
        End If
        ' Only groups directly under the order are gathered here. Each group's own lines are read
        ' inside the group loop below.
        Dim salesOrderLineGroupRetList As XmlNodeList = SalesOrderRet.SelectNodes("./SalesOrderLineGroupRet")
        If salesOrderLineGroupRetList Is Nothing = False Then
          Dim idx As Integer = 0
          ' Like the line and linked-transaction instances, this one is replaced at the start of
          ' each pass and is never added itself.
          Dim lineGroupRet As New SalesOrderLineGroupRet()
          For idx = 0 To salesOrderLineGroupRetList.Count - 1
            ' A new group object per iteration, so each list entry is a separate group.
            lineGroupRet = New SalesOrderLineGroupRet()
            Dim nodeObj As XmlNode = salesOrderLineGroupRetList.Item(idx)
            With lineGroupRet
              If Not nodeObj.SelectSingleNode("./TxnLineID") Is Nothing Then
                ' This must be read before the group's lines, which copy it into
                ' GroupPARENT_IDKEY.
                .TxnLineID = nodeObj.SelectSingleNode("./TxnLineID").InnerText
              End If
              If Not nodeObj.SelectSingleNode("./ItemGroupRef") Is Nothing Then
                If Not nodeObj.SelectSingleNode("./ItemGroupRef/ListID") Is Nothing Then
                  .ItemGroupRef_ListID = nodeObj.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                End If
                If Not nodeObj.SelectSingleNode("./ItemGroupRef/FullName") Is Nothing Then
                  .ItemGroupRef_FullName = nodeObj.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                End If
              End If
              If Not nodeObj.SelectSingleNode("./Desc") Is Nothing Then
                .Desc = nodeObj.SelectSingleNode("./Desc").InnerText
              End If
              ' The group's Quantity is stored as received. It is neither derived from its lines'
              ' quantities nor multiplied into them.
              If Not nodeObj.SelectSingleNode("./Quantity") Is Nothing Then
                .Quantity = nodeObj.SelectSingleNode("./Quantity").InnerText
              End If
              ' IsPrintItemsInGroup is only stored. It does not decide whether the group's lines
              ' are read; they are read either way.
              If Not nodeObj.SelectSingleNode("./IsPrintItemsInGroup") Is Nothing Then
                .IsPrintItemsInGroup = nodeObj.SelectSingleNode("./IsPrintItemsInGroup").InnerText
              End If
              ' The group's TotalAmount comes from the XML and is not summed from its lines. A
              ' group whose lines have Amount 5 and 7 keeps whatever TotalAmount it was given, not
              ' 12.
              If Not nodeObj.SelectSingleNode("./TotalAmount") Is Nothing Then
                .TotalAmount = nodeObj.SelectSingleNode("./TotalAmount").InnerText
              End If
              ' Lines inside a group repeat the top-level line field mapping, so a new line field
              ' has to be added in both places.
              Dim salesOrderLineRetList2 As XmlNodeList = nodeObj.SelectNodes("./SalesOrderLineRet")
              If salesOrderLineRetList2 Is Nothing = False Then
                Dim lineRetidx As Integer = 0
                ' This first line object is replaced on every pass and is never added itself.
                Dim lineRet2 As New SalesOrderLineRet()
                ' A group with no lines gives Count 0, so this loop is skipped and the group is
                ' still added with an empty line list.
                For lineRetidx = 0 To salesOrderLineRetList2.Count - 1
                  ' A new object per group line, so entries in the group's list are not the same
                  ' object.
                  lineRet2 = New SalesOrderLineRet()
                  ' A name separate from nodeObj is needed because nodeObj still refers to the
                  ' group element and is queried again after this loop for the group's own
                  ' DataExtRet.
                  Dim linenodeObj As XmlNode = salesOrderLineRetList2.Item(lineRetidx)
                  ' Inside this nested With, a leading dot means lineRet2. The group is reached
                  ' only by the name lineGroupRet, as in GroupPARENT_IDKEY and the Add below.
                  With lineRet2
                    ' This is the group line's own TxnLineID. The group's TxnLineID goes into
                    ' GroupPARENT_IDKEY, which is set later.
                    If Not linenodeObj.SelectSingleNode("./TxnLineID") Is Nothing Then
                      .TxnLineID = linenodeObj.SelectSingleNode("./TxnLineID").InnerText
                    End If
                    If Not linenodeObj.SelectSingleNode("./ItemRef") Is Nothing Then
                      If Not linenodeObj.SelectSingleNode("./ItemRef/ListID") Is Nothing Then
                        .ItemRef_ListID = linenodeObj.SelectSingleNode("./ItemRef/ListID").InnerText
                      End If
                      If Not linenodeObj.SelectSingleNode("./ItemRef/FullName") Is Nothing Then
                        .ItemRef_FullName = linenodeObj.SelectSingleNode("./ItemRef/FullName").InnerText
                      End If
                    End If
                    If Not linenodeObj.SelectSingleNode("./Desc") Is Nothing Then
                      .Desc = linenodeObj.SelectSingleNode("./Desc").InnerText
                    End If
                    If Not linenodeObj.SelectSingleNode("./Quantity") Is Nothing Then
                      .Quantity = linenodeObj.SelectSingleNode("./Quantity").InnerText
                    End If
                    If Not linenodeObj.SelectSingleNode("./UnitOfMeasure") Is Nothing Then
                      .UnitOfMeasure = linenodeObj.SelectSingleNode("./UnitOfMeasure").InnerText
                    End If
                    If Not linenodeObj.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                      If Not linenodeObj.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then
                        .OverrideUOMSetRef_ListID = linenodeObj.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                      End If
                      If Not linenodeObj.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then
                        .OverrideUOMSetRef_FullName = linenodeObj.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                      End If
                    End If
                    If Not linenodeObj.SelectSingleNode("./Rate") Is Nothing Then
                      .Rate = linenodeObj.SelectSingleNode("./Rate").InnerText
                    End If
                    If Not linenodeObj.SelectSingleNode("./RatePercent") Is Nothing Then
                      .RatePercent = linenodeObj.SelectSingleNode("./RatePercent").InnerText
                    End If
                    If Not linenodeObj.SelectSingleNode("./ClassRef") Is Nothing Then
                      If Not linenodeObj.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
                        .ClassRef_ListID = linenodeObj.SelectSingleNode("./ClassRef/ListID").InnerText
                      End If
                      If Not linenodeObj.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
                        .ClassRef_FullName = linenodeObj.SelectSingleNode("./ClassRef/FullName").InnerText
                      End If
                    End If
                    If Not linenodeObj.SelectSingleNode("./Amount") Is Nothing Then
                      .Amount = linenodeObj.SelectSingleNode("./Amount").InnerText
                    End If
                    If Not linenodeObj.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                      If Not linenodeObj.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then
                        .InvSiteRef_ListID = linenodeObj.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                      End If
                      If Not linenodeObj.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then
                        .InvSiteRef_FullName = linenodeObj.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                      End If
                    End If
                    If Not linenodeObj.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                      If Not linenodeObj.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then
                        .InvSiteLocRef_ListID = linenodeObj.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                      End If
                      If Not linenodeObj.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then
                        .InvSiteLocRef_FullName = linenodeObj.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                      End If
                    End If
                    If Not linenodeObj.SelectSingleNode("./SerialNumber") Is Nothing Then
                      .SerialNumber = linenodeObj.SelectSingleNode("./SerialNumber").InnerText
                    End If
                    If Not linenodeObj.SelectSingleNode("./LotNumber") Is Nothing Then
                      .LotNumber = linenodeObj.SelectSingleNode("./LotNumber").InnerText
                    End If
                    If Not linenodeObj.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                      If Not linenodeObj.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then
                        .SalesTaxCodeRef_ListID = linenodeObj.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                      End If
                      If Not linenodeObj.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then
                        .SalesTaxCodeRef_FullName = linenodeObj.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                      End If
                    End If
                    If Not linenodeObj.SelectSingleNode("./Invoiced") Is Nothing Then
                      .Invoiced = linenodeObj.SelectSingleNode("./Invoiced").InnerText
                    End If
                    If Not linenodeObj.SelectSingleNode("./IsManuallyClosed") Is Nothing Then
                      .IsManuallyClosed = linenodeObj.SelectSingleNode("./IsManuallyClosed").InnerText
                    End If
                    If Not linenodeObj.SelectSingleNode("./Other1") Is Nothing Then
                      .Other1 = linenodeObj.SelectSingleNode("./Other1").InnerText
                    End If
                    If Not linenodeObj.SelectSingleNode("./Other2") Is Nothing Then
                      .Other2 = linenodeObj.SelectSingleNode("./Other2").InnerText
                    End If
                    ' Custom fields for a group's lines follow the same 15-slot positional rule,
                    ' and the same abort on a missing name or value.
                    Dim DataExtRetList3 As XmlNodeList = linenodeObj.SelectNodes("./DataExtRet")
                    If DataExtRetList3 Is Nothing = False Then
                      Dim dataidx As Integer = 0
                      ' A group line with two DataExtRet elements fills CustomField1 and
                      ' CustomField2 of that line only. The group's and the order's CustomField
                      ' properties are left untouched.
                      For dataidx = 0 To DataExtRetList3.Count - 1
                        Dim dataideObj As XmlNode = DataExtRetList3.Item(dataidx)
                        Select Case dataidx
                          Case 0
                            .CustomField1 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 1
                            .CustomField2 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 2
                            .CustomField3 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 3
                            .CustomField4 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 4
                            .CustomField5 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 5
                            .CustomField6 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 6
                            .CustomField7 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 7
                            .CustomField8 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 8
                            .CustomField9 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 9
                            .CustomField10 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 10
                            .CustomField11 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 11
                            .CustomField12 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 12
                            .CustomField13 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 13
                            .CustomField14 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                          Case 14
                            .CustomField15 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                        End Select
                      Next
                    End If
                    .PARENT_IDKEY = _salesOrder.TxnID
                    ' Group lines carry two keys: the order's TxnID and the group's TxnLineID,
                    ' read earlier in this With block. Moving the group's TxnLineID read below
                    ' this loop would leave GroupPARENT_IDKEY without the group's value.
                    .GroupPARENT_IDKEY = lineGroupRet.TxnLineID
                    ' Numbering restarts at 1 inside each group, so the second line of any group
                    ' gets 2.
                    .SeqNum = lineRetidx + 1
                    ' Group lines go into the group's own list, not into the order's
                    ' salesOrderLineRetList.
                    lineGroupRet.salesOrderLineRetList.Add(lineRet2)
                  End With
                Next
              End If
              ' These are the group's own custom fields. The "./" prefix keeps the DataExtRet
              ' elements of its lines, already read above, out of this list.
              Dim DataExtRetList4 As XmlNodeList = nodeObj.SelectNodes("./DataExtRet")
              ' After the inner End With, a leading dot again means lineGroupRet, so these writes
              ' land on the group. If two group lines each carry three custom fields and the group
              ' carries one, the group ends with only CustomField1 set.
              If DataExtRetList4 Is Nothing = False Then
                Dim dataidx As Integer = 0
                For dataidx = 0 To DataExtRetList4.Count - 1
                  Dim dataideObj As XmlNode = DataExtRetList4.Item(dataidx)
                  Select Case dataidx
                    Case 0
                      .CustomField1 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 1
                      .CustomField2 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 2
                      .CustomField3 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 3
                      .CustomField4 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 4
                      .CustomField5 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 5
                      .CustomField6 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 6
                      .CustomField7 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 7
                      .CustomField8 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 8
                      .CustomField9 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 9
                      .CustomField10 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 10
                      .CustomField11 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 11
                      .CustomField12 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 12
                      .CustomField13 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 13
                      .CustomField14 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                    Case 14
                      .CustomField15 = dataideObj.SelectSingleNode("./DataExtName").InnerText & ":" & dataideObj.SelectSingleNode("./DataExtValue").InnerText
                  End Select
                Next
              End If
              ' The group's lines were already added before this point, but they took the order's
              ' TxnID straight from _salesOrder, so setting the group's key this late does not
              ' affect them.
              .PARENT_IDKEY = _salesOrder.TxnID
              ' Groups are numbered from 1 in document order, independently of top-level lines.
              .SeqNum = idx + 1
              ' The group enters the order's list with its line list already filled. If any of its
              ' lines or custom fields had thrown, the Catch would have dropped the whole order,
              ' this group included.
              _salesOrder.salesOrderLineGroupRetList.Add(lineGroupRet)
            End With
          Next
        End If
      End With
      ' Reached only when every field and child above was read without an exception, so a partly
      ' read order never enters the list.
      _salesOrderList.Add(_salesOrder)
    Catch ex As Exception
      ' Only the exception's message is logged, not its stack trace.
      glog.LogEntry(gError, ex.Message, gAppName, False)
      ' The failure is also recorded against TableNameQB under this method's name. Nothing is
      ' rethrown, so the caller sees only a list that lacks this order.
      NewError(TableNameQB, "WalkSalesOrderRet", ex.Message, "", Nothing)
    End Try
  End Sub

End Class
