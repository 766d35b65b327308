' Holds one charge transaction as string fields, loads them from a database row, checks them, and
' writes them as XML elements into the shared gXmlBuilder for an add or a modify request.
' SetDataFromDB fills the fields and records TxnID in gIDKEYUpdating, so it has to run before the
' other methods when data comes from a row. The CheckBeforeSend and BuildXml functions then only
' read those fields. Every method catches its own exceptions and logs them through glog and
' NewError, and each function returns the exception message instead of throwing. An empty string
' means "not set" throughout, and the builders skip such fields.
Option Strict Off
Option Explicit On

Imports System.Xml

Imports Enumerations


Public Class Charge

    Public linkedTxnList As New List(Of LinkedTxn)

#Region "Validation"
    ''' <summary>
    ''' Returns "" when a customer is identified, otherwise the error text. Only one of ListID or
    ''' FullName is needed, so a row with an empty ListID but a FullName passes.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String

        Try

            Dim msg As String = ""

            If CustomerRef_ListID = "" And CustomerRef_FullName = "" Then msg &= "To add a Charge, you need to enter a Customer ListID or FullName."

            CheckBeforeSend_AddRq = msg

        Catch ex As Exception
            ' The exception text becomes the return value, so a caller that treats any non-empty
            ' result as a failed check also stops on an unexpected error.
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Charge: " & gIDKEYUpdating, gMyName, False)
            NewError("Charge", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            CheckBeforeSend_AddRq = ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Requires both TxnID and EditSequence and says nothing about any other field. Messages are
    ''' appended one directly after the other, so with both missing the result is the two sentences
    ''' joined together.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String

        Try


            Dim msg As String = ""

            If TxnID = "" Then msg &= "To update a Charge record, you have to provide a valid TxnID."
            If EditSequence = "" Then msg &= "To update a Charge record, you have to provide a valid EditSequence."


            CheckBeforeSend_ModRq = msg

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Charge: " & gIDKEYUpdating, gMyName, False)
            NewError("Charge", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)

            CheckBeforeSend_ModRq = ex.Message
        End Try

    End Function


#End Region

#Region "XML Methods"


    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    Public Rate As String = ""
    Public Amount As String = ""
    Public BalanceRemaining As String = ""
    Public Desc As String = ""
    Public ARAccountRef_ListID As String = ""
    Public ARAccountRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public BilledDate As String = ""
    Public DueDate As String = ""
    Public IsPaid As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row into the fields. dr is late-bound, so any object indexable by column name
    ''' that returns DBNull for missing values works here.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try

            ' Option Strict Off lets the Object cell be assigned to a String field without an
            ' explicit cast, and DBNull maps to "". If a column is absent from dr, the indexer
            ' throws and control jumps to the Catch. Fields read before that point keep their new
            ' values, and later fields keep their old ones.
            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' Set straight after TxnID so that any failure later in this method, or in the check
            ' and build methods, is logged against this transaction.
            gIDKEYUpdating = Me.TxnID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
            If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
            If IsDBNull(dr("ItemRef_ListID")) Then ItemRef_ListID = "" Else ItemRef_ListID = dr("ItemRef_ListID")
            If IsDBNull(dr("ItemRef_FullName")) Then ItemRef_FullName = "" Else ItemRef_FullName = dr("ItemRef_FullName")
            If IsDBNull(dr("InvSiteRef_ListID")) Then InvSiteRef_ListID = "" Else InvSiteRef_ListID = dr("InvSiteRef_ListID")
            If IsDBNull(dr("InvSiteRef_FullName")) Then InvSiteRef_FullName = "" Else InvSiteRef_FullName = dr("InvSiteRef_FullName")
            If IsDBNull(dr("InvSiteLocRef_ListID")) Then InvSiteLocRef_ListID = "" Else InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            If IsDBNull(dr("InvSiteLocRef_FullName")) Then InvSiteLocRef_FullName = "" Else InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            If IsDBNull(dr("Quantity")) Then Quantity = "" Else Quantity = dr("Quantity")
            If IsDBNull(dr("UnitOfMeasure")) Then UnitOfMeasure = "" Else UnitOfMeasure = dr("UnitOfMeasure")
            If IsDBNull(dr("OverrideUOMSetRef_ListID")) Then OverrideUOMSetRef_ListID = "" Else OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            If IsDBNull(dr("OverrideUOMSetRef_FullName")) Then OverrideUOMSetRef_FullName = "" Else OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            If IsDBNull(dr("Rate")) Then Rate = "" Else Rate = dr("Rate")
            If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
            If IsDBNull(dr("BalanceRemaining")) Then BalanceRemaining = "" Else BalanceRemaining = dr("BalanceRemaining")

            ' MySQL and Oracle rows name the column Description, while the other database types
            ' use Desc. Any DbType not listed here leaves Desc at its current value, which is ""
            ' on a new object.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case DatabaseType.Azure
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
            End Select

            If IsDBNull(dr("ARAccountRef_ListID")) Then ARAccountRef_ListID = "" Else ARAccountRef_ListID = dr("ARAccountRef_ListID")
            If IsDBNull(dr("ARAccountRef_FullName")) Then ARAccountRef_FullName = "" Else ARAccountRef_FullName = dr("ARAccountRef_FullName")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("BilledDate")) Then BilledDate = "" Else BilledDate = dr("BilledDate")
            If IsDBNull(dr("DueDate")) Then DueDate = "" Else DueDate = dr("DueDate")
            If IsDBNull(dr("IsPaid")) Then IsPaid = "" Else IsPaid = dr("IsPaid")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Stored in lower case, so any comparison of Operation elsewhere has to use lower-case
            ' text. A DBNull leaves it as "".
            If IsDBNull(dr("Operation")) Then Operation = "" Else Me.Operation = LCase(dr("Operation"))

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Charge: " & gIDKEYUpdating, gMyName, False)
            NewError("Charge", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Does not return XML. It appends child elements to the shared gXmlBuilder and returns "" on
    ''' success or the exception message on failure. TimeCreated, TimeModified, TxnNumber,
    ''' BalanceRemaining, IsPaid, UserData, Operation, OverrideUOMSetRef and linkedTxnList are never
    ''' written here.
    ''' </summary>
    Public Function BuildXml_AddRq() As String

        Try

            With gXmlBuilder

                ' The aggregate is opened only when at least one reference value exists, so no
                ' empty CustomerRef is emitted. When both values are set, both ListID and FullName
                ' go inside it. The same pattern is used for every Ref block below.
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If

                ' QBFormatDate runs once for the test and again for the value. A date it formats
                ' to "" is left out silently rather than raising an error.
                If TxnDate <> "" AndAlso .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))

                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)

                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If

                ' Site and site-location references are sent only when gQBVersion is above 9 and
                ' multi-location inventory is enabled. If either condition fails, these fields are
                ' dropped even when they hold values.
                If gQBVersion > 9 Then
                    If Preferences.IsMultiLocationInventoryEnabled Then
                        If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                            .OpenAggregateOnly("InventorySiteRef", "", "", "")
                            If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                            If InvSiteRef_FullName <> "" Then .CreateElement("FullName", InvSiteRef_FullName)
                            .EndAggregate("InventorySiteRef")
                        End If
                        If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                            .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                            If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                            If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                            .EndAggregate("InventorySiteLocationRef")
                        End If
                    End If
                End If

                ' Decimal.Parse uses the current culture and throws on text such as "abc". The
                ' Catch below then returns the message, but any elements already appended stay in
                ' gXmlBuilder. Quantity, Rate and Amount each go through a different formatter.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))

                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)

                If Rate <> "" Then .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))

                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))

                If Desc <> "" Then .CreateElement("Desc", Desc)

                If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("ARAccountRef", "", "", "")
                    If ARAccountRef_ListID <> "" Then .CreateElement("ListID", ARAccountRef_ListID)
                    If ARAccountRef_FullName <> "" Then .CreateElement("FullName", ARAccountRef_FullName)
                    .EndAggregate("ARAccountRef")
                End If

                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                If BilledDate <> "" AndAlso .QBFormatDate(BilledDate) <> "" Then .CreateElement("BilledDate", .QBFormatDate(BilledDate))

                If DueDate <> "" AndAlso .QBFormatDate(DueDate) <> "" Then .CreateElement("DueDate", .QBFormatDate(DueDate))

                ' ExternalGUID is sent only on add. BuildXml_ModRq never writes it.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)

            End With

            ' The empty string is the success signal shared with the CheckBeforeSend functions.
            BuildXml_AddRq = ""

        Catch ex As Exception
            ' Logged under the name BuildXmlAddRq, without the underscore, so log searches need
            ' that spelling.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Charge: " & gIDKEYUpdating, gMyName, False)
            NewError("Charge", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            BuildXml_AddRq = ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Writes the modify body into gXmlBuilder using the same skip-if-empty rules as the add
    ''' builder. It leads with TxnID and EditSequence, adds OverrideUOMSetRef, and omits
    ''' ExternalGUID. It returns "" on success or the exception message on failure.
    ''' </summary>
    Public Function BuildXml_ModRq() As String

        Try

            With gXmlBuilder

                ' An empty TxnID or EditSequence is simply skipped here. Only
                ' CheckBeforeSend_ModRq rejects a request missing them, so that check has to run
                ' first to catch the problem.
                If TxnID <> "" Then .CreateElement("TxnID", TxnID)

                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)

                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If

                If TxnDate <> "" AndAlso .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))

                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)

                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If

                ' Uses the same version and preference gate as the add builder, so the two methods
                ' send site references under identical conditions.
                If gQBVersion > 9 Then
                    If Preferences.IsMultiLocationInventoryEnabled Then
                        If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                            .OpenAggregateOnly("InventorySiteRef", "", "", "")
                            If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                            If InvSiteRef_FullName <> "" Then .CreateElement("FullName", InvSiteRef_FullName)
                            .EndAggregate("InventorySiteRef")
                        End If
                        If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                            .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                            If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                            If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                            .EndAggregate("InventorySiteLocationRef")
                        End If
                    End If
                End If

                ' Parsing failures here behave as in the add builder: the exception is caught and
                ' returned, and partial output remains in gXmlBuilder.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))

                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)

                ' OverrideUOMSetRef is written only on modify. The add builder never includes it,
                ' even when it is set.
                If OverrideUOMSetRef_ListID <> "" Or OverrideUOMSetRef_FullName <> "" Then
                    .OpenAggregateOnly("OverrideUOMSetRef", "", "", "")
                    If OverrideUOMSetRef_ListID <> "" Then .CreateElement("ListID", OverrideUOMSetRef_ListID)
                    If OverrideUOMSetRef_FullName <> "" Then .CreateElement("FullName", OverrideUOMSetRef_FullName)
                    .EndAggregate("OverrideUOMSetRef")
                End If

                If Rate <> "" Then .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))

                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))

                If Desc <> "" Then .CreateElement("Desc", Desc)

                If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("ARAccountRef", "", "", "")
                    If ARAccountRef_ListID <> "" Then .CreateElement("ListID", ARAccountRef_ListID)
                    If ARAccountRef_FullName <> "" Then .CreateElement("FullName", ARAccountRef_FullName)
                    .EndAggregate("ARAccountRef")
                End If

                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                ' BilledDate and DueDate follow the same rule as TxnDate: a value that
                ' QBFormatDate turns into "" is omitted.
                If BilledDate <> "" AndAlso .QBFormatDate(BilledDate) <> "" Then .CreateElement("BilledDate", .QBFormatDate(BilledDate))

                If DueDate <> "" AndAlso .QBFormatDate(DueDate) <> "" Then .CreateElement("DueDate", .QBFormatDate(DueDate))

            End With

            ' The success signal is "", matching the add builder.
            BuildXml_ModRq = ""

        Catch ex As Exception
            ' The log and NewError use the method's real name, BuildXml_ModRq, unlike the add
            ' builder's entries.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Charge: " & gIDKEYUpdating, gMyName, False)
            NewError("Charge", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            BuildXml_ModRq = ex.Message
        End Try

    End Function

#End Region

End Class
