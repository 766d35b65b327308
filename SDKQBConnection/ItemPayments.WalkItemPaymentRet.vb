' Turns one item-payment XML element into an ItemPayment object and appends it to a list supplied
' by the caller. Each simple child element is copied as text only when it is present, so an absent
' element leaves that property at its default. The child fields of the class, deposit-account and
' payment-method references are read only when the reference element exists. Up to fifteen
' DataExtRet children become "name:value" strings in CustomField1 through CustomField15, in
' document order. A global cancel flag is checked first, and any exception is logged and recorded
' rather than thrown, so an element that fails to parse adds nothing to the list.
Imports System.Xml
Imports SDKDatabase.SDKUtilities
Imports SDKQBConnection.Enumerations

Partial Public Class ItemPayments

#Region "Class Variables"

#End Region

    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ErrorEventEventHandler(_Message As String)
    ''' <summary>
    ''' Progress callback signature that carries the number of records sent so far and the total
    ''' count.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(_Status As String)

    ''' <summary>
    ''' The list must already exist, because a Nothing list makes the Add call throw, and the Catch
    ''' block below only logs that exception.
    ''' </summary>
    Public Sub WalkItemPaymentRet(ItemPaymentRet As XmlNode, ByRef _itemPaymentList As List(Of ItemPayment))
        Try
            ' When cancellation has been requested, the method returns before building anything,
            ' so no partial record is added.
            If Module_SDKCore.gCancel Then Return
            ' A missing node is skipped without writing any log entry.
            If ItemPaymentRet Is Nothing Then Return

            Dim itemPayment As New ItemPayment
            With itemPayment
                ' The "./" paths match only direct children of this element, so a ListID nested
                ' inside a reference element is never read here.
                If ItemPaymentRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = ItemPaymentRet.SelectSingleNode("./ListID").InnerText
                If ItemPaymentRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = ItemPaymentRet.SelectSingleNode("./TimeCreated").InnerText
                If ItemPaymentRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = ItemPaymentRet.SelectSingleNode("./TimeModified").InnerText
                If ItemPaymentRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ItemPaymentRet.SelectSingleNode("./EditSequence").InnerText
                If ItemPaymentRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = ItemPaymentRet.SelectSingleNode("./Name").InnerText
                If ItemPaymentRet.SelectSingleNode("./BarCodeValue") IsNot Nothing Then .BarCodeValue = ItemPaymentRet.SelectSingleNode("./BarCodeValue").InnerText
                If ItemPaymentRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = ItemPaymentRet.SelectSingleNode("./IsActive").InnerText
                ' The outer test skips the whole reference when it is absent, and each inner test
                ' still guards its own child, so a reference that has only a FullName sets only
                ' ClassRef_FullName.
                If ItemPaymentRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                    If ItemPaymentRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = ItemPaymentRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If ItemPaymentRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = ItemPaymentRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                If ItemPaymentRet.SelectSingleNode("./ItemDesc") IsNot Nothing Then .ItemDesc = ItemPaymentRet.SelectSingleNode("./ItemDesc").InnerText
                If ItemPaymentRet.SelectSingleNode("./DepositToAccountRef") IsNot Nothing Then
                    If ItemPaymentRet.SelectSingleNode("./DepositToAccountRef/ListID") IsNot Nothing Then .DepositToAccountRef_ListID = ItemPaymentRet.SelectSingleNode("./DepositToAccountRef/ListID").InnerText
                    If ItemPaymentRet.SelectSingleNode("./DepositToAccountRef/FullName") IsNot Nothing Then .DepositToAccountRef_FullName = ItemPaymentRet.SelectSingleNode("./DepositToAccountRef/FullName").InnerText
                End If
                If ItemPaymentRet.SelectSingleNode("./PaymentMethodRef") IsNot Nothing Then
                    If ItemPaymentRet.SelectSingleNode("./PaymentMethodRef/ListID") IsNot Nothing Then .PaymentMethodRef_ListID = ItemPaymentRet.SelectSingleNode("./PaymentMethodRef/ListID").InnerText
                    If ItemPaymentRet.SelectSingleNode("./PaymentMethodRef/FullName") IsNot Nothing Then .PaymentMethodRef_FullName = ItemPaymentRet.SelectSingleNode("./PaymentMethodRef/FullName").InnerText
                End If
                If ItemPaymentRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = ItemPaymentRet.SelectSingleNode("./ExternalGUID").InnerText

                ' When there are no DataExtRet children, the result is an empty list and the loop
                ' runs zero times.
                Dim dataExtNodes As XmlNodeList = ItemPaymentRet.SelectNodes("./DataExtRet")
                If dataExtNodes IsNot Nothing Then
                    For i As Integer = 0 To dataExtNodes.Count - 1
                        Dim dataExtNode As XmlNode = dataExtNodes.Item(i)
                        ' The position in the list picks the field: i = 0 fills CustomField1 and i
                        ' = 14 fills CustomField15. A sixteenth entry or any later one matches no
                        ' Case and is dropped.
                        Select Case i
                            Case 0
                                ' For example, a DataExtName of "Color" with a DataExtValue of
                                ' "Red" gives "Color:Red". If either child is missing, .InnerText
                                ' is read on Nothing and throws, so the whole payment falls to the
                                ' Catch block and is not added.
                                .CustomField1 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 1
                                .CustomField2 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 2
                                .CustomField3 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 3
                                .CustomField4 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 4
                                .CustomField5 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 5
                                .CustomField6 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 6
                                .CustomField7 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 7
                                .CustomField8 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 8
                                .CustomField9 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 9
                                .CustomField10 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 10
                                .CustomField11 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 11
                                .CustomField12 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 12
                                .CustomField13 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 13
                                .CustomField14 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                            Case 14
                                .CustomField15 = dataExtNode.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtNode.SelectSingleNode("./DataExtValue").InnerText
                        End Select
                    Next
                End If

                ' Every parsed record is marked as an update, whatever its content.
                .Operation = "update"
            End With
            ' The record is appended only after every field has been read without an exception.
            _itemPaymentList.Add(itemPayment)
        Catch ex As Exception
            Module_SDKCore.glog.LogEntry(Module_SDKCore.gError, ex.Message, Module_SDKCore.gAppName, False)
            ' Records the failure against TableNameQB under this method's name, in addition to the
            ' log entry above. The caller learns of the failure only through these records.
            Module_SDKCore.NewError(TableNameQB, "WalkItemPaymentRet", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
