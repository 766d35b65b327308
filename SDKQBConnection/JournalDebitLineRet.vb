' Holds one debit line of a journal entry as plain strings and moves it between a database row and
' XML request fragments. SetDataFromDB fills the fields from a data-reader row. The
' CheckBeforeSend methods append validation text to a caller-supplied string. BuildXml_AddRq or
' BuildXml_ModRq then writes the line through the shared gXmlBuilder. These builders open and
' close only their own aggregate, so they add a child at whatever point the builder has reached.
' An empty string means "not set" throughout: validation tests for it, and the XML builders skip
' any element whose field is empty.
Imports System.Data.SqlClient
Imports SharedTasksNS


Public Class JournalDebitLineRet
#Region "Constructor"

    ''' <summary>
    ''' Element name used to open and close the add-request aggregate, and also passed as the error
    ''' source in the builders' catch blocks.
    ''' </summary>
    Public Const TableNameQB As String = "JournalDebitLine"
    ''' <summary>
    ''' Database table name, kept separate from the element name above.
    ''' </summary>
    Public Const TableNameDB As String = "journaldebitlineret"

    Sub New()

    End Sub

#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Every field defaults to "" so that an unset value is skipped by the XML builders, not
    ''' written as an empty element.
    ''' </summary>
    Public TxnLineID As String = ""
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    ''' <summary>
    ''' Kept as text and parsed to Decimal only when XML is built, so a bad value surfaces there,
    ''' not when it is assigned.
    ''' </summary>
    Public Amount As String = ""
    Public Memo As String = ""
    Public EntityRef_ListID As String = ""
    Public EntityRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public BillableStatus As String = ""
    ''' <summary>
    ''' Loaded from the row but not written by either XML builder here.
    ''' </summary>
    Public PARENT_IDKEY As String = ""

#End Region
#Region "DB Tasks"

#End Region

#Region "DataReaderTasks"
    ''' <summary>
    ''' The reader is late-bound as Object, so a misspelled or missing column fails at run time.
    ''' That jumps to the catch, leaving fields read before the failure updated and later ones
    ''' unchanged. Each column goes through the same DBNull test, so a null in the database comes
    ''' back as "", matching the field defaults.
    ''' </summary>
    Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr.Item("TxnLineID")) Then
                TxnLineID = ""
            Else
                TxnLineID = CStr(dr.Item("TxnLineID"))
            End If

            If IsDBNull(dr.Item("AccountRef_ListID")) Then
                AccountRef_ListID = ""
            Else
                AccountRef_ListID = CStr(dr.Item("AccountRef_ListID"))
            End If

            If IsDBNull(dr.Item("AccountRef_FullName")) Then
                AccountRef_FullName = ""
            Else
                AccountRef_FullName = CStr(dr.Item("AccountRef_FullName"))
            End If

            If IsDBNull(dr.Item("Amount")) Then
                Amount = ""
            Else
                Amount = CStr(dr.Item("Amount"))
            End If

            If IsDBNull(dr.Item("Memo")) Then
                Memo = ""
            Else
                Memo = CStr(dr.Item("Memo"))
            End If

            If IsDBNull(dr.Item("EntityRef_ListID")) Then
                EntityRef_ListID = ""
            Else
                EntityRef_ListID = CStr(dr.Item("EntityRef_ListID"))
            End If

            If IsDBNull(dr.Item("EntityRef_FullName")) Then
                EntityRef_FullName = ""
            Else
                EntityRef_FullName = CStr(dr.Item("EntityRef_FullName"))
            End If

            If IsDBNull(dr.Item("ClassRef_ListID")) Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = CStr(dr.Item("ClassRef_ListID"))
            End If

            If IsDBNull(dr.Item("ClassRef_FullName")) Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = CStr(dr.Item("ClassRef_FullName"))
            End If

            If IsDBNull(dr.Item("ItemSalesTaxRef_ListID")) Then
                ItemSalesTaxRef_ListID = ""
            Else
                ItemSalesTaxRef_ListID = CStr(dr.Item("ItemSalesTaxRef_ListID"))
            End If

            If IsDBNull(dr.Item("ItemSalesTaxRef_FullName")) Then
                ItemSalesTaxRef_FullName = ""
            Else
                ItemSalesTaxRef_FullName = CStr(dr.Item("ItemSalesTaxRef_FullName"))
            End If

            If IsDBNull(dr.Item("BillableStatus")) Then
                BillableStatus = ""
            Else
                BillableStatus = CStr(dr.Item("BillableStatus"))
            End If

            If IsDBNull(dr.Item("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = CStr(dr.Item("PARENT_IDKEY"))
            End If

        Catch ex As Exception
            ' Failures are logged and recorded but not rethrown, so the caller cannot tell from
            ' the call alone that the row was only partly read.
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. JournalDebitLineRet", gmyname, False)
            NewError("JournalDebitLineRet", "SetDataFromDB", ex.Message, "", Nothing)
        End Try


    End Sub

#End Region

#Region "Check Before Tasks"
    ''' <summary>
    ''' Nothing is required of an add line yet, so only the error path can change BeforeSend.
    ''' </summary>
    Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CheckBeforeSend_AddRq. JournalDebitLineRet", gmyname, False)
            ' Exception text is appended to the same string as validation messages, so the caller
            ' sees it as another reason not to send.
            BeforeSend = BeforeSend + ex.Message
            NewError("JournalDebitLineRet", "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            ' A modify must name the existing line. With TxnLineID empty, the message is appended
            ' after any text already in BeforeSend, so several objects' checks can build up in one
            ' string.
            If Me.TxnLineID = "" Then
                BeforeSend = BeforeSend + "To update a JournalDebitLineRet, you need to enter a TxnLineID."
            End If


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CheckBeforeSend_ModRq. JournalDebitLineRet", gmyname, False)
            BeforeSend = BeforeSend + ex.Message
            NewError("JournalDebitLineRet", "CheckBeforeSend_ModRq", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region

#Region "XML Tasks"

    Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly(JournalDebitLineRet.TableNameQB, "", "", "")


                'AccountRef
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If

                ' Decimal.Parse uses the current culture and throws on text that is not a number.
                ' The catch below then logs it, but any elements already written to the shared
                ' builder stay there.
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))

                If Memo <> "" Then .CreateElement("Memo", Memo)

                'EntityRef
                If EntityRef_ListID <> "" Or EntityRef_FullName <> "" Then
                    .OpenAggregateOnly("EntityRef", "", "", "")
                    If EntityRef_ListID <> "" Then .CreateElement("ListID", EntityRef_ListID)
                    If EntityRef_FullName <> "" And EntityRef_ListID = "" Then .CreateElement("FullName", EntityRef_FullName)
                    .EndAggregate("EntityRef")
                End If

                'ClassRef
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                'ItemSalesTaxRef
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                    If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    .EndAggregate("ItemSalesTaxRef")
                End If

                ' Elements are written in a fixed sequence; qbXML checks element order, so new
                ' elements belong at their place in this sequence, not at the end.
                If BillableStatus <> "" Then .CreateElement("BillableStatus", BillableStatus)

                ' Closing by the same constant that opened the aggregate keeps the open and close
                ' tags matched.
                .EndAggregate(JournalDebitLineRet.TableNameQB)
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_AddRq. JournalDebitLine", gmyname, False)
            NewError(JournalDebitLineRet.TableNameQB, "BuildXml_AddRq", ex.Message, "", Nothing)
        End Try


    End Sub

    ''' <summary>
    ''' Builds the modify form of the line. Unlike the add form, it uses a general journal line
    ''' element, so the line type must be written explicitly.
    ''' </summary>
    Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                ' A general journal line element is used for modify requests, so the debit/credit
                ' side is carried by JournalLineType, not by the element name.
                .OpenAggregateOnly("JournalLineMod", "", "", "")

                ' CheckBeforeSend_ModRq is what reports an empty TxnLineID; here an empty one is
                ' simply left out.
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)

                ' Always written, even when no other field is set, so the line stays marked as a
                ' debit.
                .CreateElement("JournalLineType", "Debit")

                'AccountRef
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If

                ' Parsed the same way as in the add request, so a non-numeric Amount fails here
                ' too and is handled by the catch.
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))

                If Memo <> "" Then .CreateElement("Memo", Memo)

                'EntityRef
                If EntityRef_ListID <> "" Or EntityRef_FullName <> "" Then
                    .OpenAggregateOnly("EntityRef", "", "", "")
                    If EntityRef_ListID <> "" Then .CreateElement("ListID", EntityRef_ListID)
                    If EntityRef_FullName <> "" And EntityRef_ListID = "" Then .CreateElement("FullName", EntityRef_FullName)
                    .EndAggregate("EntityRef")
                End If

                'ClassRef
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                'ItemSalesTaxRef
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                    If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    .EndAggregate("ItemSalesTaxRef")
                End If

                If BillableStatus <> "" Then .CreateElement("BillableStatus", BillableStatus)

                ' Must match the element opened at the top of this method, not TableNameQB.
                .EndAggregate("JournalLineMod")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_ModRq. JournalDebitLine", gmyname, False)
            NewError(JournalDebitLineRet.TableNameQB, "BuildXml_ModRq", ex.Message, "", Nothing)
        End Try

    End Sub
#End Region
End Class
