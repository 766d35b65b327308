' Holds one build-assembly transaction as plain strings and turns it into request XML.
' SetDataFromDB loads the fields from a database row, CheckBeforeSend_AddRq or
' CheckBeforeSend_ModRq then reports missing required values, and BuildXml_AddRq or BuildXml_ModRq
' appends the matching elements to the shared gXmlBuilder. The check and build methods read only
' the fields, so SetDataFromDB has to run first. Every method catches its own exceptions, logs
' them against gIDKEYUpdating and, except SetDataFromDB, returns the message, so a non-empty
' return means failure. The enclosing request element is not written here; these methods only add
' child elements.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports MySql.Data.MySqlClient

Public Class BuildAssembly
    Public componentItemLineRetList As New List(Of ComponentItemLineRet)
    ''' <summary>
    ''' Every field is a string, and an empty string means absent: SetDataFromDB stores "" for a DB
    ''' null, and the build methods skip any empty field.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public ItemInvAssemblyRef_ListID As String = ""
    Public ItemInvAssemblyRef_FullName As String = ""
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    Public SerialNumber As String = ""
    Public LotNumber As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public Memo As String = ""
    Public IsPending As String = ""
    Public QuantityToBuild As String = ""
    Public QuantityCanBuild As String = ""
    Public QuantityOnHand As String = ""
    Public QuantityOnSalesOrder As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""

    ''' <summary>
    ''' Stored in lower case by SetDataFromDB, so "ADD" in the row becomes "add".
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Reads columns by name through late binding, so the row must expose every column used below;
    ''' a missing column throws, is caught, and leaves that field and all later fields with their
    ''' earlier values. Non-string columns are converted to String on assignment, so a date column
    ''' arrives as its text form.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr("TxnID")) = True Then
                TxnID = ""
            Else : TxnID = dr("TxnID")
            End If
            ' Set straight after TxnID so that any error in the remaining fields is logged against
            ' this record; it is "" when TxnID is null.
            gIDKEYUpdating = TxnID

            If IsDBNull(dr("TimeCreated")) = True Then
                TimeCreated = ""
            Else : TimeCreated = dr("TimeCreated")
            End If

            If IsDBNull(dr("TimeModified")) = True Then
                TimeModified = ""
            Else : TimeModified = dr("TimeModified")
            End If

            If IsDBNull(dr("EditSequence")) = True Then
                EditSequence = ""
            Else : EditSequence = dr("EditSequence")
            End If

            If IsDBNull(dr("TxnNumber")) = True Then
                TxnNumber = ""
            Else : TxnNumber = dr("TxnNumber")
            End If

            If IsDBNull(dr("ItemInvAssemblyRef_ListID")) = True Then
                ItemInvAssemblyRef_ListID = ""
            Else : ItemInvAssemblyRef_ListID = dr("ItemInvAssemblyRef_ListID")
            End If
            If IsDBNull(dr("ItemInvAssemblyRef_FullName")) = True Then
                ItemInvAssemblyRef_FullName = ""
            Else : ItemInvAssemblyRef_FullName = dr("ItemInvAssemblyRef_FullName")
            End If

            If IsDBNull(dr("InvSiteRef_ListID")) = True Then
                InvSiteRef_ListID = ""
            Else : InvSiteRef_ListID = dr("InvSiteRef_ListID")
            End If
            If IsDBNull(dr("InvSiteRef_FullName")) = True Then
                InvSiteRef_FullName = ""
            Else : InvSiteRef_FullName = dr("InvSiteRef_FullName")
            End If

            If IsDBNull(dr("InvSiteLocRef_ListID")) = True Then
                InvSiteLocRef_ListID = ""
            Else : InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            End If
            If IsDBNull(dr("InvSiteLocRef_FullName")) = True Then
                InvSiteLocRef_FullName = ""
            Else : InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            End If

            If IsDBNull(dr("SerialNumber")) = True Then
                SerialNumber = ""
            Else : SerialNumber = dr("SerialNumber")
            End If

            If IsDBNull(dr("LotNumber")) = True Then
                LotNumber = ""
            Else : LotNumber = dr("LotNumber")
            End If

            If IsDBNull(dr("TxnDate")) = True Then
                TxnDate = ""
            Else : TxnDate = dr("TxnDate")
            End If

            If IsDBNull(dr("RefNumber")) = True Then
                RefNumber = ""
            Else : RefNumber = dr("RefNumber")
            End If
            If IsDBNull(dr("Memo")) = True Then
                Memo = ""
            Else : Memo = dr("Memo")
            End If

            If IsDBNull(dr("IsPending")) = True Then
                IsPending = ""
            Else : IsPending = dr("IsPending")
            End If

            If IsDBNull(dr("QuantityToBuild")) = True Then
                QuantityToBuild = ""
            Else : QuantityToBuild = dr("QuantityToBuild")
            End If

            If IsDBNull(dr("QuantityCanBuild")) = True Then
                QuantityCanBuild = ""
            Else : QuantityCanBuild = dr("QuantityCanBuild")
            End If

            If IsDBNull(dr("QuantityOnHand")) = True Then
                QuantityOnHand = ""
            Else : QuantityOnHand = dr("QuantityOnHand")
            End If

            If IsDBNull(dr("QuantityOnSalesOrder")) = True Then
                QuantityOnSalesOrder = ""
            Else : QuantityOnSalesOrder = dr("QuantityOnSalesOrder")
            End If

            If IsDBNull(dr("ExternalGUID")) = True Then
                ExternalGUID = ""
            Else : ExternalGUID = dr("ExternalGUID")
            End If

            If IsDBNull(dr("UserData")) = True Then
                UserData = ""
            Else : UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) = True Then
                Operation = ""
            Else : Operation = LCase(dr("Operation"))
            End If


        Catch ex As Exception
            ' The Sub returns nothing on failure, so the caller is not told that the object may be
            ' only partly loaded.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. BuildAssembly: " & gIDKEYUpdating, gMyName, False)
            NewError("BuildAssembly", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns all problems joined with no separator, e.g. both checks failing gives two sentences
    ''' run together; "" means the add may proceed.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim result As String = ""
            ' Either ListID or FullName is enough; only both empty fails.
            If ItemInvAssemblyRef_ListID = "" And ItemInvAssemblyRef_FullName = "" Then
                result &= "To add a BuildAssembly, you need to enter a ItemInventoryAssemblyRef ListID or FullName."
            End If

            ' Only checks for text, not for a number, so "abc" passes here and fails later at
            ' Decimal.Parse in BuildXml_AddRq.
            If QuantityToBuild = "" Then
                result &= "To add a BuildAssembly, you need to enter a QuantityToBuild."
            End If

            Return result

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. BuildAssembly: " & gIDKEYUpdating, gMyName, False)
            NewError("BuildAssembly", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' A modify needs TxnID and EditSequence; the item reference and quantity are not required,
    ''' unlike an add.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim result As String = ""
            If TxnID = "" Then
                result &= "To update a BuildAssembly record, you have to provide a valid TxnID."
            End If

            If EditSequence = "" Then
                result &= "To update a BuildAssembly record, you have to provide a valid EditSequence."
            End If

            Return result

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. BuildAssembly: " & gIDKEYUpdating, gMyName, False)
            NewError("BuildAssembly", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends add elements to gXmlBuilder in a fixed order: item ref, site, site location, serial
    ''' or lot, date, ref number, memo, quantity, ExternalGUID. Returns "" on success; on an
    ''' exception the elements already written stay in the builder.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            ' A second name for the shared builder, not a new one, so everything written here
            ' lands in gXmlBuilder.
            Dim xmlB As XMLBLDR = gXmlBuilder
            If ItemInvAssemblyRef_ListID <> "" Or ItemInvAssemblyRef_FullName <> "" Then
                xmlB.OpenAggregateOnly("ItemInventoryAssemblyRef", "", "", "")
                If ItemInvAssemblyRef_ListID <> "" Then xmlB.CreateElement("ListID", ItemInvAssemblyRef_ListID)
                If ItemInvAssemblyRef_FullName <> "" Then xmlB.CreateElement("FullName", ItemInvAssemblyRef_FullName)
                xmlB.EndAggregate("ItemInventoryAssemblyRef")
            End If
            ' Site and site-location refs are written only when gQBVersion is above 9 and
            ' multi-location inventory is enabled; with gQBVersion 9, or with the preference off,
            ' these fields are dropped without any message.
            If gQBVersion > 9 Then
                If Preferences.IsMultiLocationInventoryEnabled Then
                    If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                        xmlB.OpenAggregateOnly("InventorySiteRef", "", "", "")
                        If InvSiteRef_ListID <> "" Then xmlB.CreateElement("ListID", InvSiteRef_ListID)
                        If InvSiteRef_FullName <> "" Then xmlB.CreateElement("FullName", InvSiteRef_FullName)
                        xmlB.EndAggregate("InventorySiteRef")
                    End If

                    If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                        xmlB.OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                        If InvSiteLocRef_ListID <> "" Then xmlB.CreateElement("ListID", InvSiteLocRef_ListID)
                        If InvSiteLocRef_FullName <> "" Then xmlB.CreateElement("FullName", InvSiteLocRef_FullName)
                        xmlB.EndAggregate("InventorySiteLocationRef")
                    End If
                End If
            End If

            ' SerialNumber takes precedence: when both are set only SerialNumber is written, and
            ' LotNumber is used only when SerialNumber is empty.
            If SerialNumber <> "" Then
                xmlB.CreateElement("SerialNumber", SerialNumber)
            ElseIf LotNumber <> "" Then
                xmlB.CreateElement("LotNumber", LotNumber)
            End If

            If TxnDate <> "" Then 
                ' QBFormatDate is called twice, once to test and once to write; a date it turns
                ' into "" is left out silently rather than reported.
                If xmlB.QBFormatDate(TxnDate) <> "" Then 
                    xmlB.CreateElement("TxnDate", xmlB.QBFormatDate(TxnDate))
                End If 
            End If
            If RefNumber <> "" Then xmlB.CreateElement("RefNumber", RefNumber)
            If Memo <> "" Then xmlB.CreateElement("Memo", Memo)
            ' Decimal.Parse uses the current culture and throws on non-numeric text, which the
            ' Catch turns into the returned message; e.g. "3" parses to 3 before
            ' QBFormatDecimalTotal formats it.
            If QuantityToBuild <> "" Then xmlB.CreateElement("QuantityToBuild", xmlB.QBFormatDecimalTotal(Decimal.Parse(QuantityToBuild)))

            If ExternalGUID <> "" Then xmlB.CreateElement("ExternalGUID", ExternalGUID)

            ' Clears only this local reference; gXmlBuilder keeps the elements just written.
            xmlB = Nothing
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. BuildAssembly: " & gIDKEYUpdating, gMyName, False)
            NewError("BuildAssembly", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes TxnID and EditSequence first, then the same optional elements as the add, except the
    ''' assembly item reference and ExternalGUID, which are never sent in a modify, so changes to
    ''' them on the row are not passed on.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            Dim xmlB As XMLBLDR = gXmlBuilder
            If TxnID <> "" Then xmlB.CreateElement("TxnID", TxnID)
            If EditSequence <> "" Then xmlB.CreateElement("EditSequence", EditSequence)
            ' Same version and multi-location gate as the add: with gQBVersion at 9 or below, site
            ' changes are silently skipped.
            If gQBVersion > 9 Then
                If Preferences.IsMultiLocationInventoryEnabled Then
                    If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                        xmlB.OpenAggregateOnly("InventorySiteRef", "", "", "")
                        If InvSiteRef_ListID <> "" Then xmlB.CreateElement("ListID", InvSiteRef_ListID)
                        If InvSiteRef_FullName <> "" Then xmlB.CreateElement("FullName", InvSiteRef_FullName)
                        xmlB.EndAggregate("InventorySiteRef")
                    End If

                    If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                        xmlB.OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                        If InvSiteLocRef_ListID <> "" Then xmlB.CreateElement("ListID", InvSiteLocRef_ListID)
                        If InvSiteLocRef_FullName <> "" Then xmlB.CreateElement("FullName", InvSiteLocRef_FullName)
                        xmlB.EndAggregate("InventorySiteLocationRef")
                    End If
                End If
            End If
            ' Same precedence as the add: SerialNumber hides LotNumber whenever both are filled.
            If SerialNumber <> "" Then
                xmlB.CreateElement("SerialNumber", SerialNumber)
            ElseIf LotNumber <> "" Then
                xmlB.CreateElement("LotNumber", LotNumber)
            End If

            If TxnDate <> "" Then
                If xmlB.QBFormatDate(TxnDate) <> "" Then
                    xmlB.CreateElement("TxnDate", xmlB.QBFormatDate(TxnDate))
                End If
            End If
            If RefNumber <> "" Then xmlB.CreateElement("RefNumber", RefNumber)
            If Memo <> "" Then xmlB.CreateElement("Memo", Memo)
            ' A non-numeric QuantityToBuild throws here after TxnID and the earlier elements have
            ' already been appended to the builder.
            If QuantityToBuild <> "" Then xmlB.CreateElement("QuantityToBuild", xmlB.QBFormatDecimalTotal(Decimal.Parse(QuantityToBuild)))
            xmlB = Nothing
            Return ""

        Catch ex As Exception
            ' The returned message is the caller's only sign that the modify XML in gXmlBuilder is
            ' incomplete.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. BuildAssembly: " & gIDKEYUpdating, gMyName, False)
            NewError("BuildAssembly", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

End Class
