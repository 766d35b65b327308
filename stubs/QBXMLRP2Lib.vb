' A plain stand-in for QuickBooks Desktop's request processor (the COM class QBXMLRP2Lib.RequestProcessor2),
' which can't be had here. It is no QuickBooks: a company file is an XML file (root QBCompanyFile) of stored
' ...Ret elements. BeginSession loads it (a missing file is an empty company; an empty path opens the file
' named by the environment variable QB_OPEN_COMPANY_FILE, the file open in QuickBooks' window), EndSession
' writes it back, and ProcessRequest answers qbXML requests from it generically: Add, Mod, Query, ListDel,
' TxnDel, DataExt, DataExtDef, and reports (a ReportRet with reportType="<...ReportType value>" stored in the
' file, else an empty report). Filters on data it doesn't compute let everything through.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace QBXMLRP2Lib

    Public Enum QBXMLRPConnectionType
        localQBD = 1
    End Enum

    Public Enum QBFileMode
        qbFileOpenDoNotCare = 2
    End Enum

    Public Class RequestProcessor2

        Private Const NoMatch As String = "A query request did not find a matching object in QuickBooks"
        Private Const TxnTypes As String = " ARRefundCreditCard Bill BillPaymentCheck BillPaymentCreditCard BuildAssembly Charge Check CreditCardCharge CreditCardCredit CreditMemo Deposit Estimate InventoryAdjustment Invoice ItemReceipt JournalEntry PurchaseOrder ReceivePayment SalesOrder SalesReceipt SalesTaxPaymentCheck TimeTracking Transfer TransferInventory VehicleMileage VendorCredit "

        ' One store for all instances (each Connect makes a new processor), locked because requests also come
        ' from background threads.
        Private Shared ReadOnly StoreLock As New Object
        Private Shared Company As XElement
        Private Shared CompanyFile As String = ""
        Private Shared ReadOnly Tickets As New List(Of String)
        Private Shared ReadOnly Iterators As New Dictionary(Of String, List(Of XElement))
        Private Connected As Boolean

        ''' <summary>
        ''' The arguments are ignored and only the Connected flag of this instance is set. The real
        ''' OpenConnection2 connects to QuickBooks Desktop and fails when no QuickBooks can be
        ''' reached.
        ''' </summary>
        Public Sub OpenConnection2(appID As String, appName As String, connType As QBXMLRPConnectionType)
            Connected = True
        End Sub

        Public Sub CloseConnection()
            Connected = False
        End Sub

        ''' <summary>
        ''' openMode is ignored in this stub. The real BeginSession opens the company file in the
        ''' requested mode and fails when QuickBooks cannot open it that way.
        ''' </summary>
        Public Function BeginSession(qbFile As String, openMode As QBFileMode) As String
            If Not Connected Then Throw New COMException("OpenConnection2 must be called before BeginSession.")
            If qbFile = "" Then qbFile = Environment.GetEnvironmentVariable("QB_OPEN_COMPANY_FILE")
            If String.IsNullOrEmpty(qbFile) Then Throw New COMException("No company file is open in QuickBooks.")
            SyncLock StoreLock
                If Tickets.Count > 0 AndAlso Not String.Equals(qbFile, CompanyFile, StringComparison.OrdinalIgnoreCase) Then
                    Throw New COMException("A QuickBooks company data file is already open and it is different from the one requested or there are multiple company files open.")
                End If
                If Tickets.Count = 0 Then
                    CompanyFile = qbFile
                    If File.Exists(qbFile) Then
                        Company = XElement.Load(qbFile)
                    Else
                        Company = New XElement("QBCompanyFile", New XElement("CompanyRet", New XElement("IsSampleCompany", "false"),
                                               New XElement("CompanyName", Path.GetFileNameWithoutExtension(qbFile.Replace("\"c, "/"c)))))
                    End If
                End If
                Dim ticket As String = "{" & Guid.NewGuid().ToString() & "}"
                Tickets.Add(ticket)
                Return ticket
            End SyncLock
        End Function

        Public Sub EndSession(ticket As String)
            SyncLock StoreLock
                CheckTicket(ticket)
                Tickets.Remove(ticket)
                Company.Save(CompanyFile)
                If Tickets.Count = 0 Then
                    Company = Nothing
                    Iterators.Clear()
                End If
            End SyncLock
        End Sub

        Public Function GetCurrentCompanyFileName(ticket As String) As String
            SyncLock StoreLock
                CheckTicket(ticket)
                Return CompanyFile
            End SyncLock
        End Function

        ''' <summary>The qbXML versions this "QuickBooks" supports, newest last.</summary>
        Default Public ReadOnly Property QBXMLVersionsForSession(ticket As String) As String()
            Get
                SyncLock StoreLock
                    CheckTicket(ticket)
                End SyncLock
                ' This is a fixed list, whatever the ticket. The real property returns the qbXML
                ' versions that the installed QuickBooks supports, so the answer differs between
                ' QuickBooks releases.
                Return {"11.0", "12.0", "13.0"}
            End Get
        End Property

        Public ReadOnly Property MajorVersion As Short
            Get
                Return 33
            End Get
        End Property

        ''' <summary>
        ''' Here only the presence of QBXMLMsgsRq is checked, plus the order of the Include elements
        ''' in a query. The qbxml version instruction and the rest of the schema go unchecked. The
        ''' real ProcessRequest validates the request against the qbXML specification and rejects it
        ''' with the parsing error.
        ''' </summary>
        Public Function ProcessRequest(ticket As String, inputRequest As String) As String
            SyncLock StoreLock
                CheckTicket(ticket)
                Dim msgs As XElement
                Try
                    msgs = XDocument.Parse(inputRequest).Root.Element("QBXMLMsgsRq")
                Catch ex As Xml.XmlException
                    msgs = Nothing
                End Try
                If msgs Is Nothing Then Throw New COMException("QuickBooks found an error when parsing the provided XML text stream.")
                Dim answers As New XElement("QBXMLMsgsRs")
                For Each rq In msgs.Elements()
                    Dim rs As XElement = Answer(rq)
                    answers.Add(rs)
                    If rs.Attribute("statusSeverity").Value = "Error" AndAlso CStr(msgs.Attribute("onError")) <> "continueOnError" Then Exit For
                Next
                Return "<?xml version=""1.0"" ?>" & vbCrLf & New XElement("QBXML", answers).ToString()
            End SyncLock
        End Function

        Private Sub CheckTicket(ticket As String)
            If Not Connected OrElse Not Tickets.Contains(ticket) Then Throw New COMException("The ticket parameter is invalid: no QuickBooks session is open with this ticket.")
        End Sub

        Private Shared Function Answer(rq As XElement) As XElement
            Dim name As String = rq.Name.LocalName
            If name = "ListDelRq" OrElse name = "TxnDelRq" Then Return Delete(rq, name.Substring(0, name.Length - 5))
            If name = "DataExtModRq" OrElse name = "DataExtDelRq" Then Return DataExt(rq)
            If name = "DataExtDefDelRq" Then Return DataExtDefDel(rq)
            If name.EndsWith("ReportQueryRq") Then Return Report(rq)
            If name.EndsWith("QueryRq") Then Return Query(rq, name.Substring(0, name.Length - 7))
            Dim table As String = name.Substring(0, Math.Max(0, name.Length - 5))
            If name.EndsWith("AddRq") AndAlso rq.Element(table & "Add") IsNot Nothing Then Return Add(rq.Element(table & "Add"), table, rq)
            If name.EndsWith("ModRq") AndAlso rq.Element(table & "Mod") IsNot Nothing Then Return Modify(rq.Element(table & "Mod"), table, rq)
            ' Any other request type gets an error status here, while real QuickBooks carries out
            ' many more kinds of request.
            Return Reply(rq, "3250", "The QuickBooks stand-in does not handle " & name & ".")
        End Function

        Private Shared Function Reply(rq As XElement, code As String, message As String, ParamArray content() As Object) As XElement
            Dim name As String = rq.Name.LocalName
            Return New XElement(name.Substring(0, name.Length - 2) & "Rs", rq.Attribute("requestID"),
                                New XAttribute("statusCode", code),
                                New XAttribute("statusSeverity", If(code = "0" OrElse code = "1", "Info", "Error")),
                                New XAttribute("statusMessage", message), content)
        End Function

        Private Shared Function Add(body As XElement, table As String, rq As XElement) As XElement
            Dim ret As New XElement(table & "Ret",
                                    New XElement(If(TxnTypes.Contains(" " & table & " "), "TxnID", If(table = "DataExtDef", "DataExtID", "ListID")), NewID()),
                                    New XElement("TimeCreated", Stamp()), New XElement("TimeModified", Stamp()),
                                    New XElement("EditSequence", NextEditSequence("")),
                                    body.Elements().Select(AddressOf AsRet))
            If ret.Element("Name") IsNot Nothing Then
                SetFullName(table, ret)
                If ret.Element("IsActive") Is Nothing Then ret.Add(New XElement("IsActive", "true"))
            End If
            ' The Add body is stored as sent, with no check of required fields, references or name
            ' uniqueness. Real QuickBooks rejects an Add whose name is already in use or whose
            ' references name no object.
            Company.Add(ret)
            Return Reply(rq, "0", "Status OK", New XElement(ret))
        End Function

        Private Shared Function Modify(m As XElement, table As String, rq As XElement) As XElement
            Dim key As String = If({"ListID", "TxnID", "DataExtName"}.FirstOrDefault(Function(k) m.Element(k) IsNot Nothing), "ListID")
            Dim ret As XElement = Company.Elements(table & "Ret").FirstOrDefault(Function(r) Field(r, key) = Field(m, key))
            If ret Is Nothing Then Return Reply(rq, "3120", "Object """ & Field(m, key) & """ specified in the request cannot be found.")
            ' A Mod without EditSequence is applied here. The real qbXML schema requires
            ' EditSequence in list and transaction Mod aggregates, so QuickBooks would reject such
            ' a request.
            If m.Element("EditSequence") IsNot Nothing AndAlso Field(m, "EditSequence") <> Field(ret, "EditSequence") Then
                Return Reply(rq, "3200", "The provided edit sequence """ & Field(m, "EditSequence") & """ is out-of-date.", New XElement(ret))
            End If
            Dim changes As New List(Of XElement)
            For Each c In m.Elements().Where(Function(e) e.Name.LocalName <> key AndAlso e.Name.LocalName <> "EditSequence")
                Dim n As String = c.Name.LocalName
                If n = "DataExtNewName" Then
                    ret.SetElementValue("DataExtName", c.Value)
                ElseIf n = "AssignToObject" Then
                    ret.Add(New XElement(c))
                ElseIf n = "RemoveFromObject" Then
                    ret.Elements("AssignToObject").Where(Function(e) e.Value = c.Value).Remove()
                ElseIf n.StartsWith("Clear") AndAlso n.EndsWith("Lines") Then
                    If c.Value = "true" Then ret.Elements(n.Substring(5, n.Length - 10) & "LineRet").Remove()
                Else
                    changes.Add(AsRet(c))
                End If
            Next
            ' Each element named in the Mod replaces all of that name; a line that carries the TxnLineID of a
            ' stored line updates it, lines the Mod leaves out are dropped.
            For Each g In changes.GroupBy(Function(e) e.Name)
                Dim old As List(Of XElement) = ret.Elements(g.Key).ToList()
                Dim kept As New List(Of XElement)
                For Each c In g
                    Dim line As XElement = old.FirstOrDefault(Function(o) Field(c, "TxnLineID") <> "" AndAlso Field(o, "TxnLineID") = Field(c, "TxnLineID"))
                    If line IsNot Nothing Then
                        For Each f In c.Elements()
                            line.Elements(f.Name).Remove()
                        Next
                        line.Add(c.Elements())
                    End If
                    kept.Add(If(line, c))
                Next
                old.AsEnumerable().Remove()
                ret.Add(kept)
            Next
            If ret.Element("Name") IsNot Nothing Then SetFullName(table, ret)
            ret.SetElementValue("TimeModified", Stamp())
            If ret.Element("EditSequence") IsNot Nothing Then ret.SetElementValue("EditSequence", NextEditSequence(Field(ret, "EditSequence")))
            Return Reply(rq, "0", "Status OK", New XElement(ret))
        End Function

        ''' <summary>A copy of an Add/Mod element as stored: aggregates ...Add/...Mod (and Contacts, AdditionalNotes) become ...Ret, new lines get a TxnLineID.</summary>
        Private Shared Function AsRet(e As XElement) As XElement
            Dim name As String = e.Name.LocalName
            If Not e.HasElements Then Return New XElement(e)
            If name.EndsWith("Add") OrElse name.EndsWith("Mod") Then name = name.Substring(0, name.Length - 3) & "Ret"
            If name = "Contacts" OrElse name = "AdditionalNotes" Then name &= "Ret"
            Dim r As New XElement(name, e.Attributes(), e.Elements().Select(AddressOf AsRet))
            If name.Contains("Line") AndAlso name.EndsWith("Ret") AndAlso (Field(r, "TxnLineID") = "" OrElse Field(r, "TxnLineID") = "-1") Then
                r.Elements("TxnLineID").Remove()
                r.AddFirst(New XElement("TxnLineID", NewID()))
            End If
            Return r
        End Function

        ''' <summary>FullName (and Sublevel) of a list record from its Name and ParentRef, and again for its sub-records.</summary>
        Private Shared Sub SetFullName(table As String, ret As XElement)
            Dim parentRef As XElement = ret.Element("ParentRef")
            Dim key As String = If(Field(parentRef, "ListID") <> "", "ListID", "FullName")
            Dim parent As XElement = Company.Elements(table & "Ret").FirstOrDefault(Function(r) Field(parentRef, key) <> "" AndAlso Field(r, key) = Field(parentRef, key))
            If parent IsNot Nothing Then
                parentRef.SetElementValue("ListID", Field(parent, "ListID"))
                parentRef.SetElementValue("FullName", Field(parent, "FullName"))
            End If
            Dim parentName As String = Field(parentRef, "FullName")
            Dim fullName As String = If(parentName = "", "", parentName & ":") & Field(ret, "Name")
            ret.SetElementValue("FullName", fullName)
            ret.SetElementValue("Sublevel", fullName.Count(Function(ch) ch = ":"c))
            For Each child In Company.Elements(table & "Ret").Where(Function(r) Field(ret, "ListID") <> "" AndAlso Field(r.Element("ParentRef"), "ListID") = Field(ret, "ListID")).ToList()
                SetFullName(table, child)
            Next
        End Sub

        Private Shared Function Query(rq As XElement, table As String) As XElement
            ' As in the qbXML schema, the Include elements and OwnerID follow every filter of a query.
            Dim isTail As Func(Of XElement, Boolean) = Function(e) e.Name.LocalName.StartsWith("Include") OrElse e.Name.LocalName = "OwnerID"
            If rq.Elements().SkipWhile(Function(e) Not isTail(e)).Any(Function(e) Not isTail(e)) Then Throw New COMException("QuickBooks found an error when parsing the provided XML text stream.")
            Dim iterator As String = CStr(rq.Attribute("iterator"))
            Dim found As List(Of XElement) = Nothing
            If iterator = "Continue" Then
                If Not Iterators.TryGetValue(CStr(rq.Attribute("iteratorID")), found) Then
                    Return Reply(rq, "3170", "The iteratorID """ & CStr(rq.Attribute("iteratorID")) & """ is not valid.")
                End If
            Else
                found = Company.Elements(table & "Ret").Where(Function(r) Matches(r, rq)).Select(Function(r) Shape(r, rq)).ToList()
            End If
            Dim max As Integer = If(rq.Element("MaxReturned") Is Nothing, Integer.MaxValue, CInt(rq.Element("MaxReturned").Value))
            Dim page As List(Of XElement) = found.Take(max).ToList()
            Dim content As New List(Of Object) From {New XAttribute("retCount", page.Count)}
            If iterator <> "" Then
                Dim id As String = If(iterator = "Continue", CStr(rq.Attribute("iteratorID")), "{" & Guid.NewGuid().ToString() & "}")
                Iterators(id) = found.Skip(max).ToList()
                content.Add(New XAttribute("iteratorRemainingCount", Iterators(id).Count))
                content.Add(New XAttribute("iteratorID", id))
            End If
            If CStr(rq.Attribute("metaData")) <> "MetaDataOnly" Then content.AddRange(page)
            Return Reply(rq, If(page.Count = 0, "1", "0"), If(page.Count = 0, NoMatch, "Status OK"), content.ToArray())
        End Function

        ''' <summary>True when the stored record passes the query's filters on the fields it holds.</summary>
        Private Shared Function Matches(r As XElement, rq As XElement) As Boolean
            For Each g In rq.Elements().GroupBy(Function(e) e.Name.LocalName)
                Select Case g.Key
                    Case "ListID", "FullName", "TxnID", "RefNumber", "ListDelType", "TxnDelType", "AccountType"
                        If Not g.Any(Function(e) String.Equals(e.Value, Field(r, g.Key), StringComparison.OrdinalIgnoreCase)) Then Return False
                    Case "RefNumberCaseSensitive"
                        If Not g.Any(Function(e) e.Value = Field(r, "RefNumber")) Then Return False
                    Case "NameFilter", "RefNumberFilter"
                        Dim value As String = Field(r, If(g.Key = "NameFilter", If(Field(r, "FullName") <> "", "FullName", "Name"), "RefNumber")).ToLower()
                        Dim part As String = g.First().Elements().Last().Value.ToLower()
                        Select Case Field(g.First(), "MatchCriterion")
                            Case "StartsWith" : If Not value.StartsWith(part) Then Return False
                            Case "EndsWith" : If Not value.EndsWith(part) Then Return False
                            Case Else : If Not value.Contains(part) Then Return False
                        End Select
                    Case "EntityFilter", "AccountFilter", "ClassFilter"
                        ' Any reference of the record (CustomerRef, ARAccountRef, ClassRef, ...) that the filter names.
                        If Not g.First().Elements().Any(Function(f) r.Elements().Any(Function(ref) ref.Name.LocalName.EndsWith("Ref") AndAlso RefMatches(ref, f))) Then Return False
                    Case "TransactionEntityFilter"
                        ' An EntityTypeFilter names a list (Customer, Vendor, ...) that the record's EntityRef must be in.
                        Dim types = g.First().Elements("EntityTypeFilter")
                        If types.Any() AndAlso Not types.Any(Function(t) Company.Elements(t.Value & "Ret").Any(Function(e) Field(e, "ListID") = Field(r.Element("EntityRef"), "ListID"))) Then Return False
                    Case "NameRangeFilter", "RefNumberRangeFilter"
                        Dim value As String = Field(r, If(g.Key = "NameRangeFilter", If(Field(r, "FullName") <> "", "FullName", "Name"), "RefNumber"))
                        For Each bound In g.First().Elements()
                            Dim c As Integer = String.Compare(value, bound.Value, StringComparison.OrdinalIgnoreCase)
                            If If(bound.Name.LocalName.StartsWith("From"), c < 0, c > 0) Then Return False
                        Next
                End Select
            Next
            ' A query by ID or name finds inactive records too; otherwise ActiveStatus (default ActiveOnly) applies.
            If rq.Element("ListID") Is Nothing AndAlso rq.Element("FullName") Is Nothing Then
                Dim status As String = If(rq.Element("ActiveStatus")?.Value, "ActiveOnly")
                Dim active As Boolean = Field(r, "IsActive") <> "false"
                If (status = "ActiveOnly" AndAlso Not active) OrElse (status = "InactiveOnly" AndAlso active) Then Return False
            End If
            ' Modified, transaction and deleted date ranges, bare or inside their ...DateRangeFilter.
            For Each d In rq.Descendants().Where(Function(e) e.Name.LocalName.EndsWith("Date") AndAlso (e.Name.LocalName.StartsWith("From") OrElse e.Name.LocalName.StartsWith("To")))
                Dim isFrom As Boolean = d.Name.LocalName.StartsWith("From")
                Dim kind As String = d.Name.LocalName.Substring(If(isFrom, 4, 2))
                Dim value As String = Field(r, If(kind = "ModifiedDate", "TimeModified", If(kind = "DeletedDate", "TimeDeleted", kind)))
                Dim at As Date
                If value = "" OrElse Not Date.TryParse(d.Value, at) Then Continue For
                If d.Value.Length <= 10 AndAlso Not isFrom Then at = at.AddDays(1).AddTicks(-1)
                If If(isFrom, Date.Parse(value) < at, Date.Parse(value) > at) Then Return False
            Next
            ' A DateMacro in a TxnDateRangeFilter or ModifiedDateRangeFilter stands for its days; a value qbXML doesn't know fails the request.
            For Each macro In rq.Descendants("DateMacro")
                Dim range As Date() = MacroRange(macro.Value)
                If range Is Nothing Then Throw New COMException("QuickBooks found an error when parsing the provided XML text stream.")
                Dim value As String = Field(r, If(macro.Parent.Name.LocalName.StartsWith("Modified"), "TimeModified", "TxnDate"))
                If value = "" Then Continue For
                Dim day As Date = Date.Parse(value).Date
                If day < range(0) OrElse day > range(1) Then Return False
            Next
            Return True
        End Function

        ''' <summary>The first and last day of a date macro (weeks start on Sunday; the fiscal year is the calendar year); Nothing for an unknown macro.</summary>
        Private Shared Function MacroRange(macro As String) As Date()
            Dim today As Date = Date.Today
            If macro = "All" Then Return {Date.MinValue, Date.MaxValue.Date}
            If macro = "Today" Then Return {today, today}
            If macro = "Yesterday" Then Return {today.AddDays(-1), today.AddDays(-1)}
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(macro, "^(Last|This|Next)(Week|FourWeeks|Month|CalendarQuarter|FiscalQuarter|CalendarYear|FiscalYear)(ToDate)?$")
            If Not m.Success Then Return Nothing
            Dim shift As Integer = Array.IndexOf({"Last", "This", "Next"}, m.Groups(1).Value) - 1
            Dim unit As String = m.Groups(2).Value
            Dim months As Integer = If(unit = "Month", 1, If(unit.EndsWith("Quarter"), 3, If(unit.EndsWith("Year"), 12, 0)))
            Dim thisStart As Date = If(months = 0, today.AddDays(-today.DayOfWeek), New Date(today.Year, If(months = 12, 1, (today.Month - 1) \ months * months + 1), 1))
            Dim first As Date = If(months = 0, thisStart.AddDays(7 * shift), thisStart.AddMonths(months * shift))
            Dim last As Date = If(months = 0, first.AddDays(If(unit = "Week", 7, 28) - 1), first.AddMonths(months).AddDays(-1))
            If m.Groups(3).Success Then last = first + (today - thisStart)
            Return {first, last}
        End Function

        ''' <summary>True when a reference matches a filter's ListID, FullName, or ...WithChildren (the list record or one under it).</summary>
        Private Shared Function RefMatches(ref As XElement, f As XElement) As Boolean
            If f.Name.LocalName.StartsWith("ListID") AndAlso Field(ref, "ListID") = f.Value Then Return True
            Dim name As String = f.Value
            If f.Name.LocalName = "ListIDWithChildren" Then name = Field(Company.Elements().FirstOrDefault(Function(e) Field(e, "ListID") = f.Value), "FullName")
            If name = "" OrElse f.Name.LocalName = "ListID" Then Return False
            Dim fullName As String = Field(ref, "FullName")
            Return String.Equals(fullName, name, StringComparison.OrdinalIgnoreCase) OrElse
                   (f.Name.LocalName.EndsWith("WithChildren") AndAlso fullName.StartsWith(name & ":", StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>A copy of a stored record as a query answers it (only the IncludeRetElement fields when asked).</summary>
        Private Shared Function Shape(r As XElement, rq As XElement) As XElement
            Dim only As List(Of String) = rq.Elements("IncludeRetElement").Select(Function(e) e.Value).ToList()
            Dim copy As New XElement(r)
            If only.Count > 0 Then copy.Elements().Where(Function(e) Not only.Contains(e.Name.LocalName)).Remove()
            Return copy
        End Function

        Private Shared Function Delete(rq As XElement, kind As String) As XElement
            Dim delType As String = Field(rq, kind & "DelType")
            Dim idName As String = If(kind = "List", "ListID", "TxnID")
            Dim ret As XElement = Company.Elements(delType & "Ret").FirstOrDefault(Function(r) Field(r, idName) = Field(rq, idName))
            If ret Is Nothing Then Return Reply(rq, "3120", "Object """ & Field(rq, idName) & """ specified in the request cannot be found.")
            ' The record is removed without checking whether other records refer to it. Real
            ' QuickBooks refuses to delete a list object that is still in use, such as a customer
            ' with transactions.
            ret.Remove()
            Dim gone As New XElement(kind & "DeletedRet", New XElement(kind & "DelType", delType), New XElement(idName, Field(ret, idName)),
                                     New XElement("TimeCreated", Field(ret, "TimeCreated")), New XElement("TimeDeleted", Stamp()))
            Dim label As String = If(kind = "List", "FullName", "RefNumber")
            If ret.Element(label) IsNot Nothing Then gone.Add(New XElement(ret.Element(label)))
            Company.Add(gone)
            Return Reply(rq, "0", "Status OK", gone.Elements().Where(Function(e) e.Name.LocalName <> "TimeCreated"))
        End Function

        ''' <summary>DataExtModRq sets a custom field on the list record, transaction or line it names; DataExtDelRq removes it.</summary>
        Private Shared Function DataExt(rq As XElement) As XElement
            Dim m As XElement = rq.Elements().First()
            Dim target As XElement
            If Field(m, "ListDataExtType") <> "" Then
                Dim ref As XElement = m.Element("ListObjRef")
                target = Company.Elements(Field(m, "ListDataExtType") & "Ret").FirstOrDefault(
                    Function(r) (Field(ref, "ListID") <> "" AndAlso Field(r, "ListID") = Field(ref, "ListID")) OrElse
                                (Field(ref, "FullName") <> "" AndAlso Field(r, "FullName") = Field(ref, "FullName")))
            Else
                target = Company.Elements(Field(m, "TxnDataExtType") & "Ret").FirstOrDefault(Function(r) Field(r, "TxnID") = Field(m, "TxnID"))
                If target IsNot Nothing AndAlso Field(m, "TxnLineID") <> "" Then
                    target = target.Descendants().FirstOrDefault(Function(l) l.Name.LocalName.EndsWith("Ret") AndAlso Field(l, "TxnLineID") = Field(m, "TxnLineID"))
                End If
            End If
            If target Is Nothing Then Return Reply(rq, "3120", "The object the custom field """ & Field(m, "DataExtName") & """ belongs to cannot be found.")
            target.Elements("DataExtRet").Where(Function(d) Field(d, "DataExtName") = Field(m, "DataExtName")).Remove()
            If rq.Name.LocalName = "DataExtDelRq" OrElse m.Element("DataExtValue") Is Nothing Then Return Reply(rq, "0", "Status OK")
            Dim def As XElement = Company.Elements("DataExtDefRet").FirstOrDefault(Function(d) Field(d, "DataExtName") = Field(m, "DataExtName"))
            Dim ext As New XElement("DataExtRet", New XElement("OwnerID", Field(m, "OwnerID")), New XElement(m.Element("DataExtName")),
                                    New XElement("DataExtType", If(def Is Nothing, "STR255TYPE", Field(def, "DataExtType"))), New XElement(m.Element("DataExtValue")))
            target.Add(ext)
            Return Reply(rq, "0", "Status OK", New XElement(ext))
        End Function

        Private Shared Function DataExtDefDel(rq As XElement) As XElement
            Dim def As XElement = Company.Elements("DataExtDefRet").FirstOrDefault(Function(d) Field(d, "DataExtName") = Field(rq, "DataExtName"))
            If def Is Nothing Then Return Reply(rq, "3120", "Object """ & Field(rq, "DataExtName") & """ specified in the request cannot be found.")
            def.Remove()
            Company.Descendants("DataExtRet").Where(Function(d) Field(d, "DataExtName") = Field(rq, "DataExtName")).Remove()
            Return Reply(rq, "0", "Status OK", New XElement("DataExtDefDelRet", rq.Elements()))
        End Function

        Private Shared Function Report(rq As XElement) As XElement
            Dim kind As String = rq.Elements().FirstOrDefault(Function(e) e.Name.LocalName.EndsWith("ReportType"))?.Value
            Dim ret As XElement = Company.Elements("ReportRet").FirstOrDefault(Function(r) CStr(r.Attribute("reportType")) = kind)
            If ret IsNot Nothing Then
                ret = New XElement(ret)
                ret.RemoveAttributes()
            Else
                ret = New XElement("ReportRet", New XElement("ReportTitle", kind), New XElement("NumRows", 0), New XElement("NumColumns", 0),
                                   New XElement("NumColTitleRows", 0), New XElement("ReportData"))
            End If
            Return Reply(rq, "0", "Status OK", ret)
        End Function

        Private Shared Function Field(e As XElement, name As String) As String
            Return If(e?.Element(name)?.Value, "")
        End Function

        Private Shared Function NewID() As String
            Dim n As Integer = CInt(If(CStr(Company.Attribute("lastID")), "0")) + 1
            Company.SetAttributeValue("lastID", n)
            Return Hex(n) & "-" & DateTimeOffset.Now.ToUnixTimeSeconds()
        End Function

        Private Shared Function NextEditSequence(old As String) As String
            Return CStr(Math.Max(DateTimeOffset.Now.ToUnixTimeSeconds(), CLng(Val(old)) + 1))
        End Function

        Private Shared Function Stamp() As String
            Return DateTimeOffset.Now.ToString("yyyy-MM-ddTHH:mm:sszzz", Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
