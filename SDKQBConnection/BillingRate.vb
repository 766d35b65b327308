' Holds one billing rate record read from a database row, checks it before an add request, and
' writes its rate into the shared XML builder gXmlBuilder. SetDataFromDB must run first, since the
' check and the XML step both read the string fields it fills. The per-item children in
' billingRatePerItemRetList are not filled by this class but are checked and written through their
' own methods. Errors are logged against the ListID in gIDKEYUpdating and reported through
' NewError instead of being thrown.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Public Class BillingRate

    'Column Name                                Column Size Mandatory   Remarks 
    'Name                                       30          Yes         
    'BillingRateType                            10          Yes         
    'FixedBillingRate                           10          Yes         
    'UserData                                               Yes

    Public billingRatePerItemRetList As New List(Of BillingRatePerItemRet)


    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public BillingRateType As String = ""
    Public FixedBillingRate As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' Each column is read by name from the late-bound row, and a DBNull value becomes an empty
    ''' string, so later code only tests for "". A missing column or failed conversion jumps to the
    ''' catch, leaving the fields read so far set and the rest unchanged.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' Set before the other columns so any later error in this class is logged against this
            ' record's ListID.
            gIDKEYUpdating = ListID

            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If

            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If

            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If
            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = dr("Name")
            End If

            If IsDBNull(dr("BillingRateType")) Then
                BillingRateType = ""
            Else
                BillingRateType = dr("BillingRateType")
            End If

            If IsDBNull(dr("FixedBillingRate")) Then
                FixedBillingRate = ""
            Else
                FixedBillingRate = dr("FixedBillingRate")
            End If
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. BillingRate: " & gIDKEYUpdating, gMyName, False)
            NewError("BillingRate", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub


    ''' <summary>
    ''' Returns the messages for missing values, this record's first and then its children's; an
    ''' empty string means nothing was found missing. On an exception its message is returned, so
    ''' the result is still non-empty.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String

        Try
            Dim BeforeSend As String = ""

            If Name = "" Then BeforeSend &= "To add an ItemPayment record, you need to enter a BillingRate."

            Dim idx As BillingRatePerItemRet

            For Each idx In billingRatePerItemRetList
                ' BeforeSend is passed ByRef, so each child appends to the same string.
                idx.CheckBeforeSend_AddRq(BeforeSend)
            Next

            Return BeforeSend
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. BillingRate: " & gIDKEYUpdating, gMyName, False)
            NewError("BillingRate", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try


    End Function

    ''' <summary>
    ''' Writes at the builder's current position and returns "" on success, or the exception
    ''' message, for example when Decimal.Parse rejects FixedBillingRate.
    ''' </summary>
    Public Function BuildXml_AddRq() As String

        Try
            Dim t_XmlBldr As XMLBLDR = gXmlBuilder

            ' A fixed rate excludes the per-item list: with FixedBillingRate "50" no child
            ' aggregate is written, even if the list has entries.
            If FixedBillingRate <> "" Then
                t_XmlBldr.CreateElement("FixedBillingRate", t_XmlBldr.QBFormatPrice(Decimal.Parse(FixedBillingRate)))
            Else
                If billingRatePerItemRetList.Count > 0 Then
                    SortBillingRatePerItemRetBySeqNum()

                    Dim idx As BillingRatePerItemRet
                    For Each idx In billingRatePerItemRetList
                        idx.BuildXml_AddRq()
                    Next
                End If
            End If

            t_XmlBldr = Nothing

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. BillingRate: " & gIDKEYUpdating, gMyName, False)
            NewError("BillingRate", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try


    End Function

    Private Sub SortBillingRatePerItemRetBySeqNum()

        Try
            ' OrderBy is stable, so equal SeqNum values keep their order, and rows with a null
            ' SeqNum (-1) come first: 3, -1, 1 becomes -1, 1, 3.
            billingRatePerItemRetList = billingRatePerItemRetList.OrderBy(Function(BillingRatePerItemRet) BillingRatePerItemRet.SeqNum).ToList()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortBillingRatePerItemRetBySeqNum. BillingRate: " & gIDKEYUpdating, gMyName, False)
            NewError("BillingRate", "SortBillingRatePerItemRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

End Class
