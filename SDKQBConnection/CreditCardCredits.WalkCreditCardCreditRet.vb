' Builds one CreditCardCredit object from a single credit-card-credit XML element and appends it
' to a list supplied by the caller. It reads the header fields first, then three groups of child
' lines: expense lines, item lines, and item-group lines, where each group line carries its own
' nested item lines. Every child line records the credit's TxnID and a 1-based position, so the
' TxnID has to be read before the line loops run. The method relies on shared state (gCancel,
' glog, gError, gMyName, NewError). Any exception discards the whole credit after logging it, so
' the list gains either one complete object or nothing.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Partial Public Class CreditCardCredits

    ''' <summary>
    ''' Reads CreditCardCreditRet only through relative XPath ("./Name"), which matches direct
    ''' children and never deeper descendants. The caller's list is a reference type, so the Add at
    ''' the end changes the caller's own list even though the parameter is ByVal. The method returns
    ''' no value, so the only visible results are that one list entry, or a log entry and a NewError
    ''' record when parsing fails.
    ''' </summary>
    Private Sub WalkCreditCardCreditRet(ByVal CreditCardCreditRet As XmlNode, ByVal _creditCardCreditList As List(Of CreditCardCredit))

        ' The single Try wraps the whole parse, so a failure anywhere (a missing DataExtName, a
        ' failed implicit conversion) skips the final Add. Lines already attached to the
        ' half-built credit are discarded together with it.
        Try
            ' The shared cancel flag is checked only here, on entry. Once parsing of a credit has
            ' started, it runs to completion even if gCancel becomes True partway through.
            If gCancel = True Then
                Exit Sub
            End If
            ' A Nothing node produces no object and no error entry. The caller's list is left
            ' unchanged.
            If CreditCardCreditRet Is Nothing Then
                Exit Sub
            End If

            'Instantiate Credit Card Credit Object
            Dim creditCardCredit As New CreditCardCredit
            ' Every property below is assigned only when its element exists. An absent element
            ' leaves whatever value the CreditCardCredit constructor gave that property, so
            ' missing and empty elements are not told apart by later code: an empty element
            ' assigns "" while a missing one keeps the default.
            With creditCardCredit
                'Get value of TxnID 
                If Not CreditCardCreditRet.SelectSingleNode("./TxnID") Is Nothing Then
                    ' TxnID is read first because each expense line, item line and group line
                    ' later copies it into PARENT_IDKEY. If the element is absent, those children
                    ' receive the constructor's default TxnID instead.
                    .TxnID = CreditCardCreditRet.SelectSingleNode("./TxnID").InnerText
                End If
                'Get value of TimeCreated
                If Not CreditCardCreditRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    ' InnerText is always a string. With Option Strict Off, assigning it to a
                    ' property that is not a String makes VB convert it at run time. Text that
                    ' cannot be converted raises an exception, which the Catch turns into a
                    ' dropped credit.
                    .TimeCreated = CreditCardCreditRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                'Get value of TimeModified 
                If Not CreditCardCreditRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    ' Each field calls SelectSingleNode twice: once to test for existence and once
                    ' to read. Both calls evaluate the same path against the same node, so they
                    ' return the same element.
                    .TimeModified = CreditCardCreditRet.SelectSingleNode("./TimeModified").InnerText
                End If
                'Get value of EditSequence
                If Not CreditCardCreditRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    ' EditSequence is copied exactly as received, with no trimming or
                    ' reformatting.
                    .EditSequence = CreditCardCreditRet.SelectSingleNode("./EditSequence").InnerText
                End If
                'Get value of TxnNumber
                If Not CreditCardCreditRet.SelectSingleNode("./TxnNumber") Is Nothing Then
                    ' TxnNumber is read the same way as the other scalars. If the property is
                    ' numeric, text like "17" converts implicitly, while non-numeric text raises
                    ' an exception into the Catch.
                    .TxnNumber = CreditCardCreditRet.SelectSingleNode("./TxnNumber").InnerText
                End If

                'Get value of AccountRef
                If Not CreditCardCreditRet.SelectSingleNode("./AccountRef") Is Nothing Then
                    ' Reference elements are handled in two levels. The parent element must exist,
                    ' and then ListID and FullName are each checked on their own. A reference that
                    ' carries only FullName therefore sets only AccountRef_FullName, and
                    ' AccountRef_ListID keeps its default.
                    If Not CreditCardCreditRet.SelectSingleNode("./AccountRef/ListID") Is Nothing Then
                        .AccountRef_ListID = CreditCardCreditRet.SelectSingleNode("./AccountRef/ListID").InnerText
                    End If

                    ' FullName is read independently of ListID, so neither one is required for the
                    ' other to be stored.
                    If Not CreditCardCreditRet.SelectSingleNode("./AccountRef/FullName") Is Nothing Then
                        .AccountRef_FullName = CreditCardCreditRet.SelectSingleNode("./AccountRef/FullName").InnerText
                    End If
                End If


                'Get value of PayeeEntityRef
                If Not CreditCardCreditRet.SelectSingleNode("./PayeeEntityRef") Is Nothing Then
                    ' The payee reference follows the same two-level pattern. A PayeeEntityRef
                    ' element with no children sets neither property.
                    If Not CreditCardCreditRet.SelectSingleNode("./PayeeEntityRef/ListID") Is Nothing Then
                        .PayeeEntityRef_ListID = CreditCardCreditRet.SelectSingleNode("./PayeeEntityRef/ListID").InnerText
                    End If

                    ' As with ListID, a missing FullName leaves PayeeEntityRef_FullName at its
                    ' constructor value.
                    If Not CreditCardCreditRet.SelectSingleNode("./PayeeEntityRef/FullName") Is Nothing Then
                        .PayeeEntityRef_FullName = CreditCardCreditRet.SelectSingleNode("./PayeeEntityRef/FullName").InnerText
                    End If
                End If


                'Get value of TxnDate
                If Not CreditCardCreditRet.SelectSingleNode("./TxnDate") Is Nothing Then
                    ' TxnDate goes through the same implicit conversion as the other scalars. If
                    ' the property is a Date, the conversion follows VB's culture-aware
                    ' string-to-date rules.
                    .TxnDate = CreditCardCreditRet.SelectSingleNode("./TxnDate").InnerText
                End If
                'Get value of Amount
                If Not CreditCardCreditRet.SelectSingleNode("./Amount") Is Nothing Then
                    ' If Amount is a numeric property, text such as "125.50" converts under Option
                    ' Strict Off. The decimal separator is interpreted according to the current
                    ' culture.
                    .Amount = CreditCardCreditRet.SelectSingleNode("./Amount").InnerText
                End If

                'Get value of CurrencyRef
                If Not CreditCardCreditRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
                    ' The currency reference is optional. When it is absent, both CurrencyRef
                    ' properties keep their defaults.
                    If Not CreditCardCreditRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then
                        .CurrencyRef_ListID = CreditCardCreditRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    End If

                    ' FullName is stored even when ListID is missing, exactly as for the other
                    ' reference pairs.
                    If Not CreditCardCreditRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then
                        .CurrencyRef_FullName = CreditCardCreditRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                    End If
                End If


                'Get value of ExchangeRate
                If Not CreditCardCreditRet.SelectSingleNode("./ExchangeRate") Is Nothing Then
                    ' ExchangeRate is stored as received. Nothing here checks it against Amount or
                    ' AmountInHomeCurrency.
                    .ExchangeRate = CreditCardCreditRet.SelectSingleNode("./ExchangeRate").InnerText
                End If
                'Get value of AmountInHomeCurrency
                If Not CreditCardCreditRet.SelectSingleNode("./AmountInHomeCurrency") Is Nothing Then
                    ' AmountInHomeCurrency is copied directly from the element rather than
                    ' calculated from Amount and ExchangeRate.
                    .AmountInHomeCurrency = CreditCardCreditRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                End If
                'Get value of RefNumber
                If Not CreditCardCreditRet.SelectSingleNode("./RefNumber") Is Nothing Then
                    ' RefNumber is read as plain text, with no conversion or validation.
                    .RefNumber = CreditCardCreditRet.SelectSingleNode("./RefNumber").InnerText
                End If
                'Get value of Memo
                If Not CreditCardCreditRet.SelectSingleNode("./Memo") Is Nothing Then
                    ' Memo keeps its InnerText exactly, including any whitespace inside the
                    ' element.
                    .Memo = CreditCardCreditRet.SelectSingleNode("./Memo").InnerText
                End If
                'Get value of IsTaxIncluded
                If Not CreditCardCreditRet.SelectSingleNode("./IsTaxIncluded") Is Nothing Then
                    ' If IsTaxIncluded is a Boolean property, the implicit conversion accepts text
                    ' such as "true" or "false" in any letter case. Other text raises an exception
                    ' into the Catch.
                    .IsTaxIncluded = CreditCardCreditRet.SelectSingleNode("./IsTaxIncluded").InnerText
                End If

                'Get value of SalesTaxCodeRef
                If Not CreditCardCreditRet.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                    ' This is the header-level tax code reference. Each expense line and item line
                    ' reads its own SalesTaxCodeRef separately below, and nothing here copies the
                    ' header value down to the lines.
                    If Not CreditCardCreditRet.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then
                        .SalesTaxCodeRef_ListID = CreditCardCreditRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    End If

                    If Not CreditCardCreditRet.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then
                        ' As with the other reference pairs, FullName is stored on its own when
                        ' present.
                        .SalesTaxCodeRef_FullName = CreditCardCreditRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                    End If
                End If

                'Get value of ExternalGUID
                If Not CreditCardCreditRet.SelectSingleNode("./ExternalGUID") Is Nothing Then
                    ' ExternalGUID is the last header field read. Every step after this builds
                    ' child lines that attach to the creditCardCredit object.
                    .ExternalGUID = CreditCardCreditRet.SelectSingleNode("./ExternalGUID").InnerText
                End If

                ' The path selects only direct ExpenseLineRet children of the credit, in document
                ' order. That order decides each line's SeqNum.
                Dim expenseLineRetList As XmlNodeList = CreditCardCreditRet.SelectNodes("./ExpenseLineRet")
                ' If no ExpenseLineRet children exist, the list has Count 0. The loop range then
                ' becomes 0 To -1, which runs no iterations.
                If Not expenseLineRetList Is Nothing Then
                    ' The instance created here never reaches the list, because the loop replaces
                    ' it before each use.
                    Dim i As Integer = 0
                    Dim expenseLineRet As New ExpenseLineRet
                    ' Index i is zero-based, and each line's stored position is i + 1.
                    For i = 0 To expenseLineRetList.Count - 1
                        ' A new object is required on every pass. The list stores references, so
                        ' reusing one object would make every entry point to the last line parsed.
                        expenseLineRet = New ExpenseLineRet
                        ' All later lookups in this pass are relative to this one line element,
                        ' never to the credit.
                        Dim node As XmlNode = expenseLineRetList.Item(i)
                        With expenseLineRet
                            'Get value of TxnLineID
                            If Not node.SelectSingleNode("./TxnLineID") Is Nothing Then
                                ' Line fields use the same presence checks as the header, so
                                ' absent elements keep the ExpenseLineRet constructor's defaults.
                                .TxnLineID = node.SelectSingleNode("./TxnLineID").InnerText
                            End If
                            'Get value of AccountRef
                            If Not node.SelectSingleNode("./AccountRef") Is Nothing Then
                                ' The line's account reference follows the two-level rule: the
                                ' parent element must exist, then ListID and FullName are each
                                ' optional.
                                If Not node.SelectSingleNode("./AccountRef/ListID") Is Nothing Then
                                    .AccountRef_ListID = node.SelectSingleNode("./AccountRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./AccountRef/FullName") Is Nothing Then
                                    .AccountRef_FullName = node.SelectSingleNode("./AccountRef/FullName").InnerText
                                End If
                            End If

                            'Get value of Amount
                            If Not node.SelectSingleNode("./Amount") Is Nothing Then
                                ' The line Amount is stored on its own. Nothing here adds up the
                                ' line amounts or compares them with the header Amount.
                                .Amount = node.SelectSingleNode("./Amount").InnerText
                            End If
                            'Get value of Memo
                            If Not node.SelectSingleNode("./Memo") Is Nothing Then
                                ' The line Memo is separate from the header Memo, and neither one
                                ' is used as a fallback for the other.
                                .Memo = node.SelectSingleNode("./Memo").InnerText
                            End If

                            'Get value of CustomerRef
                            If Not node.SelectSingleNode("./CustomerRef") Is Nothing Then
                                ' The customer reference is optional per line, so different lines
                                ' of one credit can reference different customers or none.
                                If Not node.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then
                                    .CustomerRef_ListID = node.SelectSingleNode("./CustomerRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then
                                    .CustomerRef_FullName = node.SelectSingleNode("./CustomerRef/FullName").InnerText
                                End If
                            End If


                            'Get value of ClassRef
                            If Not node.SelectSingleNode("./ClassRef") Is Nothing Then
                                ' The class reference uses the same two-level read.
                                If Not node.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
                                    .ClassRef_ListID = node.SelectSingleNode("./ClassRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
                                    .ClassRef_FullName = node.SelectSingleNode("./ClassRef/FullName").InnerText
                                End If
                            End If


                            'Get value of SalesTaxCodeRef
                            If Not node.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                ' Each line's tax code reference is read here independently of the
                                ' header SalesTaxCodeRef.
                                If Not node.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then
                                    .SalesTaxCodeRef_ListID = node.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then
                                    .SalesTaxCodeRef_FullName = node.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                End If
                            End If


                            'Get value of BillableStatus
                            If Not node.SelectSingleNode("./BillableStatus") Is Nothing Then
                                ' BillableStatus is copied as text, with no check against any list
                                ' of allowed values.
                                .BillableStatus = node.SelectSingleNode("./BillableStatus").InnerText
                            End If

                            'Get value of SalesRepRef
                            If Not node.SelectSingleNode("./SalesRepRef") Is Nothing Then
                                ' The sales rep reference is the last reference read for expense
                                ' lines.
                                If Not node.SelectSingleNode("./SalesRepRef/ListID") Is Nothing Then
                                    .SalesRepRef_ListID = node.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./SalesRepRef/FullName") Is Nothing Then
                                    .SalesRepRef_FullName = node.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                End If
                            End If

                            ' DataExtRet children carry custom fields. Their order in the document
                            ' decides which CustomField slot each one fills.
                            Dim customNodeList As XmlNodeList = node.SelectNodes("./DataExtRet")
                            If Not customNodeList Is Nothing Then
                                Dim j As Integer = 0
                                Dim custom As XmlNode
                                ' A line with no DataExtRet children runs no iterations, and all
                                ' fifteen CustomField properties keep their defaults.
                                For j = 0 To customNodeList.Count - 1
                                    custom = customNodeList.Item(j)
                                    ' The position j maps to a fixed slot: 0 goes to CustomField1,
                                    ' 1 to CustomField2, and so on up to 14 and CustomField15.
                                    ' There is no Case Else, so a sixteenth or later DataExtRet is
                                    ' read from the list but stored nowhere.
                                    Select Case j
                                        Case 0
                                            ' Each slot holds the name and value joined by a
                                            ' colon. For example, DataExtName "Color" with
                                            ' DataExtValue "Red" gives "Color:Red". If either
                                            ' child element is missing, SelectSingleNode returns
                                            ' Nothing and reading InnerText throws, which drops
                                            ' the whole credit through the Catch.
                                            .CustomField1 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            ' The same concatenation applies to every slot. A name
                                            ' or value that itself contains a colon makes the
                                            ' stored text ambiguous when split later, because
                                            ' nothing here escapes it.
                                            .CustomField10 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            ' Index 14 is the highest position handled, which caps
                                            ' this line type at fifteen stored custom fields.
                                            .CustomField15 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next j
                            End If
                        End With

                        ' The credit's TxnID is copied here, after the header has been parsed.
                        ' This link is what ties the line back to its credit once the objects are
                        ' separated.
                        expenseLineRet.PARENT_IDKEY = creditCardCredit.TxnID
                        ' SeqNum is 1-based and follows document order. For example, the third
                        ' ExpenseLineRet element gets SeqNum 3.
                        expenseLineRet.SeqNum = i + 1

                        ' The line is added only after all its fields and links are set, so the
                        ' list never holds a partly filled line from a completed pass.
                        creditCardCredit.expenseLineRetList.Add(expenseLineRet)
                    Next
                End If

                'Parse item line
                Dim itemLineRetList As XmlNodeList = CreditCardCreditRet.SelectNodes("./ItemLineRet")
                ' Only direct ItemLineRet children are matched here. Item lines nested inside an
                ' ItemGroupLineRet are not picked up by this loop and are handled in the group
                ' loop below.
                If Not itemLineRetList Is Nothing Then
                    Dim i As Integer = 0
                    ' As with the expense lines, this first instance is replaced before it is ever
                    ' used.
                    Dim itemLineRet As New ItemLineRet
                    Dim node As XmlNode
                    ' Item lines keep their own counter, starting at 0. Their SeqNum numbering is
                    ' therefore independent of the expense lines, and both sets start at 1.
                    For i = 0 To itemLineRetList.Count - 1
                        ' A new object per pass keeps every list entry a distinct object.
                        itemLineRet = New ItemLineRet
                        node = itemLineRetList.Item(i)
                        With itemLineRet
                            'Get value of TxnLineID
                            If Not node.SelectSingleNode("./TxnLineID") Is Nothing Then
                                ' Item line fields use the same presence-checked reads, so missing
                                ' elements keep the ItemLineRet defaults.
                                .TxnLineID = node.SelectSingleNode("./TxnLineID").InnerText
                            End If
                            'Get value of ItemRef
                            If Not node.SelectSingleNode("./ItemRef") Is Nothing Then
                                If Not node.SelectSingleNode("./ItemRef/ListID") Is Nothing Then
                                    ' ItemRef is read with the two-level rule: the element must
                                    ' exist, and its ListID and FullName are each optional.
                                    .ItemRef_ListID = node.SelectSingleNode("./ItemRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./ItemRef/FullName") Is Nothing Then
                                    .ItemRef_FullName = node.SelectSingleNode("./ItemRef/FullName").InnerText
                                End If
                            End If
                            'Get value of SalesRepRef
                            If Not node.SelectSingleNode("./SalesRepRef") Is Nothing Then
                                If Not node.SelectSingleNode("./SalesRepRef/ListID") Is Nothing Then
                                    ' Sales rep data on an item line is read the same way as on
                                    ' expense lines.
                                    .SalesRepRef_ListID = node.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./SalesRepRef/FullName") Is Nothing Then
                                    .SalesRepRef_FullName = node.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                End If
                            End If
                            'Get value of InventorySiteRef
                            If Not node.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                                If Not node.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then
                                    ' The InventorySiteRef element is stored in properties named
                                    ' InvSiteRef_ListID and InvSiteRef_FullName.
                                    .InvSiteRef_ListID = node.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then
                                    .InvSiteRef_FullName = node.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                End If
                            End If
                            'Get value of InventorySiteLocationRef
                            If Not node.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                If Not node.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then
                                    ' The InventorySiteLocationRef element is stored in the
                                    ' InvSiteLocRef properties.
                                    .InvSiteLocRef_ListID = node.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then
                                    .InvSiteLocRef_FullName = node.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                End If
                            End If
                            'Get value of SerialNumber
                            If Not node.SelectSingleNode("./SerialNumber") Is Nothing Then
                                ' SerialNumber and LotNumber are each copied as text whenever
                                ' present. The code does not require either one, and does not
                                ' prevent both from being set.
                                .SerialNumber = node.SelectSingleNode("./SerialNumber").InnerText
                            End If
                            'Get value of LotNumber
                            If Not node.SelectSingleNode("./LotNumber") Is Nothing Then
                                .LotNumber = node.SelectSingleNode("./LotNumber").InnerText
                            End If
                            'Get value of Desc
                            If Not node.SelectSingleNode("./Desc") Is Nothing Then
                                ' Desc is copied without trimming or any length check.
                                .Desc = node.SelectSingleNode("./Desc").InnerText
                            End If
                            'Get value of Quantity
                            If Not node.SelectSingleNode("./Quantity") Is Nothing Then
                                ' If Quantity is numeric, text like "3" or "2.5" converts
                                ' implicitly. Nothing here checks Quantity against Cost and
                                ' Amount.
                                .Quantity = node.SelectSingleNode("./Quantity").InnerText
                            End If
                            'Get value of UnitOfMeasure
                            If Not node.SelectSingleNode("./UnitOfMeasure") Is Nothing Then
                                .UnitOfMeasure = node.SelectSingleNode("./UnitOfMeasure").InnerText
                            End If
                            'Get value of Cost
                            If Not node.SelectSingleNode("./Cost") Is Nothing Then
                                ' Cost is stored exactly as given, and Amount is read separately
                                ' below rather than derived from Cost × Quantity. For example,
                                ' Quantity 2 and Cost 10 do not produce an Amount of 20 here.
                                .Cost = node.SelectSingleNode("./Cost").InnerText
                            End If
                            'Get value of Amount
                            If Not node.SelectSingleNode("./Amount") Is Nothing Then
                                .Amount = node.SelectSingleNode("./Amount").InnerText
                            End If
                            'Get value of CustomerRef
                            If Not node.SelectSingleNode("./CustomerRef") Is Nothing Then
                                If Not node.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then
                                    ' The customer reference on item lines uses the same two-level
                                    ' read as the other references.
                                    .CustomerRef_ListID = node.SelectSingleNode("./CustomerRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then
                                    .CustomerRef_FullName = node.SelectSingleNode("./CustomerRef/FullName").InnerText
                                End If
                            End If
                            'Get value of ClassRef
                            If Not node.SelectSingleNode("./ClassRef") Is Nothing Then
                                If Not node.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
                                    ' The class reference is optional per item line.
                                    .ClassRef_ListID = node.SelectSingleNode("./ClassRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
                                    .ClassRef_FullName = node.SelectSingleNode("./ClassRef/FullName").InnerText
                                End If
                            End If
                            'Get value of SalesTaxCodeRef
                            If Not node.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                If Not node.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then
                                    ' This is the item line's own tax code reference, read
                                    ' separately from the header and from any other line.
                                    .SalesTaxCodeRef_ListID = node.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then
                                    .SalesTaxCodeRef_FullName = node.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                End If
                            End If
                            'Get value of BillableStatus
                            If Not node.SelectSingleNode("./BillableStatus") Is Nothing Then
                                ' BillableStatus is copied as text.
                                .BillableStatus = node.SelectSingleNode("./BillableStatus").InnerText
                            End If
                            'Get value of LinkToTxnTxnID
                            If Not node.SelectSingleNode("./LinkToTxnTxnID") Is Nothing Then
                                ' The LinkToTxnTxnID element is stored in LinkedTxnID.
                                .LinkedTxnID = node.SelectSingleNode("./LinkToTxnTxnID").InnerText
                            End If
                            'Get value of LinkToTxnTxnLineID
                            If Not node.SelectSingleNode("./LinkToTxnTxnLineID") Is Nothing Then
                                ' The LinkToTxnTxnLineID element is stored in LinkedTxnLineID. The
                                ' two link values are read independently, so one can be set
                                ' without the other.
                                .LinkedTxnLineID = node.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                            End If

                            ' Item lines map their custom fields with the same slot rule as
                            ' expense lines.
                            Dim customNodeList As XmlNodeList = node.SelectNodes("./DataExtRet")
                            If Not customNodeList Is Nothing Then
                                Dim j As Integer = 0
                                Dim custom As XmlNode
                                For j = 0 To customNodeList.Count - 1
                                    custom = customNodeList.Item(j)
                                    ' j from 0 to 14 fills CustomField1 to CustomField15, and any
                                    ' later positions are ignored.
                                    Select Case j
                                        Case 0
                                            ' The "Name:Value" format matches the expense lines. A
                                            ' DataExtRet without both child elements throws and
                                            ' drops the credit.
                                            .CustomField1 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            ' This is the last slot available for item lines.
                                            .CustomField15 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next j
                            End If
                        End With

                        ' This carries the same parent link as the expense lines, pointing to the
                        ' credit's TxnID.
                        itemLineRet.PARENT_IDKEY = creditCardCredit.TxnID
                        ' The 1-based position counts only direct item lines of the credit. Item
                        ' lines inside groups are numbered separately, within their own group.
                        itemLineRet.SeqNum = i + 1
                        ' Direct item lines go into the credit's own itemLineRetList. Grouped item
                        ' lines go into their group's list instead.
                        creditCardCredit.itemLineRetList.Add(itemLineRet)
                    Next
                End If

                'Get value of ItemGroupLineRet
                'Set field value for ItemGroupLineRet
                Dim itemGroupLineRetList As XmlNodeList = CreditCardCreditRet.SelectNodes("./ItemGroupLineRet")

                ' An empty group list skips the whole block, including all nested item-line
                ' parsing.
                If Not itemGroupLineRetList Is Nothing Then
                    Dim i As Integer = 0
                    ' As in the other loops, this instance is replaced on the first pass.
                    Dim itemGroupLineRet As New ItemGroupLineRet
                    For i = 0 To itemGroupLineRetList.Count - 1
                        ' Each group needs its own object, because the group owns the nested
                        ' itemLineRetList that the inner loop fills.
                        itemGroupLineRet = New ItemGroupLineRet
                        Dim node As XmlNode = itemGroupLineRetList.Item(i)
                        With itemGroupLineRet
                            'Get value of TxnLineID
                            If Not node.SelectSingleNode("./TxnLineID") Is Nothing Then
                                ' The group's TxnLineID must be read before the inner loop runs.
                                ' Each nested item line copies it into GroupPARENT_IDKEY, and if
                                ' it is absent they receive the default.
                                .TxnLineID = node.SelectSingleNode("./TxnLineID").InnerText
                            End If
                            'Get value of ItemGroupRef
                            If Not node.SelectSingleNode("./ItemGroupRef") Is Nothing Then
                                If Not node.SelectSingleNode("./ItemGroupRef/ListID") Is Nothing Then
                                    ' The group's item reference identifies the group item itself,
                                    ' separately from the ItemRef on each nested line.
                                    .ItemGroupRef_ListID = node.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                End If

                                If Not node.SelectSingleNode("./ItemGroupRef/FullName") Is Nothing Then
                                    .ItemGroupRef_FullName = node.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                                End If
                            End If

                            'Get value of Desc
                            If Not node.SelectSingleNode("./Desc") Is Nothing Then
                                ' The group's own description, quantity and unit are read from the
                                ' group element, not from its nested lines.
                                .Desc = node.SelectSingleNode("./Desc").InnerText
                            End If
                            'Get value of Quantity
                            If Not node.SelectSingleNode("./Quantity") Is Nothing Then
                                .Quantity = node.SelectSingleNode("./Quantity").InnerText
                            End If
                            'Get value of UnitOfMeasure
                            If Not node.SelectSingleNode("./UnitOfMeasure") Is Nothing Then
                                .UnitOfMeasure = node.SelectSingleNode("./UnitOfMeasure").InnerText
                            End If
                            'Get value of TotalAmount
                            If Not node.SelectSingleNode("./TotalAmount") Is Nothing Then
                                ' TotalAmount is copied from the element. Nothing here checks it
                                ' against the sum of the nested line amounts.
                                .TotalAmount = node.SelectSingleNode("./TotalAmount").InnerText
                            End If


                            ' Group-level custom fields come only from the group element's direct
                            ' DataExtRet children. Custom fields on nested lines are read in the
                            ' inner loop.
                            Dim customNodeList As XmlNodeList = node.SelectNodes("./DataExtRet")
                            If Not customNodeList Is Nothing Then
                                Dim j As Integer = 0
                                Dim custom As XmlNode
                                For j = 0 To customNodeList.Count - 1
                                    custom = customNodeList.Item(j)
                                    ' Positions 0 to 14 map to CustomField1 to CustomField15 on
                                    ' the group object, and later positions are dropped.
                                    Select Case j
                                        Case 0
                                            ' This uses the same "Name:Value" join as the line
                                            ' custom fields, and the same exception path when a
                                            ' child element is missing.
                                            .CustomField1 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            ' This is the final slot for group custom fields.
                                            .CustomField15 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next j
                            End If
                        End With

                        ' The group links to its credit through the credit's TxnID, just like the
                        ' other line types.
                        itemGroupLineRet.PARENT_IDKEY = creditCardCredit.TxnID
                        ' Group positions are 1-based and counted separately from expense and item
                        ' lines. For example, the second group element gets SeqNum 2.
                        itemGroupLineRet.SeqNum = i + 1

                        'Set field value for ItemLineRet
                        Dim itemLineRetListOfGroup As XmlNodeList = node.SelectNodes("./ItemLineRet")

                        ' A group with no nested item lines still gets added to the credit below,
                        ' with an empty itemLineRetList.
                        If Not itemLineRetListOfGroup Is Nothing Then
                            ' This first instance is overwritten at the top of each pass.
                            Dim itemLineRet As New ItemLineRet
                            Dim k As Integer = 0
                            ' k restarts at 0 for every group, so nested SeqNum values repeat
                            ' across groups. Two groups with two lines each both give SeqNum 1 and
                            ' 2, and GroupPARENT_IDKEY is what tells them apart.
                            For k = 0 To itemLineRetListOfGroup.Count - 1
                                Dim innerNode As XmlNode = itemLineRetListOfGroup.Item(k)
                                ' A new object per nested line keeps each entry in the group's
                                ' list distinct.
                                itemLineRet = New ItemLineRet
                                With itemLineRet
                                    'Get value of TxnLineID
                                    If Not innerNode.SelectSingleNode("./TxnLineID") Is Nothing Then
                                        ' All nested reads use innerNode, so they see only that
                                        ' nested line's children and never the group's or the
                                        ' credit's elements.
                                        .TxnLineID = innerNode.SelectSingleNode("./TxnLineID").InnerText
                                    End If
                                    'Get value of ItemRef
                                    If Not innerNode.SelectSingleNode("./ItemRef") Is Nothing Then
                                        If Not innerNode.SelectSingleNode("./ItemRef/ListID") Is Nothing Then
                                            ' Nested lines read the same set of fields as direct
                                            ' item lines, with the same presence checks and
                                            ' two-level reference reads.
                                            .ItemRef_ListID = innerNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                        End If

                                        If Not innerNode.SelectSingleNode("./ItemRef/FullName") Is Nothing Then
                                            .ItemRef_FullName = innerNode.SelectSingleNode("./ItemRef/FullName").InnerText
                                        End If
                                    End If
                                    'Get value of SalesRepRef
                                    If Not innerNode.SelectSingleNode("./SalesRepRef") Is Nothing Then
                                        If Not innerNode.SelectSingleNode("./SalesRepRef/ListID") Is Nothing Then
                                            .SalesRepRef_ListID = innerNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                        End If

                                        If Not innerNode.SelectSingleNode("./SalesRepRef/FullName") Is Nothing Then
                                            .SalesRepRef_FullName = innerNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                        End If
                                    End If
                                    'Get value of InventorySiteRef
                                    If Not innerNode.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                                        If Not innerNode.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then
                                            ' InventorySiteRef is stored in the InvSiteRef
                                            ' properties, matching the direct item lines.
                                            .InvSiteRef_ListID = innerNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                        End If

                                        If Not innerNode.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then
                                            .InvSiteRef_FullName = innerNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                        End If
                                    End If
                                    'Get value of InventorySiteLocationRef
                                    If Not innerNode.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                        If Not innerNode.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then
                                            ' InventorySiteLocationRef is stored in the
                                            ' InvSiteLocRef properties.
                                            .InvSiteLocRef_ListID = innerNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                        End If

                                        If Not innerNode.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then
                                            .InvSiteLocRef_FullName = innerNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                        End If
                                    End If
                                    'Get value of SerialNumber
                                    If Not innerNode.SelectSingleNode("./SerialNumber") Is Nothing Then
                                        .SerialNumber = innerNode.SelectSingleNode("./SerialNumber").InnerText
                                    End If
                                    'Get value of LotNumber
                                    If Not innerNode.SelectSingleNode("./LotNumber") Is Nothing Then
                                        .LotNumber = innerNode.SelectSingleNode("./LotNumber").InnerText
                                    End If
                                    'Get value of Desc
                                    If Not innerNode.SelectSingleNode("./Desc") Is Nothing Then
                                        .Desc = innerNode.SelectSingleNode("./Desc").InnerText
                                    End If
                                    'Get value of Quantity
                                    If Not innerNode.SelectSingleNode("./Quantity") Is Nothing Then
                                        ' Quantity on a nested line is its own value. Nothing here
                                        ' scales it by the group's Quantity.
                                        .Quantity = innerNode.SelectSingleNode("./Quantity").InnerText
                                    End If
                                    'Get value of UnitOfMeasure
                                    If Not innerNode.SelectSingleNode("./UnitOfMeasure") Is Nothing Then
                                        .UnitOfMeasure = innerNode.SelectSingleNode("./UnitOfMeasure").InnerText
                                    End If
                                    'Get value of Cost
                                    If Not innerNode.SelectSingleNode("./Cost") Is Nothing Then
                                        .Cost = innerNode.SelectSingleNode("./Cost").InnerText
                                    End If
                                    'Get value of Amount
                                    If Not innerNode.SelectSingleNode("./Amount") Is Nothing Then
                                        ' Nested line amounts are stored as read. Nothing here
                                        ' reconciles them with the group's TotalAmount.
                                        .Amount = innerNode.SelectSingleNode("./Amount").InnerText
                                    End If
                                    'Get value of CustomerRef
                                    If Not innerNode.SelectSingleNode("./CustomerRef") Is Nothing Then
                                        If Not innerNode.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then
                                            .CustomerRef_ListID = innerNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                        End If

                                        If Not innerNode.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then
                                            .CustomerRef_FullName = innerNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                                        End If
                                    End If
                                    'Get value of ClassRef
                                    If Not innerNode.SelectSingleNode("./ClassRef") Is Nothing Then
                                        If Not innerNode.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
                                            .ClassRef_ListID = innerNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                        End If

                                        If Not innerNode.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
                                            .ClassRef_FullName = innerNode.SelectSingleNode("./ClassRef/FullName").InnerText
                                        End If
                                    End If
                                    'Get value of SalesTaxCodeRef
                                    If Not innerNode.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                        If Not innerNode.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then
                                            .SalesTaxCodeRef_ListID = innerNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                        End If

                                        If Not innerNode.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then
                                            .SalesTaxCodeRef_FullName = innerNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                        End If
                                    End If
                                    'Get value of BillableStatus
                                    If Not innerNode.SelectSingleNode("./BillableStatus") Is Nothing Then
                                        .BillableStatus = innerNode.SelectSingleNode("./BillableStatus").InnerText
                                    End If
                                    'Get value of LinkToTxnTxnID
                                    If Not innerNode.SelectSingleNode("./LinkToTxnTxnID") Is Nothing Then
                                        ' The link fields follow the same naming as on direct item
                                        ' lines: LinkToTxnTxnID is stored in LinkedTxnID.
                                        .LinkedTxnID = innerNode.SelectSingleNode("./LinkToTxnTxnID").InnerText
                                    End If
                                    'Get value of LinkToTxnTxnLineID
                                    If Not innerNode.SelectSingleNode("./LinkToTxnTxnLineID") Is Nothing Then
                                        .LinkedTxnLineID = innerNode.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                                    End If


                                    ' Nested lines carry their own custom fields, kept apart from
                                    ' the group's custom fields.
                                    Dim customNodeList As XmlNodeList = innerNode.SelectNodes("./DataExtRet")
                                    If Not customNodeList Is Nothing Then
                                        ' m is used here because j already counts the group's
                                        ' custom fields in the enclosing scope.
                                        Dim m As Integer = 0
                                        Dim custom As XmlNode
                                        For m = 0 To customNodeList.Count - 1
                                            custom = customNodeList.Item(m)
                                            ' Slot mapping is the same as elsewhere: position 0
                                            ' goes to CustomField1 and position 14 to
                                            ' CustomField15, and nothing beyond that is stored.
                                            Select Case m
                                                Case 0
                                                    ' This uses the same "Name:Value" format. A
                                                    ' malformed DataExtRet here also discards the whole
                                                    ' credit, not just this line.
                                                    .CustomField1 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 1
                                                    .CustomField2 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 2
                                                    .CustomField3 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 3
                                                    .CustomField4 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 4
                                                    .CustomField5 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 5
                                                    .CustomField6 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 6
                                                    .CustomField7 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 7
                                                    .CustomField8 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 8
                                                    .CustomField9 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 9
                                                    .CustomField10 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 10
                                                    .CustomField11 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 11
                                                    .CustomField12 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 12
                                                    .CustomField13 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 13
                                                    .CustomField14 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                                Case 14
                                                    ' This is the last slot for nested item lines.
                                                    .CustomField15 = custom.SelectSingleNode("./DataExtName").InnerText & ":" & custom.SelectSingleNode("./DataExtValue").InnerText
                                            End Select
                                        Next m
                                    End If
                                End With

                                ' Nested lines point to the credit through PARENT_IDKEY, just like
                                ' direct item lines.
                                itemLineRet.PARENT_IDKEY = creditCardCredit.TxnID
                                ' The group's TxnLineID is stored here as a second link, telling
                                ' later code which group owns this line. A direct item line never
                                ' has this property set.
                                itemLineRet.GroupPARENT_IDKEY = itemGroupLineRet.TxnLineID
                                ' The position is 1-based within this group only, as explained for
                                ' the k loop.
                                itemLineRet.SeqNum = k + 1
                                ' Nested lines are stored only under their group, never in the
                                ' credit's direct itemLineRetList, so code that reads item lines
                                ' has to look in both places.
                                itemGroupLineRet.itemLineRetList.Add(itemLineRet)

                            Next
                        End If

                        'Add itemGroupLineRet to creditCardCredit
                        creditCardCredit.itemGroupLineRetList.Add(itemGroupLineRet)
                    Next
                End If
            End With

            'Add Data 
            _creditCardCreditList.Add(creditCardCredit)
        Catch ex As Exception
            ' Only ex.Message is logged, without a stack trace, and the logging flag is False. The
            ' method then continues to NewError instead of rethrowing.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            ' The error record names the table constant and this method. The caller's list is left
            ' without this credit, and the caller sees no exception.
            NewError(CreditCardCredits.TableNameQB, "WalkCreditCardCreditRet", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
