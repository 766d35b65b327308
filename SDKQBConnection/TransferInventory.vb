''' <summary>
''' Represents one inventory transfer transaction between two inventory sites, with its line items,
''' and turns it into request XML. SetDataFromDB fills the fields from a database row and sets the
''' shared gIDKEYUpdating to the TxnID, so it should run before the other methods, whose error paths
''' tag their log entries and NewError records with that value. CheckBeforeSend_AddRq or
''' CheckBeforeSend_ModRq returns the validation messages joined together, where an empty string
''' means the record can be sent. BuildXml_AddRq or BuildXml_ModRq then appends elements to the
''' shared gXmlBuilder and hands each entry of transferInventoryLineRetList to that entry's builder
''' method. Every method catches its own exceptions and logs them instead of letting them propagate.
''' </summary>
Public Class TransferInventory

    ''' <summary>
    ''' When gSortRecordsBySeqNum is set, the builders replace this list with a new sorted list
    ''' rather than sorting it in place, so any outside code still holding the old list reference
    ''' will not see the new order.
    ''' </summary>
    Public transferInventoryLineRetList As New List(Of TransferInventoryLineRet)

    Public TxnID As String = "", TimeCreated As String = "", TimeModified As String = "", EditSequence As String = "", TxnNumber As String = "", TxnDate As String = ""
    Public RefNumber As String = ""
    ''' <summary>
    ''' When both the ListID and the FullName of a site reference are set, the builders write only
    ''' the ListID.
    ''' </summary>
    Public FromInvSiteRef_ListID As String = "", FromInvSiteRef_FullName As String = "", ToInvSiteRef_ListID As String = "", ToInvSiteRef_FullName As String = ""
    Public FromInvSiteLocRef_ListID As String = "", FromInvSiteLocRef_FullName As String = "", ToInvSiteLocRef_ListID As String = "", ToInvSiteLocRef_FullName As String = ""
    Public Memo As String = ""
    Public ExternalGUID As String = "", UserData As String = "", Operation As String = ""

    ''' <summary>
    ''' Each column is read through IsDBNull, so a database null becomes an empty string and any
    ''' other value is converted to String implicitly. A missing column or a failed conversion
    ''' throws and is caught, and the load stops there: fields assigned before the failure keep
    ''' their new values, and the rest keep whatever they held before.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' This is set straight after TxnID so that any later failure is logged against this
            ' record. If reading TxnID itself fails, the previous record's id is the one that gets
            ' logged.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
            If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")

            If IsDBNull(dr("FromInvSiteRef_ListID")) Then FromInvSiteRef_ListID = "" Else FromInvSiteRef_ListID = dr("FromInvSiteRef_ListID")
            If IsDBNull(dr("FromInvSiteRef_FullName")) Then FromInvSiteRef_FullName = "" Else FromInvSiteRef_FullName = dr("FromInvSiteRef_FullName")
            If IsDBNull(dr("ToInvSiteRef_ListID")) Then ToInvSiteRef_ListID = "" Else ToInvSiteRef_ListID = dr("ToInvSiteRef_ListID")
            If IsDBNull(dr("ToInvSiteRef_FullName")) Then ToInvSiteRef_FullName = "" Else ToInvSiteRef_FullName = dr("ToInvSiteRef_FullName")

            If IsDBNull(dr("FromInvSiteLocRef_ListID")) Then FromInvSiteLocRef_ListID = "" Else FromInvSiteLocRef_ListID = dr("FromInvSiteLocRef_ListID")
            If IsDBNull(dr("FromInvSiteLocRef_FullName")) Then FromInvSiteLocRef_FullName = "" Else FromInvSiteLocRef_FullName = dr("FromInvSiteLocRef_FullName")
            If IsDBNull(dr("ToInvSiteLocRef_ListID")) Then ToInvSiteLocRef_ListID = "" Else ToInvSiteLocRef_ListID = dr("ToInvSiteLocRef_ListID")
            If IsDBNull(dr("ToInvSiteLocRef_FullName")) Then ToInvSiteLocRef_FullName = "" Else ToInvSiteLocRef_FullName = dr("ToInvSiteLocRef_FullName")

            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")

            ' Lower-casing the value means "Add" and "ADD" are both stored as "add".
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. TransferInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("TransferInventory", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Validate Record before send
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim sErrString As String = ""
            ' Both checks run, and their messages are joined with no separator, so a record that
            ' is missing both sites gets one long message. An empty return means the record
            ' passed.
            If FromInvSiteRef_ListID = "" And FromInvSiteRef_FullName = "" Then sErrString += "To add a TransferInventory, you need to enter an FromInventorySiteRef ListID or FullName."
            If ToInvSiteRef_ListID = "" And ToInvSiteRef_FullName = "" Then sErrString += "To add a TransferInventory, you need to enter an ToInventorySiteRef ListID or FullName."

            Return sErrString
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. TransferInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("TransferInventory", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Validate Record before send
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim sErrString As String = ""
            ' An update needs TxnID and EditSequence, but unlike the add check it does not require
            ' either site reference.
            If TxnID = "" Then sErrString += "To update a TransferInventory record, you have to provide a valid TxnID."
            If EditSequence = "" Then sErrString += "To update a TransferInventory record, you have to provide a valid EditSequence."

            For Each a As TransferInventoryLineRet In transferInventoryLineRetList
                ' Each line item runs its own update check on the messages gathered so far.
                a.CheckBeforeSend_ModRq(sErrString)
            Next

            Return sErrString
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. TransferInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("TransferInventory", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Appends the add request's body to whatever aggregate gXmlBuilder currently has open. It
    ''' returns an empty string on success or the exception message on failure. On failure, any
    ''' elements written before the exception are still in the builder.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                'Must be in order

                If TxnDate <> "" Then
                    ' When QBFormatDate yields an empty string, TxnDate is left out rather than
                    ' sent in a form it could not format.
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If

                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)

                ' The aggregate is opened only if at least one reference value exists. With ListID
                ' "A" and FullName "Main", the output is FromInventorySiteRef containing only
                ' ListID A; with ListID empty and FullName "Main", it contains only FullName Main.
                If FromInvSiteRef_ListID <> "" Or FromInvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("FromInventorySiteRef", "", "", "")
                    If FromInvSiteRef_ListID <> "" Then .CreateElement("ListID", FromInvSiteRef_ListID)
                    If FromInvSiteRef_FullName <> "" And FromInvSiteRef_ListID = "" Then .CreateElement("FullName", FromInvSiteRef_FullName)
                    .EndAggregate("FromInventorySiteRef")
                End If
                If ToInvSiteRef_ListID <> "" Or ToInvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("ToInventorySiteRef", "", "", "")
                    If ToInvSiteRef_ListID <> "" Then .CreateElement("ListID", ToInvSiteRef_ListID)
                    If ToInvSiteRef_FullName <> "" And ToInvSiteRef_ListID = "" Then .CreateElement("FullName", ToInvSiteRef_FullName)
                    .EndAggregate("ToInventorySiteRef")
                End If

                If Memo <> "" Then .CreateElement("Memo", Memo)
                ' ExternalGUID is written only in the add request; BuildXml_ModRq never emits it.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)

                ''Optional, but must be in order

                'TxnLineAdd sort and insert
                If gSortRecordsBySeqNum Then SortTransferInventoryLineRetBySeqNum()
                ' Line items are written after every header element, optionally in SeqNum order,
                ' because the element order in the request matters.
                For Each a As TransferInventoryLineRet In transferInventoryLineRetList
                    a.BuildXml_AddRq()
                Next
            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. TransferInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("TransferInventory", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' TxnID and EditSequence are written first and are simply skipped when empty; nothing here
    ''' enforces them, so CheckBeforeSend_ModRq is what catches their absence.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                If TxnID <> "" Then .CreateElement("TxnID", TxnID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)

                If TxnDate <> "" Then
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If

                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                If FromInvSiteRef_ListID <> "" Or FromInvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("FromInventorySiteRef", "", "", "")
                    If FromInvSiteRef_ListID <> "" Then .CreateElement("ListID", FromInvSiteRef_ListID)
                    If FromInvSiteRef_FullName <> "" And FromInvSiteRef_ListID = "" Then .CreateElement("FullName", FromInvSiteRef_FullName)
                    .EndAggregate("FromInventorySiteRef")
                End If
                If ToInvSiteRef_ListID <> "" Or ToInvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("ToInventorySiteRef", "", "", "")
                    If ToInvSiteRef_ListID <> "" Then .CreateElement("ListID", ToInvSiteRef_ListID)
                    If ToInvSiteRef_FullName <> "" And ToInvSiteRef_ListID = "" Then .CreateElement("FullName", ToInvSiteRef_FullName)
                    .EndAggregate("ToInventorySiteRef")
                End If
                If Memo <> "" Then .CreateElement("Memo", Memo)

                'TxnLineMod sort and insert
                If gSortRecordsBySeqNum Then SortTransferInventoryLineRetBySeqNum()
                For Each a As TransferInventoryLineRet In transferInventoryLineRetList
                    a.BuildXml_ModRq()
                Next
            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. TransferInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("TransferInventory", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function


    Private Sub SortTransferInventoryLineRetBySeqNum()
        Try
            ' OrderBy is a stable sort, so lines with equal SeqNum keep their existing relative
            ' order. If the sort throws, the list is left as it was and the caller goes on
            ' building the XML from the unsorted lines.
            transferInventoryLineRetList = transferInventoryLineRetList.OrderBy(Function(a) a.SeqNum).ToList()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortTransferInventoryLineRetBySeqNum. TransferInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("TransferInventory", "SortTransferInventoryLineRetBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub


End Class
