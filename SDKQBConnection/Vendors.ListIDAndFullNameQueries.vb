' Queries QuickBooks for vendor records over shared connection state, and either counts them or
' loads them into vendorList. Each public function takes the same path: it checks gConnected,
' raises StatusEvent and checks gCancel. It then builds a VendorQueryRq through gXmlBuilder, sends
' it into gResponse, checks gCancel again and reads the reply's status attributes. Failures do not
' reach the caller as exceptions; they set errorMsg, raise ErrorEvent and return -1 or an empty
' list. On success the list functions copy the reply's status into StatusCode, StatusSeverity and
' StatusMessage and fill vendorList through WalkVendorQueryRs.
Imports SDKDatabase
Imports SDKQBConnection.Module_SDKCore
Partial Public Class Vendors

#Region "Data Retrieval Functions"

    ''' <summary>
    ''' Returns the vendor count from a metadata-only query. It returns -1 when there is no
    ''' connection, on cancel, on an empty reply, when the count does not parse, or on an exception,
    ''' so -1 marks failure while 0 is a real empty result. MaxReturned is not read; the request
    ''' always asks for Integer.MaxValue.
    ''' </summary>
    Public Function GetVendorRecordCount(Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As Integer
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent($"{TableNameQB} table: Error: No QuickBooks connection was found")
                Return -1
            Else
                vendorList = New List(Of Vendor)
                Dim errorList As New List(Of String)
                ' Make Connection and Send Request
                RaiseEvent StatusEvent("Querying QuickBooks")
                ' Cancel is checked before the request is sent and again after the reply arrives,
                ' so a cancel raised during the send still discards the reply.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return -1
                Else
                    gXmlBuilder = New XMLBLDR
                    With gXmlBuilder
                        .NewClear()
                        .OpenAggregateOnly("VendorQueryRq", "MetaDataOnly", "Start", "")
                        .CreateElement("MaxReturned", Integer.MaxValue)
                        .EndAggregate("VendorQueryRq")
                        gResponse = gXmlBuilder.NewSendRequest()
                    End With
                    ' The used builder is replaced so the next request starts from a new builder
                    ' rather than one still holding this request's elements.
                    gXmlBuilder = New XMLBLDR
                    ' Clean up response
                    RaiseEvent StatusEvent("QuickBooks Queried")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return -1
                    Else
                        If gResponse = "" Then
                            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                            RaiseEvent ErrorEvent($"{TableNameQB} table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                            Return -1
                        Else
                            ' gRetCount is read as text after GetRecordCountAttributes; TryParse
                            ' also stores it in gtotalRecord, so a value such as "12" returns 12
                            ' and leaves 12 in gtotalRecord, while a blank or non-numeric value
                            ' returns -1.
                            GetRecordCountAttributes(TableNameQB)
                            If Integer.TryParse(gRetCount, gtotalRecord) = True Then
                                Return Integer.Parse(gRetCount)
                            Else
                                Return -1
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception in the builder, the send or the parsing ends here with -1 and the
            ' exception text in errorMsg.
            errorMsg = $"{TableNameQB} table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent($"{TableNameQB} table. ErrorExceptionMessage: " & ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The balance filter is written only when BalanceFilter is not None and Balance is non-empty.
    ''' An unparsable Balance such as "abc" makes Decimal.Parse throw, and the Catch turns that into
    ''' an empty list plus an errorMsg.
    ''' </summary>
    Public Function GetAllVendor(Optional ByVal ActiveStatus As Enumerations.qbActiveStatus = Enumerations.qbActiveStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByVal BalanceFilter As Enumerations.qbOperator = Enumerations.qbOperator.None, Optional ByVal Balance As String = "", Optional ByRef errorMsg As String = "") As List(Of Vendor)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent($"{TableNameQB} table: Error: No QuickBooks connection was found")
                Return New List(Of Vendor)
            Else
                ' A new list is assigned rather than the old one cleared, so a list returned by an
                ' earlier call keeps its vendors.
                vendorList = New List(Of Vendor)
                Dim errorList As New List(Of String)
                ' Make Connection and Send Request
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return New List(Of Vendor)
                Else
                    gXmlBuilder = New XMLBLDR
                    With gXmlBuilder
                        .NewClear()
                        .OpenAggregateOnly("VendorQueryRq", "", "", "")
                        ' Zero or a negative value leaves MaxReturned out, so this request places
                        ' no cap on the reply. The schema puts MaxReturned before ActiveStatus.
                        If MaxReturned > 0 Then
                            .CreateElement("MaxReturned", MaxReturned)
                        End If
                        ' ActiveStatus is always written, mapped from the enum code to its XML tag
                        ' text through gEnum, so the default All still produces an element.
                        .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType((Enumerations.EnumType.qbActiveStatus)).GetEnumXMLtagByCode(ActiveStatus))
                        If BalanceFilter <> Enumerations.qbOperator.None And Balance <> "" Then
                            .OpenAggregateOnly("TotalBalanceFilter", "", "", "")
                            .CreateElement("Operator", gEnum.GetQBEnumByEnumType((Enumerations.EnumType.qbOperator)).GetEnumXMLtagByCode(BalanceFilter))
                            .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                            .EndAggregate("TotalBalanceFilter")
                        End If
                        .EndAggregate("VendorQueryRq")
                        gResponse = .NewSendRequest()
                    End With
                    gXmlBuilder = New XMLBLDR
                    ' Clean up response
                    RaiseEvent StatusEvent("QuickBooks Queried")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return New List(Of Vendor)
                    Else
                        If gResponse = "" Then
                            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                            RaiseEvent ErrorEvent($"{TableNameQB} table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                            Return New List(Of Vendor)
                        Else
                            GetAttributes(TableNameQB)
                            ' Only status code "0" counts as success. Any other code is reported
                            ' through gError and gStatusMessage, and StatusCode, StatusSeverity
                            ' and StatusMessage keep their previous values.
                            If gStatusCode = "0" Then
                                StatusCode = gStatusCode
                                StatusSeverity = gStatusSeverity
                                StatusMessage = gStatusMessage
                                ' WalkVendorQueryRs fills vendorList and that same instance is
                                ' returned, so the caller and the class share it until the next
                                ' query replaces the field.
                                WalkVendorQueryRs(vendorList, "", False, False)
                                Return vendorList
                            Else
                                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                                Return New List(Of Vendor)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Unlike the other error paths, these messages use the literal "Vendor" rather than
            ' TableNameQB, which holds the same text.
            errorMsg = "Vendor table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Vendor)
        End Try
    End Function

    ''' <summary>
    ''' Builds one query naming every requested ListID; ListID and ListIDs may both be given, and
    ''' either may be Nothing.
    ''' </summary>
    Public Function GetVendorByListIDs(ByVal ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Vendor)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent($"{TableNameQB} table: Error: No QuickBooks connection was found")
                Return New List(Of Vendor)
            Else
                vendorList = New List(Of Vendor)
                Dim errorList As New List(Of String)
                ' Make Connection and Send Request
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return New List(Of Vendor)
                Else
                    Dim xList As New List(Of String)
                    If Not IsNothing(ListIDs) Then
                        ' xList is a copy of the caller's list, so the ListID below is not
                        ' appended to the list the caller passed in.
                        xList = New List(Of String)(ListIDs)
                    End If
                    ' ListID goes after the list's entries: ListIDs {"A", "B"} with ListID "C"
                    ' writes ListID elements A, B, C in that order. When both are Nothing, no
                    ' ListID element is written.
                    If Not IsNothing(ListID) Then
                        xList.Add(ListID)
                    End If
                    gXmlBuilder = New XMLBLDR
                    With gXmlBuilder
                        .NewClear()
                        .OpenAggregateOnly("VendorQueryRq", "", "", "")
                        For Each str As String In xList
                            .CreateElement("ListID", str)
                        Next
                        ' MaxReturned is written after the ListID elements; a value of zero or
                        ' less leaves it out.
                        If MaxReturned > 0 Then
                            .CreateElement("MaxReturned", MaxReturned)
                        End If
                        .EndAggregate("VendorQueryRq")
                        gResponse = .NewSendRequest()
                    End With
                    gXmlBuilder = New XMLBLDR
                    ' Clean up response
                    RaiseEvent StatusEvent("QuickBooks Queried")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return New List(Of Vendor)
                    Else
                        If gResponse = "" Then
                            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                            RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                            Return New List(Of Vendor)
                        Else
                            GetAttributes(TableNameQB)
                            ' Success requires status "0" here as in GetAllVendor; any other code
                            ' returns an empty list, which the caller can tell apart from no
                            ' matches only through errorMsg or ErrorEvent.
                            If gStatusCode = "0" Then
                                StatusCode = gStatusCode
                                StatusSeverity = gStatusSeverity
                                StatusMessage = gStatusMessage
                                WalkVendorQueryRs(vendorList, "", False, False)
                                Return vendorList
                            Else
                                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                                Return New List(Of Vendor)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            errorMsg = "Vendor table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Vendor)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as GetVendorByListIDs but matches on FullName elements. FullName is
    ''' appended after the FullNames entries, so FullNames {"X"} with FullName "Y" writes X then Y.
    ''' </summary>
    Public Function GetVendorByFullNames(ByVal FullName As String, Optional ByVal FullNames As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of Vendor)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent($"{TableNameQB} table: Error: No QuickBooks connection was found")
                Return New List(Of Vendor)
            Else
                vendorList = New List(Of Vendor)
                Dim errorList As New List(Of String)
                ' Make Connection and Send Request
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return New List(Of Vendor)
                Else
                    Dim xList As New List(Of String)
                    If Not IsNothing(FullNames) Then
                        ' xList is a copy of the caller's list, so the FullName below is not
                        ' appended to the list the caller passed in.
                        xList = New List(Of String)(FullNames)
                    End If
                    If Not IsNothing(FullName) Then
                        xList.Add(FullName)
                    End If
                    gXmlBuilder = New XMLBLDR
                    With gXmlBuilder
                        .NewClear()
                        .OpenAggregateOnly("VendorQueryRq", "", "", "")
                        For Each str As String In xList
                            .CreateElement("FullName", str)
                        Next
                        If MaxReturned > 0 Then
                            .CreateElement("MaxReturned", MaxReturned)
                        End If
                        .EndAggregate("VendorQueryRq")
                        gResponse = .NewSendRequest()
                    End With
                    gXmlBuilder = New XMLBLDR
                    ' Clean up response
                    RaiseEvent StatusEvent("QuickBooks Queried")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return New List(Of Vendor)
                    Else
                        If gResponse = "" Then
                            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                            RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                            Return New List(Of Vendor)
                        Else
                            GetAttributes(TableNameQB)
                            ' Status is copied to the public fields only on this success branch,
                            ' before the vendors are walked.
                            If gStatusCode = "0" Then
                                StatusCode = gStatusCode
                                StatusSeverity = gStatusSeverity
                                StatusMessage = gStatusMessage
                                WalkVendorQueryRs(vendorList, "", False, False)
                                Return vendorList
                            Else
                                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                                Return New List(Of Vendor)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            errorMsg = "Vendor table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Vendor)
        End Try
    End Function

#End Region


End Class
