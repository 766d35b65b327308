' Holds one per-item billing rate belonging to a BillingRate, loaded from a database row, checked
' before an add request and written as a BillingRatePerItem aggregate into the shared gXmlBuilder.
' SetDataFromDB must run before the other two methods, which read its fields, and SeqNum sets the
' order in which the parent writes its children. Errors are logged and reported through NewError
' under TableNameQB rather than thrown.
Imports System.Runtime.CompilerServices
Imports System.Data.SqlClient


'Column Name                                Column Size     Mandatory   Remarks
'ItemRef                                                    No
'CustomRate   decimal                                       No
'CustomRatePercent    decimal                                   No
'AdjustPercentage     decimal                                   No
'AdjustBillingRateRelativeTo     enum                         No
'RATE DEPEND IF "ItemRef" IN BILLINGRATE IS SERVICE OR OTHER CHARGE ITEM

Public Class BillingRatePerItemRet


    ''' <summary>
    ''' Used as the table name in log entries and NewError reports.
    ''' </summary>
    Public Const TableNameQB As String = "BillingRatePerItemRet"
    Public Const TableNameDB As String = "billingrateperitemret"

    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public CustomRate As String = ""
    Public CustomRatePercent As String = ""
    Public AdjustPercentage As String = ""
    Public AdjustBillingRateRelativeTo As String = ""
    ''' <summary>
    ''' Loaded from the row but read by neither the check nor the XML build.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 marks a row with no SeqNum; the parent sorts ascending, so such rows are written first.
    ''' </summary>
    Public SeqNum As Integer = -1


    ''' <summary>
    ''' DBNull columns become empty strings, or -1 for SeqNum. A non-numeric SeqNum makes
    ''' Integer.Parse throw, and the catch leaves PARENT_IDKEY and AdjustBillingRateRelativeTo at
    ''' their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try
            If IsDBNull(dr("ItemRef_ListID")) Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = dr("ItemRef_ListID")
            End If

            If IsDBNull(dr("ItemRef_FullName")) Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = dr("ItemRef_FullName")
            End If

            If IsDBNull(dr("CustomRate")) Then
                CustomRate = ""
            Else
                CustomRate = dr("CustomRate")
            End If

            If IsDBNull(dr("CustomRatePercent")) Then
                CustomRatePercent = ""
            Else
                CustomRatePercent = dr("CustomRatePercent")
            End If

            If IsDBNull(dr("AdjustPercentage")) Then
                AdjustPercentage = ""
            Else
                AdjustPercentage = dr("AdjustPercentage")
            End If

            If IsDBNull(dr("SeqNum")) Then
                SeqNum = -1
            Else
                SeqNum = Integer.Parse(dr("SeqNum"))
            End If

            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            If IsDBNull(dr("AdjustBillingRateRelativeTo")) Then
                AdjustBillingRateRelativeTo = ""
            Else
                AdjustBillingRateRelativeTo = dr("AdjustBillingRateRelativeTo")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. " & TableNameQB, gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Appends to the parent's message string; nothing is appended when the row is complete.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
           

            If ItemRef_ListID = "" And ItemRef_FullName = "" Then
                BeforeSend &= "To add a BillingRatePerItemRet, you need to enter a ItemRef ListID or FullName."
            End If

            ' The rate passes when CustomRate or CustomRatePercent is set, or else when at least
            ' one of AdjustPercentage and AdjustBillingRateRelativeTo is set; only all four empty
            ' adds the message.
            If CustomRate = "" And CustomRatePercent = "" Then
                If AdjustPercentage = "" And AdjustBillingRateRelativeTo = "" Then
                    BeforeSend &= "To add a BillingRatePerItemRet, you need to enter AdjustPercentage and AdjustBillingRateRelativeTo when CustomRate and CustomRatePercent are null."
                End If
            End If


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. " & TableNameQB, gMyName, False)
            ' The exception text is appended too, so a failed check still gives the parent a
            ' non-empty result.
            BeforeSend &= Environment.NewLine & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Writes one BillingRatePerItem aggregate at the builder's current position; the parent calls
    ''' this once per child, in SeqNum order.
    ''' </summary>
    Public Sub BuildXml_AddRq()

        Try
            Dim t_XmlBldr As XMLBLDR = gXmlBuilder

            t_XmlBldr.OpenAggregateOnly("BillingRatePerItem")

            ' ItemRef is written only if one of its parts is set, and holds whichever of ListID
            ' and FullName are non-empty.
            If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                t_XmlBldr.OpenAggregateOnly("ItemRef")

                If ItemRef_ListID <> "" Then
                    t_XmlBldr.CreateElement("ListID", ItemRef_ListID)
                End If

                If ItemRef_FullName <> "" Then
                    t_XmlBldr.CreateElement("FullName", ItemRef_FullName)
                End If

                t_XmlBldr.EndAggregate("ItemRef")
            End If

            ' Only one rate form is written: CustomRate wins over CustomRatePercent, and the
            ' adjust pair is used only when both are empty. With CustomRate "75" and
            ' CustomRatePercent "10", only CustomRate is written.
            If CustomRate <> "" Or CustomRatePercent <> "" Then
                If CustomRate <> "" Then
                    t_XmlBldr.CreateElement("CustomRate", t_XmlBldr.QBFormatPrice(Decimal.Parse(CustomRate)))
                Else
                    If CustomRatePercent <> "" Then t_XmlBldr.CreateElement("CustomRatePercent", t_XmlBldr.QBFormatDecimal(Decimal.Parse(CustomRatePercent)))
                End If
            Else
                ' Decimal.Parse throws on text that is not a number; the catch here logs it
                ' without re-raising, so the parent's BuildXml_AddRq still returns "".
                If AdjustPercentage <> "" Then t_XmlBldr.CreateElement("AdjustPercentage", t_XmlBldr.QBFormatDecimal(Decimal.Parse(AdjustPercentage)))
                If AdjustBillingRateRelativeTo <> "" Then t_XmlBldr.CreateElement("AdjustBillingRateRelativeTo", AdjustBillingRateRelativeTo)
            End If


            t_XmlBldr.EndAggregate("BillingRatePerItem")
            ' Clears only the local reference; gXmlBuilder itself is unchanged.
            t_XmlBldr = Nothing

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. " & TableNameQB, gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try


    End Sub

End Class
