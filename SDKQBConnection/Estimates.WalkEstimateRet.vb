' Turns one estimate element from a QuickBooks qbXML query response into an Estimate object and
' appends it to a list the caller owns. WalkEstimateRet reads, in order, the header fields, the
' header custom fields, the linked transactions, the plain lines and the group lines. Each child
' record is tagged with the estimate's TxnID and a 1-based sequence number. Group lines also hold
' their own nested line list, whose entries are additionally keyed by the group's TxnLineID. A
' global cancel flag is checked once on entry, and any exception abandons the whole estimate after
' it is logged.
Imports QBFC13Lib
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports SDKSqlDbLib
Imports Oracle.ManagedDataAccess.Client
Imports SDKOracleDb
Imports System.Xml
Imports QBXMLRP2Lib


Partial Public Class Estimates
    Inherits ClassParent
#Region "QuickBooks Specific Routines"

#Region "Walk QuickBooks XML"

    ''' <summary>
    ''' Builds one Estimate from EstimateRet and adds it to _estimateList; the Sub returns nothing,
    ''' so the caller sees the result only as a new list entry. _estimateList is passed ByVal, but
    ''' only the reference is copied, so Add changes the caller's own list. The entry is added only
    ''' after every section has been read without error, so this method never hands the list a
    ''' half-filled estimate.
    ''' </summary>
    Private Sub WalkEstimateRet(EstimateRet As XmlNode, _
                            ByVal _estimateList As List(Of Estimate))

        ' Everything, including the final Add, sits inside one Try. A failure at any point
        ' therefore discards the whole estimate instead of a single field.
        Try
            ' gCancel is a module-wide flag read only here, at entry. Setting it while this call
            ' is already running does not stop the estimate in progress, but every later call
            ' returns at once without adding anything or logging anything.
            If Module_SDKCore.gCancel = True Then
                Return
            End If
            ' A Nothing node is skipped silently: no entry is added and, unlike the Catch path, no
            ' error is recorded.
            If EstimateRet Is Nothing Then Return
            ' A fresh Estimate is created on every call. Properties whose elements are absent from
            ' the XML are never assigned, so they keep whatever value the Estimate type starts
            ' with.
            Dim _estimate As New Estimate

            ' Inside this With, a leading dot means _estimate. The nested With blocks further down
            ' switch the dot to the child object, which is why those blocks name _estimate
            ' explicitly when they need the parent's TxnID.
            With _estimate

                'Excute the code for the top-level fields
                If Not EstimateRet.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = EstimateRet.SelectSingleNode("./TxnID").InnerText
                ' Every read follows the same test-then-read pattern: SelectSingleNode is called
                ' once to see whether the element exists and again to take its InnerText. The "./"
                ' prefix limits the search to direct children of EstimateRet, so same-named
                ' elements inside lines, groups or linked transactions (TxnDate, RefNumber,
                ' Amount) never leak into the header.
                If Not EstimateRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = EstimateRet.SelectSingleNode("./TimeCreated").InnerText
                If Not EstimateRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = EstimateRet.SelectSingleNode("./TimeModified").InnerText
                If Not EstimateRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = EstimateRet.SelectSingleNode("./EditSequence").InnerText
                ' InnerText is always a string. If TxnNumber, or any numeric or boolean property
                ' further down, is not declared as String, Visual Basic converts the text on
                ' assignment, and text it cannot convert throws into the Catch.
                If Not EstimateRet.SelectSingleNode("./TxnNumber") Is Nothing Then .TxnNumber = EstimateRet.SelectSingleNode("./TxnNumber").InnerText
                ' Reference elements are read in two levels. The parent element must exist before
                ' ListID and FullName are looked up, and each of those two is optional on its own.
                ' An estimate can therefore end up with only a FullName, only a ListID, both, or
                ' neither.
                If Not EstimateRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                    If Not EstimateRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then .CustomerRef_ListID = EstimateRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If Not EstimateRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then .CustomerRef_FullName = EstimateRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If
                ' ClassRef, TemplateRef and the other Ref blocks below repeat the same two-level
                ' rule, each writing to its own pair of _ListID and _FullName properties.
                If Not EstimateRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    If Not EstimateRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = EstimateRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If Not EstimateRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = EstimateRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                If Not EstimateRet.SelectSingleNode("./TemplateRef") Is Nothing Then
                    If Not EstimateRet.SelectSingleNode("./TemplateRef/ListID") Is Nothing Then .TemplateRef_ListID = EstimateRet.SelectSingleNode("./TemplateRef/ListID").InnerText
                    If Not EstimateRet.SelectSingleNode("./TemplateRef/FullName") Is Nothing Then .TemplateRef_FullName = EstimateRet.SelectSingleNode("./TemplateRef/FullName").InnerText
                End If
                ' No date parsing happens in this method; the element's text goes straight to the
                ' property, along with any conversion the property type implies.
                If Not EstimateRet.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = EstimateRet.SelectSingleNode("./TxnDate").InnerText
                If Not EstimateRet.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = EstimateRet.SelectSingleNode("./RefNumber").InnerText
                ' Each address sub-element is independent. A BillAddress holding only City and
                ' PostalCode fills those two properties and leaves the five Addr lines, State,
                ' Country and Note untouched.
                If Not EstimateRet.SelectSingleNode("./BillAddress") Is Nothing Then
                    If Not EstimateRet.SelectSingleNode("./BillAddress/Addr1") Is Nothing Then .BillAddress_Addr1 = EstimateRet.SelectSingleNode("./BillAddress/Addr1").InnerText
                    If Not EstimateRet.SelectSingleNode("./BillAddress/Addr2") Is Nothing Then .BillAddress_Addr2 = EstimateRet.SelectSingleNode("./BillAddress/Addr2").InnerText
                    If Not EstimateRet.SelectSingleNode("./BillAddress/Addr3") Is Nothing Then .BillAddress_Addr3 = EstimateRet.SelectSingleNode("./BillAddress/Addr3").InnerText
                    If Not EstimateRet.SelectSingleNode("./BillAddress/Addr4") Is Nothing Then .BillAddress_Addr4 = EstimateRet.SelectSingleNode("./BillAddress/Addr4").InnerText
                    If Not EstimateRet.SelectSingleNode("./BillAddress/Addr5") Is Nothing Then .BillAddress_Addr5 = EstimateRet.SelectSingleNode("./BillAddress/Addr5").InnerText
                    If Not EstimateRet.SelectSingleNode("./BillAddress/City") Is Nothing Then .BillAddress_City = EstimateRet.SelectSingleNode("./BillAddress/City").InnerText
                    If Not EstimateRet.SelectSingleNode("./BillAddress/State") Is Nothing Then .BillAddress_State = EstimateRet.SelectSingleNode("./BillAddress/State").InnerText
                    If Not EstimateRet.SelectSingleNode("./BillAddress/PostalCode") Is Nothing Then .BillAddress_PostalCode = EstimateRet.SelectSingleNode("./BillAddress/PostalCode").InnerText
                    If Not EstimateRet.SelectSingleNode("./BillAddress/Country") Is Nothing Then .BillAddress_Country = EstimateRet.SelectSingleNode("./BillAddress/Country").InnerText
                    If Not EstimateRet.SelectSingleNode("./BillAddress/Note") Is Nothing Then .BillAddress_Note = EstimateRet.SelectSingleNode("./BillAddress/Note").InnerText
                End If
                ' ShipAddress mirrors BillAddress field for field and writes to the ShipAddress_
                ' properties.
                If Not EstimateRet.SelectSingleNode("./ShipAddress") Is Nothing Then
                    If Not EstimateRet.SelectSingleNode("./ShipAddress/Addr1") Is Nothing Then .ShipAddress_Addr1 = EstimateRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    If Not EstimateRet.SelectSingleNode("./ShipAddress/Addr2") Is Nothing Then .ShipAddress_Addr2 = EstimateRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    If Not EstimateRet.SelectSingleNode("./ShipAddress/Addr3") Is Nothing Then .ShipAddress_Addr3 = EstimateRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    If Not EstimateRet.SelectSingleNode("./ShipAddress/Addr4") Is Nothing Then .ShipAddress_Addr4 = EstimateRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    If Not EstimateRet.SelectSingleNode("./ShipAddress/Addr5") Is Nothing Then .ShipAddress_Addr5 = EstimateRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    If Not EstimateRet.SelectSingleNode("./ShipAddress/City") Is Nothing Then .ShipAddress_City = EstimateRet.SelectSingleNode("./ShipAddress/City").InnerText
                    If Not EstimateRet.SelectSingleNode("./ShipAddress/State") Is Nothing Then .ShipAddress_State = EstimateRet.SelectSingleNode("./ShipAddress/State").InnerText
                    If Not EstimateRet.SelectSingleNode("./ShipAddress/PostalCode") Is Nothing Then .ShipAddress_PostalCode = EstimateRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    If Not EstimateRet.SelectSingleNode("./ShipAddress/Country") Is Nothing Then .ShipAddress_Country = EstimateRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    If Not EstimateRet.SelectSingleNode("./ShipAddress/Note") Is Nothing Then .ShipAddress_Note = EstimateRet.SelectSingleNode("./ShipAddress/Note").InnerText
                End If
                ' Boolean flags such as IsActive arrive as element text, for example "true". Any
                ' conversion the property needs happens on assignment.
                If Not EstimateRet.SelectSingleNode("./IsActive") Is Nothing Then .IsActive = EstimateRet.SelectSingleNode("./IsActive").InnerText
                If Not EstimateRet.SelectSingleNode("./PONumber") Is Nothing Then .PONumber = EstimateRet.SelectSingleNode("./PONumber").InnerText
                If Not EstimateRet.SelectSingleNode("./TermsRef") Is Nothing Then
                    If Not EstimateRet.SelectSingleNode("./TermsRef/ListID") Is Nothing Then .TermsRef_ListID = EstimateRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    If Not EstimateRet.SelectSingleNode("./TermsRef/FullName") Is Nothing Then .TermsRef_FullName = EstimateRet.SelectSingleNode("./TermsRef/FullName").InnerText
                End If
                If Not EstimateRet.SelectSingleNode("./DueDate") Is Nothing Then .DueDate = EstimateRet.SelectSingleNode("./DueDate").InnerText
                If Not EstimateRet.SelectSingleNode("./SalesRepRef") Is Nothing Then
                    If Not EstimateRet.SelectSingleNode("./SalesRepRef/ListID") Is Nothing Then .SalesRepRef_ListID = EstimateRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                    If Not EstimateRet.SelectSingleNode("./SalesRepRef/FullName") Is Nothing Then .SalesRepRef_FullName = EstimateRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                End If
                If Not EstimateRet.SelectSingleNode("./FOB") Is Nothing Then .FOB = EstimateRet.SelectSingleNode("./FOB").InnerText
                ' Subtotal, SalesTaxTotal and TotalAmount are copied as received. Nothing here
                ' recomputes them or checks that they agree with each other or with the line
                ' amounts.
                If Not EstimateRet.SelectSingleNode("./Subtotal") Is Nothing Then .Subtotal = EstimateRet.SelectSingleNode("./Subtotal").InnerText
                If Not EstimateRet.SelectSingleNode("./ItemSalesTaxRef") Is Nothing Then
                    If Not EstimateRet.SelectSingleNode("./ItemSalesTaxRef/ListID") Is Nothing Then .ItemSalesTaxRef_ListID = EstimateRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    If Not EstimateRet.SelectSingleNode("./ItemSalesTaxRef/FullName") Is Nothing Then .ItemSalesTaxRef_FullName = EstimateRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                End If
                ' SalesTaxPercentage is stored as given and is not applied to Subtotal anywhere in
                ' this method.
                If Not EstimateRet.SelectSingleNode("./SalesTaxPercentage") Is Nothing Then .SalesTaxPercentage = EstimateRet.SelectSingleNode("./SalesTaxPercentage").InnerText
                If Not EstimateRet.SelectSingleNode("./SalesTaxTotal") Is Nothing Then .SalesTaxTotal = EstimateRet.SelectSingleNode("./SalesTaxTotal").InnerText
                If Not EstimateRet.SelectSingleNode("./TotalAmount") Is Nothing Then .TotalAmount = EstimateRet.SelectSingleNode("./TotalAmount").InnerText
                If Not EstimateRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
                    If Not EstimateRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then .CurrencyRef_ListID = EstimateRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If Not EstimateRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then .CurrencyRef_FullName = EstimateRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                ' ExchangeRate and TotalAmountInHomeCurrency are both taken from the XML.
                ' TotalAmount is not multiplied by the rate here.
                If Not EstimateRet.SelectSingleNode("./ExchangeRate") Is Nothing Then .ExchangeRate = EstimateRet.SelectSingleNode("./ExchangeRate").InnerText
                If Not EstimateRet.SelectSingleNode("./TotalAmountInHomeCurrency") Is Nothing Then .TotalAmountInHomeCurrency = EstimateRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                ' Memo is free text and is copied verbatim, including any leading or trailing
                ' whitespace that InnerText returns.
                If Not EstimateRet.SelectSingleNode("./Memo") Is Nothing Then .Memo = EstimateRet.SelectSingleNode("./Memo").InnerText
                If Not EstimateRet.SelectSingleNode("./CustomerMsgRef") Is Nothing Then
                    If Not EstimateRet.SelectSingleNode("./CustomerMsgRef/ListID") Is Nothing Then .CustomerMsgRef_ListID = EstimateRet.SelectSingleNode("./CustomerMsgRef/ListID").InnerText
                    If Not EstimateRet.SelectSingleNode("./CustomerMsgRef/FullName") Is Nothing Then .CustomerMsgRef_FullName = EstimateRet.SelectSingleNode("./CustomerMsgRef/FullName").InnerText
                End If
                If Not EstimateRet.SelectSingleNode("./IsToBeEmailed") Is Nothing Then .IsToBeEmailed = EstimateRet.SelectSingleNode("./IsToBeEmailed").InnerText
                If Not EstimateRet.SelectSingleNode("./IsTaxIncluded") Is Nothing Then .IsTaxIncluded = EstimateRet.SelectSingleNode("./IsTaxIncluded").InnerText
                ' The XML element CustomerSalesTaxCodeRef is stored in properties with the shorter
                ' CustSalesTaxCodeRef_ prefix, so searching for the element name will not find the
                ' target property.
                If Not EstimateRet.SelectSingleNode("./CustomerSalesTaxCodeRef") Is Nothing Then
                    If Not EstimateRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID") Is Nothing Then .CustSalesTaxCodeRef_ListID = EstimateRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID").InnerText
                    If Not EstimateRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName") Is Nothing Then .CustSalesTaxCodeRef_FullName = EstimateRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName").InnerText
                End If
                ' Other is the last header scalar read. Everything after it builds child
                ' collections or custom fields.
                If Not EstimateRet.SelectSingleNode("./Other") Is Nothing Then .Other = EstimateRet.SelectSingleNode("./Other").InnerText

                'Get any data elements on this record
                Dim nodes As XmlNodeList = EstimateRet.SelectNodes("./DataExtRet")
                ' Custom fields are mapped by position, not by name. The first DataExtRet goes to
                ' CustomField1, the second to CustomField2, and so on up to CustomField15. With 17
                ' DataExtRet children, indexes 15 and 16 match no Case and are dropped without
                ' notice.
                If nodes IsNot Nothing Then
                    ' For an empty node list, Count - 1 is -1, so the loop body never runs and the
                    ' CustomField properties stay unassigned.
                    For i As Integer = 0 To nodes.Count - 1
                        Dim xNode As XmlNode = nodes.Item(i)
                        Select Case i
                            Case 0
                                ' Each value is stored as name, colon, value; a DataExtName of
                                ' Color with a DataExtValue of Red becomes "Color:Red". If either
                                ' child element is missing, SelectSingleNode yields Nothing and
                                ' reading InnerText throws, which sends the whole estimate to the
                                ' Catch.
                                .CustomField1 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 1
                                .CustomField2 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 2
                                .CustomField3 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 3
                                .CustomField4 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 4
                                .CustomField5 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 5
                                .CustomField6 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 6
                                .CustomField7 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 7
                                .CustomField8 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 8
                                .CustomField9 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 9
                                .CustomField10 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 10
                                .CustomField11 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 11
                                .CustomField12 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 12
                                .CustomField13 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 13
                                .CustomField14 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 14
                                .CustomField15 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                        End Select
                    Next
                End If

                'Get any linked transactions associated with this estimate
                Dim iNodeList As XmlNodeList = EstimateRet.SelectNodes("./LinkedTxn")
                ' Linked transactions are collected in document order. The LinkedTxn made just
                ' below is replaced on the first pass and is never added itself.
                If iNodeList IsNot Nothing Then
                    Dim lTxn As New LinkedTxn

                    For i As Integer = 0 To iNodeList.Count - 1
                        ' A new LinkedTxn on every pass keeps each list entry distinct. Reusing
                        ' one object would leave every entry in linkedTxnList pointing at the
                        ' same, last-filled instance.
                        lTxn = New LinkedTxn
                        Dim xNode As XmlNode = iNodeList.Item(i)

                        ' Within this nested With, a dot means lTxn, so these six fields come from
                        ' the LinkedTxn element, not from the estimate header.
                        With lTxn
                            If Not xNode.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = xNode.SelectSingleNode("./TxnID").InnerText
                            If Not xNode.SelectSingleNode("./TxnType") Is Nothing Then .TxnType = xNode.SelectSingleNode("./TxnType").InnerText
                            If Not xNode.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = xNode.SelectSingleNode("./TxnDate").InnerText
                            If Not xNode.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = xNode.SelectSingleNode("./RefNumber").InnerText
                            If Not xNode.SelectSingleNode("./LinkType") Is Nothing Then .LinkType = xNode.SelectSingleNode("./LinkType").InnerText
                            If Not xNode.SelectSingleNode("./Amount") Is Nothing Then .Amount = xNode.SelectSingleNode("./Amount").InnerText

                            ' The parent key is copied from the header TxnID read at the top, so
                            ' that read must stay before this loop. SeqNum is 1-based: the third
                            ' LinkedTxn element gets 3.
                            .PARENT_IDKEY = _estimate.TxnID
                            .SeqNum = i + 1
                        End With

                        'Add the linked transaction to the parent
                        _estimate.linkedTxnList.Add(lTxn)
                    Next
                End If

                'Get any estimate lines associated with this Estimate
                Dim lineNodeList As XmlNodeList = EstimateRet.SelectNodes("./EstimateLineRet")
                ' Only EstimateLineRet elements that are direct children of the estimate are read
                ' here. Lines nested inside EstimateLineGroupRet are handled in the group section
                ' below and never appear in estimateLineRetList.
                If lineNodeList IsNot Nothing Then
                    Dim j As Integer = 0
                    Dim lineRet As New EstimateLineRet

                    For j = 0 To lineNodeList.Count - 1
                        ' As with linked transactions, a fresh EstimateLineRet is created on each
                        ' iteration so that list entries do not share one object.
                        lineRet = New EstimateLineRet
                        Dim xLineNode As XmlNode = lineNodeList.Item(j)

                        With lineRet
                            ' Line fields use the same test-then-read pattern, searched relative
                            ' to xLineNode, so each line sees only its own children.
                            If Not xLineNode.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = xLineNode.SelectSingleNode("./TxnLineID").InnerText
                            If Not xLineNode.SelectSingleNode("./ItemRef") Is Nothing Then
                                If Not xLineNode.SelectSingleNode("./ItemRef/ListID") Is Nothing Then .ItemRef_ListID = xLineNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                If Not xLineNode.SelectSingleNode("./ItemRef/FullName") Is Nothing Then .ItemRef_FullName = xLineNode.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            If Not xLineNode.SelectSingleNode("./Desc") Is Nothing Then .Desc = xLineNode.SelectSingleNode("./Desc").InnerText
                            ' Quantity and UnitOfMeasure are independent; a line can carry a
                            ' quantity with no unit, in which case UnitOfMeasure stays unassigned.
                            If Not xLineNode.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = xLineNode.SelectSingleNode("./Quantity").InnerText
                            If Not xLineNode.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = xLineNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            If Not xLineNode.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                                If Not xLineNode.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then .OverrideUOMSetRef_ListID = xLineNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If Not xLineNode.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then .OverrideUOMSetRef_FullName = xLineNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            If Not xLineNode.SelectSingleNode("./Rate") Is Nothing Then .Rate = xLineNode.SelectSingleNode("./Rate").InnerText
                            ' Rate and RatePercent are stored separately. If the XML carries only
                            ' one of them, the other stays unassigned, and nothing here derives
                            ' one from the other.
                            If Not xLineNode.SelectSingleNode("./RatePercent") Is Nothing Then .RatePercent = xLineNode.SelectSingleNode("./RatePercent").InnerText
                            If Not xLineNode.SelectSingleNode("./ClassRef") Is Nothing Then
                                If Not xLineNode.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = xLineNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                If Not xLineNode.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = xLineNode.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            ' Amount and TaxAmount are copied as received; Amount is not checked
                            ' against Quantity times Rate.
                            If Not xLineNode.SelectSingleNode("./Amount") Is Nothing Then .Amount = xLineNode.SelectSingleNode("./Amount").InnerText
                            If Not xLineNode.SelectSingleNode("./TaxAmount") Is Nothing Then .TaxAmount = xLineNode.SelectSingleNode("./TaxAmount").InnerText
                            If Not xLineNode.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                                ' InventorySiteRef and InventorySiteLocationRef are stored in the
                                ' abbreviated InvSiteRef_ and InvSiteLocRef_ properties.
                                If Not xLineNode.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then .InvSiteRef_ListID = xLineNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                If Not xLineNode.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then .InvSiteRef_FullName = xLineNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            If Not xLineNode.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                If Not xLineNode.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = xLineNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If Not xLineNode.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = xLineNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            If Not xLineNode.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                If Not xLineNode.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = xLineNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If Not xLineNode.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = xLineNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            ' MarkupRate and MarkupRatePercent follow the same either-or storage
                            ' as Rate and RatePercent.
                            If Not xLineNode.SelectSingleNode("./MarkupRate") Is Nothing Then .MarkupRate = xLineNode.SelectSingleNode("./MarkupRate").InnerText
                            If Not xLineNode.SelectSingleNode("./MarkupRatePercent") Is Nothing Then .MarkupRatePercent = xLineNode.SelectSingleNode("./MarkupRatePercent").InnerText
                            If Not xLineNode.SelectSingleNode("./Other1") Is Nothing Then .Other1 = xLineNode.SelectSingleNode("./Other1").InnerText
                            If Not xLineNode.SelectSingleNode("./Other2") Is Nothing Then .Other2 = xLineNode.SelectSingleNode("./Other2").InnerText

                            'Get any data elements on this Item
                            Dim fNodes As XmlNodeList = xLineNode.SelectNodes("./DataExtRet")
                            ' Line-level custom fields use the same positional mapping to
                            ' CustomField1 through CustomField15, but on the line object. The "./"
                            ' path counts only this line's own DataExtRet children, so numbering
                            ' starts again at CustomField1 no matter how many custom fields the
                            ' header had.
                            If fNodes IsNot Nothing Then
                                For k As Integer = 0 To fNodes.Count - 1
                                    Dim xNode As XmlNode = fNodes.Item(k)
                                    Select Case k
                                        Case 0
                                            .CustomField1 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            .CustomField15 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If

                            ' SeqNum counts plain lines only. For XML ordered line, group, line,
                            ' the two plain lines get 1 and 2 and the group is numbered in its own
                            ' series, so the original interleaving of lines and groups cannot be
                            ' recovered from these numbers.
                            .PARENT_IDKEY = _estimate.TxnID
                            .SeqNum = j + 1

                        End With  'End of the LineRet 

                        'Add the Estimate Line Return to the parent
                        _estimate.estimateLineRetList.Add(lineRet)
                    Next 'End of the main estimate lines
                End If

                'Get any Estimate Lines that are Group Items
                Dim groupNodeList As XmlNodeList = EstimateRet.SelectNodes("./EstimateLineGroupRet")
                ' Groups are processed after all plain lines. Each group holds its own header
                ' fields, its child lines in glineRet.estimateLineRetList, and its own custom
                ' fields.
                If groupNodeList IsNot Nothing Then
                    Dim n As Integer = 0
                    Dim glineRet As New EstimateLineGroupRet

                    For n = 0 To groupNodeList.Count - 1
                        ' A fresh EstimateLineGroupRet is created per group; the one made before
                        ' the loop is never added.
                        glineRet = New EstimateLineGroupRet
                        Dim xGroupNode As XmlNode = groupNodeList.Item(n)

                        With glineRet
                            ' TxnLineID must be read before the child-line loop, because each
                            ' child copies it into GroupPARENT_IDKEY. Moving this read later would
                            ' leave every child with the unset value.
                            If Not xGroupNode.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = xGroupNode.SelectSingleNode("./TxnLineID").InnerText
                            If Not xGroupNode.SelectSingleNode("./ItemGroupRef") Is Nothing Then
                                If Not xGroupNode.SelectSingleNode("./ItemGroupRef/ListID") Is Nothing Then .ItemGroupRef_ListID = xGroupNode.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                If Not xGroupNode.SelectSingleNode("./ItemGroupRef/FullName") Is Nothing Then .ItemGroupRef_FullName = xGroupNode.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            If Not xGroupNode.SelectSingleNode("./Desc") Is Nothing Then .Desc = xGroupNode.SelectSingleNode("./Desc").InnerText
                            If Not xGroupNode.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = xGroupNode.SelectSingleNode("./Quantity").InnerText
                            If Not xGroupNode.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = xGroupNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            If Not xGroupNode.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                                If Not xGroupNode.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then .OverrideUOMSetRef_ListID = xGroupNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If Not xGroupNode.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then .OverrideUOMSetRef_FullName = xGroupNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            ' IsPrintItemsInGroup and TotalAmount are stored as received. Nothing
                            ' checks TotalAmount against the sum of the child Amounts.
                            If Not xGroupNode.SelectSingleNode("./IsPrintItemsInGroup") Is Nothing Then .IsPrintItemsInGroup = xGroupNode.SelectSingleNode("./IsPrintItemsInGroup").InnerText
                            If Not xGroupNode.SelectSingleNode("./TotalAmount") Is Nothing Then .TotalAmount = xGroupNode.SelectSingleNode("./TotalAmount").InnerText

                            'Get all of the group lines inside this Item
                            Dim gNodes As XmlNodeList = xGroupNode.SelectNodes("./EstimateLineRet")
                            ' Child lines of a group are built like plain lines but stored on the
                            ' group, not on the estimate. A consumer wanting every line must walk
                            ' both estimateLineRetList and each group's own list.
                            If gNodes IsNot Nothing Then
                                Dim m As Integer = 0
                                Dim groupItemLine As New EstimateLineRet
                                For m = 0 To gNodes.Count - 1
                                    ' A new EstimateLineRet is created per child line, for the
                                    ' same shared-object reason as above.
                                    groupItemLine = New EstimateLineRet
                                    Dim xGItemNode As XmlNode = gNodes.Item(m)

                                    ' Inside this innermost With, a dot means groupItemLine.
                                    ' glineRet and _estimate are reached by name.
                                    With groupItemLine
                                        If Not xGItemNode.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = xGItemNode.SelectSingleNode("./TxnLineID").InnerText
                                        If Not xGItemNode.SelectSingleNode("./ItemRef") Is Nothing Then
                                            If Not xGItemNode.SelectSingleNode("./ItemRef/ListID") Is Nothing Then .ItemRef_ListID = xGItemNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                            If Not xGItemNode.SelectSingleNode("./ItemRef/FullName") Is Nothing Then .ItemRef_FullName = xGItemNode.SelectSingleNode("./ItemRef/FullName").InnerText
                                        End If
                                        If Not xGItemNode.SelectSingleNode("./Desc") Is Nothing Then .Desc = xGItemNode.SelectSingleNode("./Desc").InnerText
                                        If Not xGItemNode.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = xGItemNode.SelectSingleNode("./Quantity").InnerText
                                        If Not xGItemNode.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = xGItemNode.SelectSingleNode("./UnitOfMeasure").InnerText
                                        If Not xGItemNode.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                                            If Not xGItemNode.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then .OverrideUOMSetRef_ListID = xGItemNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                            If Not xGItemNode.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then .OverrideUOMSetRef_FullName = xGItemNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                        End If
                                        If Not xGItemNode.SelectSingleNode("./Rate") Is Nothing Then .Rate = xGItemNode.SelectSingleNode("./Rate").InnerText
                                        If Not xGItemNode.SelectSingleNode("./RatePercent") Is Nothing Then .RatePercent = xGItemNode.SelectSingleNode("./RatePercent").InnerText
                                        If Not xGItemNode.SelectSingleNode("./ClassRef") Is Nothing Then
                                            If Not xGItemNode.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = xGItemNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                            If Not xGItemNode.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = xGItemNode.SelectSingleNode("./ClassRef/FullName").InnerText
                                        End If
                                        If Not xGItemNode.SelectSingleNode("./Amount") Is Nothing Then .Amount = xGItemNode.SelectSingleNode("./Amount").InnerText
                                        If Not xGItemNode.SelectSingleNode("./TaxAmount") Is Nothing Then .TaxAmount = xGItemNode.SelectSingleNode("./TaxAmount").InnerText
                                        If Not xGItemNode.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                                            If Not xGItemNode.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then .InvSiteRef_ListID = xGItemNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                            If Not xGItemNode.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then .InvSiteRef_FullName = xGItemNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                        End If
                                        If Not xGItemNode.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                            If Not xGItemNode.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = xGItemNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                            If Not xGItemNode.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = xGItemNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                        End If
                                        If Not xGItemNode.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                            If Not xGItemNode.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = xGItemNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                            If Not xGItemNode.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = xGItemNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                        End If
                                        If Not xGItemNode.SelectSingleNode("./MarkupRate") Is Nothing Then .MarkupRate = xGItemNode.SelectSingleNode("./MarkupRate").InnerText
                                        If Not xGItemNode.SelectSingleNode("./MarkupRatePercent") Is Nothing Then .MarkupRatePercent = xGItemNode.SelectSingleNode("./MarkupRatePercent").InnerText
                                        If Not xGItemNode.SelectSingleNode("./Other1") Is Nothing Then .Other1 = xGItemNode.SelectSingleNode("./Other1").InnerText
                                        If Not xGItemNode.SelectSingleNode("./Other2") Is Nothing Then .Other2 = xGItemNode.SelectSingleNode("./Other2").InnerText

                                        'Get any data elements on this Item
                                        Dim fNodes As XmlNodeList = xGItemNode.SelectNodes("./DataExtRet")
                                        ' The same positional mapping to CustomField1 through
                                        ' CustomField15 is applied to this child line, counting
                                        ' only its own DataExtRet children. A missing name or
                                        ' value element again aborts the whole estimate.
                                        If fNodes IsNot Nothing Then
                                            For k As Integer = 0 To fNodes.Count - 1
                                                Dim xNode As XmlNode = fNodes.Item(k)
                                                Select Case k
                                                    Case 0
                                                        .CustomField1 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 1
                                                        .CustomField2 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 2
                                                        .CustomField3 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 3
                                                        .CustomField4 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 4
                                                        .CustomField5 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 5
                                                        .CustomField6 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 6
                                                        .CustomField7 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 7
                                                        .CustomField8 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 8
                                                        .CustomField9 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 9
                                                        .CustomField10 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 10
                                                        .CustomField11 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 11
                                                        .CustomField12 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 12
                                                        .CustomField13 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 13
                                                        .CustomField14 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 14
                                                        .CustomField15 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                                End Select
                                            Next
                                        End If

                                        ' Each child line carries two keys: the estimate's TxnID
                                        ' and the group's TxnLineID. SeqNum restarts at 1 for
                                        ' every group, so two groups with three lines each both
                                        ' produce 1, 2, 3. A child's position is identified by
                                        ' GroupPARENT_IDKEY together with SeqNum, not by SeqNum
                                        ' alone.
                                        .PARENT_IDKEY = _estimate.TxnID
                                        .GroupPARENT_IDKEY = glineRet.TxnLineID
                                        .SeqNum = m + 1

                                    End With  'End of the Item Line Ret 

                                    'Add the Item Line Return to the parent
                                    glineRet.estimateLineRetList.Add(groupItemLine)

                                Next 'End of the group item lines for this group
                            End If

                            'Get any data elements on this Item
                            Dim dNodes As XmlNodeList = xGroupNode.SelectNodes("./DataExtRet")
                            ' The group's own DataExtRet children are read after its lines. The
                            ' path is "./DataExtRet" on xGroupNode, so DataExtRet elements inside
                            ' the child EstimateLineRet elements are not counted here. The With
                            ' target is glineRet again at this point, so the dots write to the
                            ' group.
                            If dNodes IsNot Nothing Then
                                For k As Integer = 0 To dNodes.Count - 1
                                    Dim xNode As XmlNode = dNodes.Item(k)
                                    Select Case k
                                        Case 0
                                            .CustomField1 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            .CustomField15 = xNode.SelectSingleNode("./DataExtName").InnerText & ":" & xNode.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If

                            ' Groups are numbered 1, 2, 3 among groups only, in a series separate
                            ' from plain-line numbering and from each group's child numbering.
                            .PARENT_IDKEY = _estimate.TxnID
                            .SeqNum = n + 1

                        End With  'End of the LineRet for Item Groups

                        'Add the Estimate Line Group Return to the parent
                        _estimate.estimateLineGroupRetList.Add(glineRet)
                    Next 'End of the group lines
                End If


            End With  'Estimate record

            ' This line is reached only when every section above completed without an exception;
            ' this single Add is the method's only output.
            _estimateList.Add(_estimate)

        Catch ex As Exception
            ' On any exception, the message is written to the log under the gError value with
            ' gAppName. The partly built estimate is discarded, and the exception is not rethrown,
            ' so control returns normally to the caller.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            ' NewError receives TableNameQB, this method's name and the message text only. It does
            ' not learn which element or section failed, so the report covers the estimate as a
            ' whole.
            NewError(TableNameQB, "WalkEstimateRet", ex.Message, "", Nothing)
        End Try

    End Sub


#End Region

#End Region

End Class
