' Turns a QuickBooks XML reply into Transfer objects. WalkTransferQueryRs loads the given reply or
' gResponse, picks the query, add or modify response element and stores the first one in
' gResponseNode. It then passes each TransferRet to WalkTransferRet, which copies the child
' elements present into a new Transfer and appends it to the caller's list. Both methods stop on
' gCancel and log their own exceptions instead of throwing, so on failure the caller gets a
' partial or empty list.
Imports System
Imports System.Data.OleDb
Imports System.Xml

Imports SDKQBConnection.Module_SDKCore

Partial Public Class Transfers
    ''' <summary>
    ''' _AddRs is tested before _ModRs, so it wins when both are True; with neither set,
    ''' TransferQueryRs is used.
    ''' </summary>
    Private Sub WalkTransferQueryRs(_transferList As List(Of Transfer), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            If gCancel Then
                Return
            End If
            Dim _xmlDoc As New XmlDocument
            ' An empty _Response means the reply is read from the shared gResponse.
            If _Response <> "" Then
                _xmlDoc.LoadXml(_Response)
            Else
                _xmlDoc.LoadXml(gResponse)
            End If
            Dim qbXMLMsgsRsNodeList As XmlNodeList
            If _AddRs Then
                qbXMLMsgsRsNodeList = _xmlDoc.GetElementsByTagName("TransferAddRs")
            ElseIf _ModRs Then
                qbXMLMsgsRsNodeList = _xmlDoc.GetElementsByTagName("TransferModRs")
            Else
                qbXMLMsgsRsNodeList = _xmlDoc.GetElementsByTagName("TransferQueryRs")
            End If
            ' With no matching response element, the method returns and the list is unchanged.
            If qbXMLMsgsRsNodeList.Count <= 0 Then
                Return
            End If
            gResponseNode = qbXMLMsgsRsNodeList.Item(0)
            ' gStatusCode is whatever was set before this call, not read from this document. A
            ' negative value skips parsing, and a non-numeric one throws into the Catch.
            If Convert.ToInt32(gStatusCode) < 0 Then
                Return
            End If
            ' Because the path starts with //, it matches TransferRet elements anywhere in the
            ' document, not only inside gResponseNode.
            Dim xmlList As XmlNodeList = gResponseNode.SelectNodes("//TransferRet")
            For i = 0 To (xmlList.Count - 1)
                If gCancel Then
                    Return
                End If

                Dim TransferRet As XmlNode = xmlList.Item(i)

                ' An exception in one record is caught inside WalkTransferRet, so later records
                ' are still parsed.
                WalkTransferRet(TransferRet, _transferList)
            Next

        Catch f As System.Exception
            glog.LogEntry(gError, "Error Parsing Transfer Table." & f.Message, gMyName, False)
            NewError(TableNameQB, "WalkTransferQueryRs", f.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one Transfer from a TransferRet node. Each field is set from its child element's
    ''' InnerText only when that element exists, so missing elements keep the Transfer's defaults.
    ''' ListID and FullName of the two account references and the class reference are read only when
    ''' the reference element itself is present.
    ''' </summary>
    Private Sub WalkTransferRet(TransferRet As XmlNode, _transferList As List(Of Transfer))
        Try
            If gCancel Then
                Return
            End If

            If TransferRet Is Nothing Then
                Return
            End If

            Dim tempTransfer As New Transfer
            With tempTransfer

                If TransferRet.SelectSingleNode("./TxnID") Is Nothing = False Then .TxnID = TransferRet.SelectSingleNode("./TxnID").InnerText
                If TransferRet.SelectSingleNode("./TimeCreated") Is Nothing = False Then .TimeCreated = TransferRet.SelectSingleNode("./TimeCreated").InnerText
                If TransferRet.SelectSingleNode("./TimeModified") Is Nothing = False Then .TimeModified = TransferRet.SelectSingleNode("./TimeModified").InnerText
                If TransferRet.SelectSingleNode("./EditSequence") Is Nothing = False Then .EditSequence = TransferRet.SelectSingleNode("./EditSequence").InnerText
                If TransferRet.SelectSingleNode("./TxnNumber") Is Nothing = False Then .TxnNumber = TransferRet.SelectSingleNode("./TxnNumber").InnerText
                If TransferRet.SelectSingleNode("./TxnDate") Is Nothing = False Then .TxnDate = TransferRet.SelectSingleNode("./TxnDate").InnerText
                If TransferRet.SelectSingleNode("./TransferFromAccountRef") Is Nothing = False Then
                    If TransferRet.SelectSingleNode("./TransferFromAccountRef/ListID") Is Nothing = False Then .TransferFromAccountRef_ListID = TransferRet.SelectSingleNode("./TransferFromAccountRef/ListID").InnerText
                    If TransferRet.SelectSingleNode("./TransferFromAccountRef/FullName") Is Nothing = False Then .TransferFromAccountRef_FullName = TransferRet.SelectSingleNode("./TransferFromAccountRef/FullName").InnerText
                End If
                If TransferRet.SelectSingleNode("./FromAccountBalance") Is Nothing = False Then .FromAccountBalance = TransferRet.SelectSingleNode("./FromAccountBalance").InnerText
                If TransferRet.SelectSingleNode("./TransferToAccountRef") Is Nothing = False Then
                    If TransferRet.SelectSingleNode("./TransferToAccountRef/ListID") Is Nothing = False Then .TransferToAccountRef_ListID = TransferRet.SelectSingleNode("./TransferToAccountRef/ListID").InnerText
                    If TransferRet.SelectSingleNode("./TransferToAccountRef/FullName") Is Nothing = False Then .TransferToAccountRef_FullName = TransferRet.SelectSingleNode("./TransferToAccountRef/FullName").InnerText
                End If
                If TransferRet.SelectSingleNode("./ToAccountBalance") Is Nothing = False Then .ToAccountBalance = TransferRet.SelectSingleNode("./ToAccountBalance").InnerText
                If TransferRet.SelectSingleNode("./ClassRef") Is Nothing = False Then
                    If TransferRet.SelectSingleNode("./ClassRef/ListID") Is Nothing = False Then .ClassRef_ListID = TransferRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If TransferRet.SelectSingleNode("./ClassRef/FullName") Is Nothing = False Then .ClassRef_FullName = TransferRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                If TransferRet.SelectSingleNode("./Amount") Is Nothing = False Then .Amount = TransferRet.SelectSingleNode("./Amount").InnerText
                If TransferRet.SelectSingleNode("./Memo") Is Nothing = False Then .Memo = TransferRet.SelectSingleNode("./Memo").InnerText
            End With
            ' The Transfer is appended only after every field is read, so an exception while
            ' reading drops the whole record.
            _transferList.Add(tempTransfer)

        Catch f As System.Exception
            glog.LogEntry(gError, f.Message, gAppName, False)
            NewError(TableNameQB, "WalkTransferRet", f.Message, "", Nothing)
        End Try
    End Sub
End Class
