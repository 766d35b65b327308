' Holds one line that pairs an inventory item reference with a quantity, loading it from a
' database row and writing it as an ItemInventoryAssemblyLine element through the shared
' gXmlBuilder. SetDataFromDB fills the fields, the CheckBeforeSend methods append validation text
' to a string the caller owns, and the BuildXml methods emit the element. The add and mod builders
' emit identical XML. Every method catches its own exceptions, logs them through glog and records
' them with NewError instead of rethrowing.
Imports System

Public Class ItemInventoryAssemblyLineRet
    ''' <summary>
    ''' Used as the outer element name in both BuildXml methods.
    ''' </summary>
    Public Const TableNameQB As String = "ItemInventoryAssemblyLine"
    Public Const TableNameDB As String = "iteminventoryassemblylineret"

    ''' <summary>
    ''' Text fields use "" to mean not set, and the builders and checks test for exactly that.
    ''' </summary>
    Public ItemInventoryRef_ListID As String = ""
    Public ItemInventoryRef_FullName As String = ""
    Public Quantity As String = ""
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 marks a missing database value.
    ''' </summary>
    Public SeqNum As Integer = -1


    ''' <summary>
    ''' Columns are read by name through late binding, so a missing column throws into the outer
    ''' catch. Fields assigned before that point keep their new values, and the later ones keep
    ''' their old ones. DBNull becomes "" for text fields.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try

            If IsDBNull(dr("ItemInventoryRef_ListID")) Then
                Me.ItemInventoryRef_ListID = ""
            Else
                Me.ItemInventoryRef_ListID = dr("ItemInventoryRef_ListID")
            End If

            If IsDBNull(dr("ItemInventoryRef_FullName")) Then
                Me.ItemInventoryRef_FullName = ""
            Else
                Me.ItemInventoryRef_FullName = dr("ItemInventoryRef_FullName")
            End If

            If IsDBNull(dr("Quantity")) Then
                Me.Quantity = ""
            Else
                Me.Quantity = dr("Quantity")
            End If

            If IsDBNull(dr("PARENT_IDKEY")) Then
                Me.PARENT_IDKEY = ""
            Else
                Me.PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            ' The inner Try keeps a bad SeqNum from reaching NewError. It is only logged, and
            ' SeqNum keeps its previous value. For example, "7" parses to 7, while "7.5" throws
            ' here.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    Me.SeqNum = -1
                Else
                    Me.SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemInventoryAssemblyLineRet", gMyName, False)

            NewError("ItemInventoryAssemblyLineRet", "SetDataFromDB", ex.Message, "", Nothing)
        End Try

    End Sub 'SetDataFromDB       


    ''' <summary>
    ''' BeforeSend accumulates messages with no separator, so the caller can treat it as still empty
    ''' when every check passes. Caught exception text is appended too.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)

        Try

            If Me.ItemInventoryRef_ListID = "" And Me.ItemInventoryRef_FullName = "" Then
                BeforeSend = BeforeSend & "To update an ItemInventoryAssemblyLineRet, you need to enter a ItemInventoryRef ListID or FullName."
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. ItemInventoryAssemblyLineRet", gMyName, False)
            BeforeSend = BeforeSend & ex.Message
            NewError("ItemInventoryAssemblyLineRet", "CheckBeforeSend_ModRq", ex.Message, "", Nothing)
        End Try
    End Sub

    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)

        Try

            If Me.ItemInventoryRef_ListID = "" And Me.ItemInventoryRef_FullName = "" Then
                BeforeSend = BeforeSend & "To add an ItemInventoryAssemblyLineRet, you need to enter a ItemInventoryRef ListID or FullName."
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemInventoryAssemblyLineRet", gMyName, False)
            BeforeSend = BeforeSend & ex.Message
            NewError("ItemInventoryAssemblyLineRet", "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    Public Sub BuildXml_AddRq()

        Try
            With gXmlBuilder
                ' QuantityQB is computed before any element is opened. Quantity and QuantityQB are
                ' both tested against "", so they stay consistent.
                Dim QuantityQB As String = If(Me.Quantity <> "", .QBFormatDecimal(Decimal.Parse(Me.Quantity)), "")
                .OpenAggregateOnly(TableNameQB, "", "", "")
                ' The ItemInventoryRef element is written only when at least one reference is
                ' present. Otherwise the line goes out with no item reference.
                If Me.ItemInventoryRef_ListID <> "" Or Me.ItemInventoryRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemInventoryRef", "", "", "")
                    If Me.ItemInventoryRef_ListID <> "" Then
                        .CreateElement("ListID", Me.ItemInventoryRef_ListID)
                    End If
                    ' ListID takes precedence. With ListID "80000001" and a FullName both set,
                    ' only ListID is written.
                    If Me.ItemInventoryRef_FullName <> "" And Me.ItemInventoryRef_ListID = "" Then
                        .CreateElement("FullName", Me.ItemInventoryRef_FullName)
                    End If
                    .EndAggregate("ItemInventoryRef")
                End If
                If Me.Quantity <> "" Then
                    ' Decimal.Parse uses the current culture, and a Quantity that isn't a valid
                    ' decimal throws before the aggregate is opened and goes to the outer catch,
                    ' which logs it and records a NewError.
                    .CreateElement("Quantity", QuantityQB)
                End If
                .EndAggregate(TableNameQB)
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemInventoryAssemblyLineRet", gMyName, False)
            NewError("ItemInventoryAssemblyLineRet", "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Produces the same XML as BuildXml_AddRq, so a change to one builder has to be repeated in
    ''' the other to keep add and mod requests alike.
    ''' </summary>
    Public Sub BuildXml_ModRq()

        Try
            With gXmlBuilder
                Dim QuantityQB As String = If(Me.Quantity <> "", .QBFormatDecimal(Decimal.Parse(Me.Quantity)), "")
                .OpenAggregateOnly(TableNameQB, "", "", "")
                If Me.ItemInventoryRef_ListID <> "" Or Me.ItemInventoryRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemInventoryRef", "", "", "")
                    If Me.ItemInventoryRef_ListID <> "" Then
                        .CreateElement("ListID", Me.ItemInventoryRef_ListID)
                    End If
                    If Me.ItemInventoryRef_FullName <> "" And Me.ItemInventoryRef_ListID = "" Then
                        .CreateElement("FullName", Me.ItemInventoryRef_FullName)
                    End If
                    .EndAggregate("ItemInventoryRef")
                End If
                If Me.Quantity <> "" Then
                    .CreateElement("Quantity", QuantityQB)
                End If
                .EndAggregate(TableNameQB)
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemInventoryAssemblyLineRet", gMyName, False)
            NewError("ItemInventoryAssemblyLineRet", "BuildXml_ModRq", ex.Message, "", Nothing)
        End Try
    End Sub

End Class 'ItemInventoryAssemblyLineRet
