Imports System.Xml

''' <summary>
''' Holds two lists. The first is a fixed catalogue of every report the tool offers, each with the
''' filters its type allows. The second is the user's chosen reports with their filter settings,
''' which Save and Load keep in ConfigReport.xml under appDataPath.
''' </summary>
Public Class Reports
    ''' <summary>
    ''' This is also the name of the element that holds the Report elements in the saved file. Save
    ''' writes it from this constant, while both Save and Load look it up as the fixed text
    ''' "Reports", so the value must stay "Reports".
    ''' </summary>
    Public Const ClassName As String = "Reports"

    Public Event StatusEvent(ByVal _Status As String)
    Public Event CancelEvent()
    ''' <summary>
    ''' The user's chosen reports. Load appends to it, Save writes all of it, and
    ''' GetReportToRunByDisplayName searches it.
    ''' </summary>
    Public reportListToRun As New List(Of Report)
    ''' <summary>
    ''' Built once by SetReportList on the first GetReportList call, and never cleared in this
    ''' class.
    ''' </summary>
    Private reportFixedList As New List(Of Report)

    ''' <summary>
    ''' Returns the catalogue list itself, not a copy. A caller that adds to or removes from it
    ''' changes what GetFixedReportByReportName sees. The list is built only on the first call.
    ''' </summary>
    Public Function GetReportList() As List(Of Report)
        ' The catalogue belongs to this instance. A second Reports object builds its own list on
        ' its own first GetReportList call, and changes made through one instance's list do not
        ' appear in another's.
        SetReportList()
        ' Assigning to the function name sets the result without leaving the method. Nothing
        ' follows it, so each call returns the same reportFixedList object.
        GetReportList = reportFixedList
    End Function

    ''' <summary>
    ''' Copies report settings from oldObj into an existing newObj. newObj must already be an
    ''' instance: only its properties are set, and the reference itself is never replaced.
    ''' ReportDisplayName and DatabaseTableName are not copied, so newObj keeps its own values for
    ''' them. If a step throws, the catch only logs it, and newObj keeps just the properties copied
    ''' before that point.
    ''' </summary>
    Public Sub Clone(ByRef newObj As Report, oldObj As Report)
        Try
            ' The title, subtitle, basis and the row, column and title-row counts are copied
            ' first. If oldObj is Nothing, this first read raises, and newObj is left wholly
            ' unchanged apart from the logged error.
            newObj.ReportTitle = oldObj.ReportTitle
            newObj.ReportSubtitle = oldObj.ReportSubtitle
            newObj.ReportBasisRs = oldObj.ReportBasisRs
            newObj.NumRows = oldObj.NumRows
            newObj.NumColumns = oldObj.NumColumns
            newObj.NumColTitleRows = oldObj.NumColTitleRows
            ' ReportGroup, ReportType and ReportName are copied together. The type on newObj and
            ' the Allows flags copied further down therefore both come from the same source
            ' report.
            newObj.ReportGroup = oldObj.ReportGroup
            newObj.ReportType = oldObj.ReportType
            ' ReportName is the value GetFixedReportByReportName matches on. After the copy,
            ' newObj looks up the same catalogue entry as oldObj.
            newObj.ReportName = oldObj.ReportName
            ' A new ReportFilter is built, so newObj does not end up holding oldObj's filter
            ' object. The list properties are assigned as they stand; this method makes no element
            ' copy of them. oldObj.ReportFilters must be set, or the first read below raises and
            ' no filter is assigned to newObj.
            Dim reportFilters As New ReportFilter()
            ' For example, if oldObj.ReportFilters is Nothing, this read raises. By then,
            ' everything from ReportTitle through ReportName has been copied. newObj.ReportFilters
            ' keeps whatever it held before, and none of the Allows flags further down are copied,
            ' so newObj keeps its own flag values.
            reportFilters.FromReportDate = oldObj.ReportFilters.FromReportDate
            reportFilters.ToReportDate = oldObj.ReportFilters.ToReportDate
            reportFilters.ReportDateMacro = oldObj.ReportFilters.ReportDateMacro
            reportFilters.AccountTypeFilter = oldObj.ReportFilters.AccountTypeFilter
            reportFilters.AccountListIDList = oldObj.ReportFilters.AccountListIDList
            reportFilters.AccountFullNameList = oldObj.ReportFilters.AccountFullNameList
            reportFilters.AccountListIDWithChildren = oldObj.ReportFilters.AccountListIDWithChildren
            reportFilters.AccountFullNameWithChildren = oldObj.ReportFilters.AccountFullNameWithChildren
            reportFilters.EntityTypeFilter = oldObj.ReportFilters.EntityTypeFilter
            reportFilters.EntityListIDList = oldObj.ReportFilters.EntityListIDList
            reportFilters.EntityFullNameList = oldObj.ReportFilters.EntityFullNameList
            reportFilters.EntityListIDWithChildren = oldObj.ReportFilters.EntityListIDWithChildren
            reportFilters.EntityFullNameWithChildren = oldObj.ReportFilters.EntityFullNameWithChildren
            reportFilters.ItemTypeFilter = oldObj.ReportFilters.ItemTypeFilter
            reportFilters.ItemListIDList = oldObj.ReportFilters.ItemListIDList
            reportFilters.ItemFullNameList = oldObj.ReportFilters.ItemFullNameList
            reportFilters.ItemListIDWithChildren = oldObj.ReportFilters.ItemListIDWithChildren
            reportFilters.ItemFullNameWithChildren = oldObj.ReportFilters.ItemFullNameWithChildren
            reportFilters.ClassListIDList = oldObj.ReportFilters.ClassListIDList
            reportFilters.ClassFullNameList = oldObj.ReportFilters.ClassFullNameList
            reportFilters.ClassListIDWithChildren = oldObj.ReportFilters.ClassListIDWithChildren
            reportFilters.ClassFullNameWithChildren = oldObj.ReportFilters.ClassFullNameWithChildren
            reportFilters.TxnTypeFilterList = oldObj.ReportFilters.TxnTypeFilterList
            reportFilters.FromReportModifiedDate = oldObj.ReportFilters.FromReportModifiedDate
            reportFilters.ToReportModifiedDate = oldObj.ReportFilters.ToReportModifiedDate
            reportFilters.ReportModifiedDateRangeMacro = oldObj.ReportFilters.ReportModifiedDateRangeMacro
            reportFilters.FiscalYear = oldObj.ReportFilters.FiscalYear
            reportFilters.BudgetCriterion = oldObj.ReportFilters.BudgetCriterion
            reportFilters.SummarizeBudgetColumnsBy = oldObj.ReportFilters.SummarizeBudgetColumnsBy
            reportFilters.SummarizeBudgetRowsBy = oldObj.ReportFilters.SummarizeBudgetRowsBy
            reportFilters.ReportDetailLevelFilter = oldObj.ReportFilters.ReportDetailLevelFilter
            reportFilters.ReportPostingStatusFilter = oldObj.ReportFilters.ReportPostingStatusFilter
            reportFilters.IncludeColumn = oldObj.ReportFilters.IncludeColumn
            reportFilters.IncludeAccounts = oldObj.ReportFilters.IncludeAccounts
            reportFilters.IncludeSubcolumns = oldObj.ReportFilters.IncludeSubcolumns
            reportFilters.ReportAsOf = oldObj.ReportFilters.ReportAsOf
            reportFilters.SummarizeRowsBy = oldObj.ReportFilters.SummarizeRowsBy
            reportFilters.SummarizeColumnsBy = oldObj.ReportFilters.SummarizeColumnsBy
            reportFilters.ReturnRows = oldObj.ReportFilters.ReturnRows
            reportFilters.ReturnColumns = oldObj.ReportFilters.ReturnColumns
            reportFilters.ReportBasis = oldObj.ReportFilters.ReportBasis
            reportFilters.ReportCalendar = oldObj.ReportFilters.ReportCalendar
            ' The new filter is assigned only after every field has been read. A failure inside
            ' the filter block therefore leaves newObj.ReportFilters untouched rather than half
            ' replaced.
            newObj.ReportFilters = reportFilters

            ' The Allows flags are copied from oldObj rather than recomputed through
            ' SetAllowFilterbyReportType. A copy of a report that Load restored keeps the flags
            ' saved with it, even when they differ from what its ReportType's Case would set.
            newObj.AllowsReportAccountFilter = oldObj.AllowsReportAccountFilter
            newObj.AllowsReportEntityFilter = oldObj.AllowsReportEntityFilter
            newObj.AllowsReportItemFilter = oldObj.AllowsReportItemFilter
            newObj.AllowsReportClassFilter = oldObj.AllowsReportClassFilter
            newObj.AllowsReportTxnTypeFilter = oldObj.AllowsReportTxnTypeFilter
            newObj.AllowsReportDetailLevelFilter = oldObj.AllowsReportDetailLevelFilter
            newObj.AllowsReportPostingStatusFilter = oldObj.AllowsReportPostingStatusFilter
            newObj.AllowsIncludeColumn = oldObj.AllowsIncludeColumn
            newObj.AllowsIncludeAccounts = oldObj.AllowsIncludeAccounts
            newObj.AllowsIncludeSubcolumns = oldObj.AllowsIncludeSubcolumns
            newObj.AllowsReportAsOf = oldObj.AllowsReportAsOf
            newObj.AllowsBudgetCriterion = oldObj.AllowsBudgetCriterion
            newObj.AllowsSummarizeBudgetColumnsBy = oldObj.AllowsSummarizeBudgetColumnsBy
            newObj.AllowsSummarizeBudgetRowsBy = oldObj.AllowsSummarizeBudgetRowsBy

            ' This second group covers the row and column summaries, basis, calendar, and return
            ' rows and columns. Together with the group above, all twenty flags that
            ' SetAllowFilterbyReportType assigns are copied.
            newObj.AllowsSummarizeRowsBy = oldObj.AllowsSummarizeRowsBy
            newObj.AllowsSummarizeColumnsBy = oldObj.AllowsSummarizeColumnsBy
            newObj.AllowsReportBasis = oldObj.AllowsReportBasis
            newObj.AllowsReportCalendar = oldObj.AllowsReportCalendar
            newObj.AllowsReturnRows = oldObj.AllowsReturnRows
            newObj.AllowsReturnColumns = oldObj.AllowsReturnColumns
        Catch ex As Exception
            ' The error is only written to the log. Unlike the two lookup methods, Clone does not
            ' call NewError, and the caller gets no sign that newObj was only partly filled.
            glog.LogEntry(gError, "CloneReport: " & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first report in reportListToRun whose display name matches, so later entries
    ''' with the same name are never returned. On no match, or on an error, it returns a new empty
    ''' Report rather than Nothing.
    ''' </summary>
    Public Function GetReportToRunByDisplayName(ByVal _reportDisplayName As String) As Report
        Try
            ' The = comparison on strings follows the project's Option Compare setting. Under the
            ' default binary comparison, "Sales" and "sales" are different names, and leading or
            ' trailing spaces also prevent a match.
            For Each rep In reportListToRun
                If rep.ReportDisplayName = _reportDisplayName Then
                    Return rep
                End If
            Next
            ' The empty Report returned on a miss is not added to reportListToRun. Settings a
            ' caller puts on it are therefore not written by Save unless the caller adds it to the
            ' list.
            Return New Report()
        Catch ex As Exception
            glog.LogEntry(gError, "Error setting Report Names. Reports class. " & ex.Message, gMyName, False)
            ' The failure is both logged and passed to NewError, yet the caller still receives an
            ' ordinary Report. The return value alone cannot tell an exception apart from a
            ' display name that is not in the list.
            NewError(ClassName, "GetReportByReportName", ex.Message, "", Nothing)
            Return New Report()
        End Try
    End Function

    ''' <summary>
    ''' Searches only reportFixedList, which is filled by GetReportList. Before that has been called
    ''' on this instance, every lookup falls through to an empty Report. A name not in the catalogue
    ''' also returns a new empty Report rather than Nothing, so a miss cannot be detected by testing
    ''' for Nothing.
    ''' </summary>
    Public Function GetFixedReportByReportName(ByVal _enumReportName As Enumerations.qbReportName) As Report
        Try
            ' The search walks the catalogue in the order SetReportList built it, and the first
            ' entry with a matching name wins. Its cost grows with the length of the catalogue.
            For Each rep In reportFixedList
                If rep.ReportName = _enumReportName Then
                    Return rep
                End If
            Next
            ' For example, calling this with RPT_TRIAL_BALANCE on a fresh instance before
            ' GetReportList returns a new Report whose Allows flags are the Report defaults. The
            ' catalogue entry for that name, once built, would have the GENERAL_SUMMARY flags
            ' instead, such as AllowsReportCalendar True.
            Return New Report()
        Catch ex As Exception
            glog.LogEntry(gError, "Error setting Report Names. Reports class. " & ex.Message, gMyName, False)
            ' As in the display-name lookup, the error path returns an empty Report. The caller
            ' sees the same result for an exception as for a name that is not listed.
            NewError(ClassName, "GetReportByReportName", ex.Message, "", Nothing)
            Return New Report()
        End Try
    End Function
    ''' <summary>
    ''' Save builds the file in two passes. An XmlWriter first lays down the empty root and Reports
    ''' element in memory. That is then loaded into an XmlDocument, one Report element is appended under
    ''' Reports for each entry in reportListToRun, and the document is saved to the path.
    ''' With an empty reportListToRun the file ends up with an empty Reports element, which Load
    ''' reads back as no reports.
    ''' </summary>
    Public Sub Save()
        ' Every step up to the final write is inside this one Try. The file is replaced only when
        ' every report in reportListToRun has been turned into elements without an exception.
        Try
            ' This must stay the same as the path in Load.
            Dim _xmlFileName As String = appDataPath & "\IxlaTra\IxlaTraDesktop\ConfigReport.xml"
            ' _xmlDoc starts empty and gets its content only from the skeleton stream further
            ' down. The CreateElement calls in the loop make elements owned by this document,
            ' which is what lets them be appended into it.
            Dim _xmlDoc As New XmlDocument
            Dim _xSettings As New XmlWriterSettings()
            ' Indent shapes only the skeleton bytes in memory. The file on disk is written later
            ' by XmlDocument.Save, not by this writer.
            _xSettings.Indent = True
            ' The skeleton is written to memory, so the file on disk is left as it was until the
            ' final _xmlDoc.Save. The folder under appDataPath must already exist, or that call
            ' throws and nothing is written.
            Dim _skeleton As New IO.MemoryStream()
            ' Over a stream, XmlWriter.Create writes UTF-8 by default, and WriteStartDocument adds
            ' the XML declaration. The skeleton is thus a complete document with an empty Reports
            ' element before any report is added.
            Dim _xwriter As XmlWriter = XmlWriter.Create(_skeleton, _xSettings)

            ' Begin document
            _xwriter.WriteStartDocument()
            ' Start the root element
            _xwriter.WriteStartElement("ConfigReport")
            ' the 'Reports' element
            _xwriter.WriteStartElement(ClassName)
            ' end the Reports element
            _xwriter.WriteEndElement()

            ' end the root element
            _xwriter.WriteEndElement()
            ' End document
            _xwriter.WriteEndDocument()

            ' Close the XmlTextWriter
            _xwriter.Close()

            ' The writer buffers its output, and only Close pushes it into _skeleton, so the
            ' length is tested after Close. CloseOutput is left at its default of False, so Close
            ' leaves the MemoryStream open for the reads that follow. With CloseOutput set to
            ' True, reading Length would raise on the closed stream.
            If _skeleton.Length > 0 Then
                ' Writing left the position at the end of the stream. Without this rewind, Load
                ' would start reading at the end and raise for a missing root element.
                _skeleton.Position = 0
                ' Parsing the skeleton gives _xmlDoc a DocumentElement named ConfigReport with one
                ' empty child named from ClassName. The Report elements are added under that
                ' child.
                _xmlDoc.Load(_skeleton)

                ' This path depends on the skeleton written above. The root is named
                ' "ConfigReport" and its child takes the value of ClassName, so ClassName must
                ' stay "Reports"; otherwise _root comes back Nothing and the first AppendChild in
                ' the loop raises. Load reads the same fixed path, so a rename has to be made on
                ' both sides together.
                Dim _root As XmlNode = _xmlDoc.DocumentElement.SelectSingleNode("/ConfigReport/Reports")

                ' Each report becomes one Report element. The ReportDisplayName written here is
                ' what Load requires in order to keep the entry.
                For Each rep In reportListToRun
                    ' Each entry gets its own Report element, and it is attached under _root only
                    ' at the end of its iteration. If a step in between raises, the half-built
                    ' element is never attached, and the catch also skips the file write.
                    Dim xmlNode As XmlElement = _xmlDoc.CreateElement("Report")

                    ' The element names created here are the exact names Load passes to
                    ' SelectSingleNode. Renaming one on only one side does not raise. Load just
                    ' finds no element and keeps the default for that value.
                    Dim xmlReportGroup As XmlElement = _xmlDoc.CreateElement("ReportGroup")
                    ' Every value is written through VB's implicit conversion to String, and Load
                    ' reads it back through the reverse conversion. If the type of any of these
                    ' properties changes, that round trip must still work, or Load raises on the
                    ' next start.
                    xmlReportGroup.InnerText = rep.ReportGroup
                    Dim xmlReportType As XmlElement = _xmlDoc.CreateElement("ReportType")
                    xmlReportType.InnerText = rep.ReportType
                    Dim xmlReportName As XmlElement = _xmlDoc.CreateElement("ReportName")
                    ' ReportName is saved beside ReportType and ReportGroup. A restored report can
                    ' therefore be passed to GetFixedReportByReportName to find its catalogue
                    ' entry.
                    xmlReportName.InnerText = rep.ReportName
                    Dim xmlReportDisplayName As XmlElement = _xmlDoc.CreateElement("ReportDisplayName")
                    ' Load checks only that this element exists, not what text it holds. A report
                    ' saved with a blank display name is still restored.
                    xmlReportDisplayName.InnerText = rep.ReportDisplayName
                    Dim xmlDatabaseTableName As XmlElement = _xmlDoc.CreateElement("DatabaseTableName")
                    ' DatabaseTableName is set neither by AddReport nor by Clone. It reaches the
                    ' file only when a caller has set it on the report in reportListToRun.
                    xmlDatabaseTableName.InnerText = rep.DatabaseTableName

                    ' The Allows flags are stored with each report, so Load restores them as saved
                    ' without consulting the type table in SetAllowFilterbyReportType.
                    Dim xmlAllowsReportAccountFilter As XmlElement = _xmlDoc.CreateElement("AllowsReportAccountFilter")
                    ' SetAllowFilterbyReportType assigns these flags True and False. VB writes
                    ' such a value as the text True or False, and the assignment in Load converts
                    ' that text back.
                    xmlAllowsReportAccountFilter.InnerText = rep.AllowsReportAccountFilter
                    Dim xmlAllowsReportEntityFilter As XmlElement = _xmlDoc.CreateElement("AllowsReportEntityFilter")
                    xmlAllowsReportEntityFilter.InnerText = rep.AllowsReportEntityFilter
                    Dim xmlAllowsReportItemFilter As XmlElement = _xmlDoc.CreateElement("AllowsReportItemFilter")
                    xmlAllowsReportItemFilter.InnerText = rep.AllowsReportItemFilter
                    Dim xmlAllowsReportClassFilter As XmlElement = _xmlDoc.CreateElement("AllowsReportClassFilter")
                    xmlAllowsReportClassFilter.InnerText = rep.AllowsReportClassFilter
                    Dim xmlAllowsReportTxnTypeFilter As XmlElement = _xmlDoc.CreateElement("AllowsReportTxnTypeFilter")
                    xmlAllowsReportTxnTypeFilter.InnerText = rep.AllowsReportTxnTypeFilter
                    Dim xmlAllowsReportDetailLevelFilter As XmlElement = _xmlDoc.CreateElement("AllowsReportDetailLevelFilter")
                    xmlAllowsReportDetailLevelFilter.InnerText = rep.AllowsReportDetailLevelFilter
                    Dim xmlAllowsReportPostingStatusFilter As XmlElement = _xmlDoc.CreateElement("AllowsReportPostingStatusFilter")
                    xmlAllowsReportPostingStatusFilter.InnerText = rep.AllowsReportPostingStatusFilter
                    Dim xmlAllowsIncludeColumn As XmlElement = _xmlDoc.CreateElement("AllowsIncludeColumn")
                    xmlAllowsIncludeColumn.InnerText = rep.AllowsIncludeColumn
                    Dim xmlAllowsIncludeAccounts As XmlElement = _xmlDoc.CreateElement("AllowsIncludeAccounts")
                    xmlAllowsIncludeAccounts.InnerText = rep.AllowsIncludeAccounts
                    Dim xmlAllowsIncludeSubcolumns As XmlElement = _xmlDoc.CreateElement("AllowsIncludeSubcolumns")
                    xmlAllowsIncludeSubcolumns.InnerText = rep.AllowsIncludeSubcolumns
                    Dim xmlAllowsReportAsOf As XmlElement = _xmlDoc.CreateElement("AllowsReportAsOf")
                    xmlAllowsReportAsOf.InnerText = rep.AllowsReportAsOf
                    Dim xmlAllowsBudgetCriterion As XmlElement = _xmlDoc.CreateElement("AllowsBudgetCriterion")
                    xmlAllowsBudgetCriterion.InnerText = rep.AllowsBudgetCriterion
                    Dim xmlAllowsSummarizeBudgetColumnsBy As XmlElement = _xmlDoc.CreateElement("AllowsSummarizeBudgetColumnsBy")
                    xmlAllowsSummarizeBudgetColumnsBy.InnerText = rep.AllowsSummarizeBudgetColumnsBy
                    Dim xmlAllowsSummarizeBudgetRowsBy As XmlElement = _xmlDoc.CreateElement("AllowsSummarizeBudgetRowsBy")
                    xmlAllowsSummarizeBudgetRowsBy.InnerText = rep.AllowsSummarizeBudgetRowsBy
                    Dim xmlAllowsSummarizeRowsBy As XmlElement = _xmlDoc.CreateElement("AllowsSummarizeRowsBy")
                    xmlAllowsSummarizeRowsBy.InnerText = rep.AllowsSummarizeRowsBy
                    Dim xmlAllowsSummarizeColumnsBy As XmlElement = _xmlDoc.CreateElement("AllowsSummarizeColumnsBy")
                    xmlAllowsSummarizeColumnsBy.InnerText = rep.AllowsSummarizeColumnsBy
                    Dim xmlAllowsReportBasis As XmlElement = _xmlDoc.CreateElement("AllowsReportBasis")
                    xmlAllowsReportBasis.InnerText = rep.AllowsReportBasis
                    Dim xmlAllowsReportCalendar As XmlElement = _xmlDoc.CreateElement("AllowsReportCalendar")
                    xmlAllowsReportCalendar.InnerText = rep.AllowsReportCalendar
                    Dim xmlAllowsReturnRows As XmlElement = _xmlDoc.CreateElement("AllowsReturnRows")
                    xmlAllowsReturnRows.InnerText = rep.AllowsReturnRows
                    Dim xmlAllowsReturnColumns As XmlElement = _xmlDoc.CreateElement("AllowsReturnColumns")
                    xmlAllowsReturnColumns.InnerText = rep.AllowsReturnColumns

                    ' Save expects each report in reportListToRun to carry a ReportFilters object
                    ' whose list properties are set, because their Count is read below. If one is
                    ' missing, the loop raises, the catch only logs it, and the file on disk is
                    ' left as it was.
                    Dim reportFilters As New ReportFilter()
                    ' From here on, reportFilters names rep.ReportFilters itself. Every read that
                    ' follows takes the value last set on that report's filter.
                    reportFilters = rep.ReportFilters

                    Dim xmlFromReportDate As XmlElement = _xmlDoc.CreateElement("FromReportDate")
                    xmlFromReportDate.InnerText = reportFilters.FromReportDate
                    Dim xmlToReportDate As XmlElement = _xmlDoc.CreateElement("ToReportDate")
                    xmlToReportDate.InnerText = reportFilters.ToReportDate
                    Dim xmlReportDateMacro As XmlElement = _xmlDoc.CreateElement("ReportDateMacro")
                    xmlReportDateMacro.InnerText = reportFilters.ReportDateMacro
                    Dim xmlAccountTypeFilter As XmlElement = _xmlDoc.CreateElement("AccountTypeFilter")
                    ' The three type filters are single values, so each is written on every save,
                    ' even when the matching Allows flag is False. The flags describe the report
                    ' but do not decide which settings are saved.
                    xmlAccountTypeFilter.InnerText = reportFilters.AccountTypeFilter

                    Dim xmlAccountListIDList As XmlElement
                    ' Entries are joined with a ";" after each one, so {"A","B"} is written as
                    ' "A;B;". Load splits on ";" and drops empty pieces, so the trailing separator
                    ' adds nothing. An empty list writes no element at all, and Load then keeps
                    ' the ReportFilter default for that property. The other list filters below
                    ' follow the same rule.
                    If reportFilters.AccountListIDList.Count > 0 Then
                        ' The accumulator starts empty for each list, so entries from one list
                        ' never run into the next. For example, a one-entry list {"X"} is written
                        ' as "X;", which Load splits into "X" and an empty piece and restores as
                        ' {"X"}.
                        Dim _strAcc As String = ""
                        For Each _account_name In reportFilters.AccountListIDList
                            _strAcc &= _account_name & ";"
                        Next
                        xmlAccountListIDList = _xmlDoc.CreateElement("AccountListIDList")
                        xmlAccountListIDList.InnerText = _strAcc
                    End If

                    Dim xmlAccountFullNameList As XmlElement
                    ' The full-name list is stored separately from the ListID list. A report can
                    ' carry both, and Load restores each into its own property.
                    If reportFilters.AccountFullNameList.Count > 0 Then
                        Dim _strAcc As String = ""
                        For Each _account_name In reportFilters.AccountFullNameList
                            _strAcc &= _account_name & ";"
                        Next
                        xmlAccountFullNameList = _xmlDoc.CreateElement("AccountFullNameList")
                        xmlAccountFullNameList.InnerText = _strAcc
                    End If

                    ' The WithChildren settings are single values rather than lists. Their
                    ' elements are therefore created on every save, with no Count test in front of
                    ' them.
                    Dim xmlAccountListIDWithChildren As XmlElement = _xmlDoc.CreateElement("AccountListIDWithChildren")
                    xmlAccountListIDWithChildren.InnerText = reportFilters.AccountListIDWithChildren

                    Dim xmlAccountFullNameWithChildren As XmlElement = _xmlDoc.CreateElement("AccountFullNameWithChildren")
                    xmlAccountFullNameWithChildren.InnerText = reportFilters.AccountFullNameWithChildren

                    Dim xmlEntityTypeFilter As XmlElement = _xmlDoc.CreateElement("EntityTypeFilter")
                    xmlEntityTypeFilter.InnerText = reportFilters.EntityTypeFilter

                    Dim xmlEntityListIDList As XmlElement
                    If reportFilters.EntityListIDList.Count > 0 Then
                        Dim _strEnt As String = ""
                        For Each _entity_name In reportFilters.EntityListIDList
                            _strEnt &= _entity_name & ";"
                        Next
                        xmlEntityListIDList = _xmlDoc.CreateElement("EntityListIDList")
                        xmlEntityListIDList.InnerText = _strEnt
                    End If

                    Dim xmlEntityFullNameList As XmlElement
                    If reportFilters.EntityFullNameList.Count > 0 Then
                        Dim _strEnt As String = ""
                        For Each _entity_name In reportFilters.EntityFullNameList
                            _strEnt &= _entity_name & ";"
                        Next
                        xmlEntityFullNameList = _xmlDoc.CreateElement("EntityFullNameList")
                        xmlEntityFullNameList.InnerText = _strEnt
                    End If

                    Dim xmlEntityListIDWithChildren As XmlElement = _xmlDoc.CreateElement("EntityListIDWithChildren")
                    xmlEntityListIDWithChildren.InnerText = reportFilters.EntityListIDWithChildren

                    Dim xmlEntityFullNameWithChildren As XmlElement = _xmlDoc.CreateElement("EntityFullNameWithChildren")
                    xmlEntityFullNameWithChildren.InnerText = reportFilters.EntityFullNameWithChildren

                    Dim xmlItemTypeFilter As XmlElement = _xmlDoc.CreateElement("ItemTypeFilter")
                    xmlItemTypeFilter.InnerText = reportFilters.ItemTypeFilter

                    Dim xmlItemListIDList As XmlElement
                    If reportFilters.ItemListIDList.Count > 0 Then
                        Dim _strItem As String = ""
                        For Each _item_Name In reportFilters.ItemListIDList
                            _strItem &= _item_Name & ";"
                        Next
                        xmlItemListIDList = _xmlDoc.CreateElement("ItemListIDList")
                        xmlItemListIDList.InnerText = _strItem
                    End If

                    Dim xmlItemFullNameList As XmlElement
                    If reportFilters.ItemFullNameList.Count > 0 Then
                        Dim _strItem As String = ""
                        For Each _item_Name In reportFilters.ItemFullNameList
                            _strItem &= _item_Name & ";"
                        Next
                        xmlItemFullNameList = _xmlDoc.CreateElement("ItemFullNameList")
                        xmlItemFullNameList.InnerText = _strItem
                    End If

                    Dim xmlItemListIDWithChildren As XmlElement = _xmlDoc.CreateElement("ItemListIDWithChildren")
                    xmlItemListIDWithChildren.InnerText = reportFilters.ItemListIDWithChildren

                    Dim xmlItemFullNameWithChildren As XmlElement = _xmlDoc.CreateElement("ItemFullNameWithChildren")
                    xmlItemFullNameWithChildren.InnerText = reportFilters.ItemFullNameWithChildren

                    Dim xmlClassListIDList As XmlElement
                    If reportFilters.ClassListIDList.Count > 0 Then
                        Dim _strClass As String = ""
                        For Each _Class_Name In reportFilters.ClassListIDList
                            _strClass &= _Class_Name & ";"
                        Next
                        xmlClassListIDList = _xmlDoc.CreateElement("ClassListIDList")
                        xmlClassListIDList.InnerText = _strClass
                    End If

                    Dim xmlClassFullNameList As XmlElement
                    If reportFilters.ClassFullNameList.Count > 0 Then
                        Dim _strClass As String = ""
                        For Each _Class_Name In reportFilters.ClassFullNameList
                            _strClass &= _Class_Name & ";"
                        Next
                        xmlClassFullNameList = _xmlDoc.CreateElement("ClassFullNameList")
                        xmlClassFullNameList.InnerText = _strClass
                    End If

                    Dim xmlClassListIDWithChildren As XmlElement = _xmlDoc.CreateElement("ClassListIDWithChildren")
                    xmlClassListIDWithChildren.InnerText = reportFilters.ClassListIDWithChildren

                    Dim xmlClassFullNameWithChildren As XmlElement = _xmlDoc.CreateElement("ClassFullNameWithChildren")
                    xmlClassFullNameWithChildren.InnerText = reportFilters.ClassFullNameWithChildren

                    Dim xmlTxnTypeFilterList As XmlElement
                    If reportFilters.TxnTypeFilterList.Count > 0 Then
                        Dim _strTxn As String = ""
                        For Each _txn_type In reportFilters.TxnTypeFilterList
                            ' The & operator turns each enum value into its numeric text. For
                            ' example, a member with value 3 is written as "3;", and Load turns
                            ' "3" back into that member. Renumbering qbTxnTypeFilter would change
                            ' what the text in files saved earlier means.
                            _strTxn &= _txn_type & ";"
                        Next
                        xmlTxnTypeFilterList = _xmlDoc.CreateElement("TxnTypeFilterList")
                        xmlTxnTypeFilterList.InnerText = _strTxn
                    End If

                    Dim xmlFromReportModifiedDate As XmlElement = _xmlDoc.CreateElement("FromReportModifiedDate")
                    xmlFromReportModifiedDate.InnerText = reportFilters.FromReportModifiedDate
                    Dim xmlToReportModifiedDate As XmlElement = _xmlDoc.CreateElement("ToReportModifiedDate")
                    xmlToReportModifiedDate.InnerText = reportFilters.ToReportModifiedDate
                    Dim xmlReportModifiedDateRangeMacro As XmlElement = _xmlDoc.CreateElement("ReportModifiedDateRangeMacro")
                    xmlReportModifiedDateRangeMacro.InnerText = reportFilters.ReportModifiedDateRangeMacro
                    Dim xmlFiscalYear As XmlElement = _xmlDoc.CreateElement("FiscalYear")
                    ' FiscalYear, BudgetCriterion and the two budget summaries are written for
                    ' every report, including types whose budget flags are False. Load restores
                    ' them for all reports alike.
                    xmlFiscalYear.InnerText = reportFilters.FiscalYear
                    Dim xmlBudgetCriterion As XmlElement = _xmlDoc.CreateElement("BudgetCriterion")
                    xmlBudgetCriterion.InnerText = reportFilters.BudgetCriterion
                    Dim xmlSummarizeBudgetColumnsBy As XmlElement = _xmlDoc.CreateElement("SummarizeBudgetColumnsBy")
                    xmlSummarizeBudgetColumnsBy.InnerText = reportFilters.SummarizeBudgetColumnsBy
                    Dim xmlSummarizeBudgetRowsBy As XmlElement = _xmlDoc.CreateElement("SummarizeBudgetRowsBy")
                    xmlSummarizeBudgetRowsBy.InnerText = reportFilters.SummarizeBudgetRowsBy

                    Dim xmlReportDetailLevelFilter As XmlElement = _xmlDoc.CreateElement("ReportDetailLevelFilter")
                    xmlReportDetailLevelFilter.InnerText = reportFilters.ReportDetailLevelFilter
                    Dim xmlReportPostingStatusFilter As XmlElement = _xmlDoc.CreateElement("ReportPostingStatusFilter")
                    xmlReportPostingStatusFilter.InnerText = reportFilters.ReportPostingStatusFilter

                    Dim xmlIncludeColumn As XmlElement
                    ' IncludeColumn holds qbIncludeColumn values and is joined like the enum list
                    ' above. Its members are written as numeric text, so renumbering that enum
                    ' changes what saved files mean.
                    If reportFilters.IncludeColumn.Count > 0 Then
                        Dim _strIncCol As String = ""
                        For Each _item In reportFilters.IncludeColumn
                            _strIncCol &= _item & ";"
                        Next
                        xmlIncludeColumn = _xmlDoc.CreateElement("IncludeColumn")
                        xmlIncludeColumn.InnerText = _strIncCol
                    End If

                    ' IncludeAccounts and IncludeSubcolumns are single values, unlike the
                    ' IncludeColumn list. Each gets exactly one element on every save.
                    Dim xmlIncludeAccounts As XmlElement = _xmlDoc.CreateElement("IncludeAccounts")
                    xmlIncludeAccounts.InnerText = reportFilters.IncludeAccounts
                    Dim xmlIncludeSubcolumns As XmlElement = _xmlDoc.CreateElement("IncludeSubcolumns")
                    xmlIncludeSubcolumns.InnerText = reportFilters.IncludeSubcolumns

                    Dim xmlReportAsOf As XmlElement = _xmlDoc.CreateElement("ReportAsOf")
                    xmlReportAsOf.InnerText = reportFilters.ReportAsOf
                    Dim xmlSummarizeRowsBy As XmlElement = _xmlDoc.CreateElement("SummarizeRowsBy")
                    xmlSummarizeRowsBy.InnerText = reportFilters.SummarizeRowsBy
                    Dim xmlSummarizeColumnsBy As XmlElement = _xmlDoc.CreateElement("SummarizeColumnsBy")
                    xmlSummarizeColumnsBy.InnerText = reportFilters.SummarizeColumnsBy
                    Dim xmlReturnRows As XmlElement = _xmlDoc.CreateElement("ReturnRows")
                    xmlReturnRows.InnerText = reportFilters.ReturnRows
                    Dim xmlReturnColumns As XmlElement = _xmlDoc.CreateElement("ReturnColumns")
                    xmlReturnColumns.InnerText = reportFilters.ReturnColumns
                    Dim xmlReportBasis As XmlElement = _xmlDoc.CreateElement("ReportBasis")
                    xmlReportBasis.InnerText = reportFilters.ReportBasis
                    Dim xmlReportCalendar As XmlElement = _xmlDoc.CreateElement("ReportCalendar")
                    xmlReportCalendar.InnerText = reportFilters.ReportCalendar

                    ' The order below sets only the layout of the file; Load finds each element by
                    ' name.
                    xmlNode.AppendChild(xmlReportGroup)
                    xmlNode.AppendChild(xmlReportType)
                    xmlNode.AppendChild(xmlReportName)
                    xmlNode.AppendChild(xmlReportDisplayName)
                    xmlNode.AppendChild(xmlDatabaseTableName)

                    xmlNode.AppendChild(xmlAllowsReportAccountFilter)
                    xmlNode.AppendChild(xmlAllowsReportEntityFilter)
                    xmlNode.AppendChild(xmlAllowsReportItemFilter)
                    xmlNode.AppendChild(xmlAllowsReportClassFilter)
                    xmlNode.AppendChild(xmlAllowsReportTxnTypeFilter)
                    xmlNode.AppendChild(xmlAllowsReportDetailLevelFilter)
                    xmlNode.AppendChild(xmlAllowsReportPostingStatusFilter)
                    xmlNode.AppendChild(xmlAllowsIncludeColumn)
                    xmlNode.AppendChild(xmlAllowsIncludeAccounts)
                    xmlNode.AppendChild(xmlAllowsIncludeSubcolumns)
                    xmlNode.AppendChild(xmlAllowsReportAsOf)

                    xmlNode.AppendChild(xmlAllowsBudgetCriterion)
                    xmlNode.AppendChild(xmlAllowsSummarizeBudgetColumnsBy)
                    xmlNode.AppendChild(xmlAllowsSummarizeBudgetRowsBy)
                    xmlNode.AppendChild(xmlAllowsSummarizeRowsBy)
                    xmlNode.AppendChild(xmlAllowsSummarizeColumnsBy)
                    xmlNode.AppendChild(xmlAllowsReportBasis)

                    xmlNode.AppendChild(xmlAllowsReportCalendar)
                    xmlNode.AppendChild(xmlAllowsReturnRows)
                    xmlNode.AppendChild(xmlAllowsReturnColumns)

                    xmlNode.AppendChild(xmlFromReportDate)
                    xmlNode.AppendChild(xmlToReportDate)
                    xmlNode.AppendChild(xmlReportDateMacro)
                    xmlNode.AppendChild(xmlAccountTypeFilter)

                    ' Each of these conditions must match the one that created the element above.
                    ' When a list is empty its element variable was never assigned, and appending
                    ' it would raise.
                    If reportFilters.AccountListIDList.Count > 0 Then xmlNode.AppendChild(xmlAccountListIDList)
                    If reportFilters.AccountFullNameList.Count > 0 Then xmlNode.AppendChild(xmlAccountFullNameList)

                    xmlNode.AppendChild(xmlAccountListIDWithChildren)
                    xmlNode.AppendChild(xmlAccountFullNameWithChildren)
                    xmlNode.AppendChild(xmlEntityTypeFilter)

                    If reportFilters.EntityListIDList.Count > 0 Then xmlNode.AppendChild(xmlEntityListIDList)
                    If reportFilters.EntityFullNameList.Count > 0 Then xmlNode.AppendChild(xmlEntityFullNameList)

                    xmlNode.AppendChild(xmlEntityListIDWithChildren)
                    xmlNode.AppendChild(xmlEntityFullNameWithChildren)

                    xmlNode.AppendChild(xmlItemTypeFilter)

                    If reportFilters.ItemListIDList.Count > 0 Then xmlNode.AppendChild(xmlItemListIDList)
                    If reportFilters.ItemFullNameList.Count > 0 Then xmlNode.AppendChild(xmlItemFullNameList)

                    xmlNode.AppendChild(xmlItemListIDWithChildren)
                    xmlNode.AppendChild(xmlItemFullNameWithChildren)

                    If reportFilters.ClassListIDList.Count > 0 Then xmlNode.AppendChild(xmlClassListIDList)
                    If reportFilters.ClassFullNameList.Count > 0 Then xmlNode.AppendChild(xmlClassFullNameList)

                    xmlNode.AppendChild(xmlClassListIDWithChildren)
                    xmlNode.AppendChild(xmlClassFullNameWithChildren)

                    If reportFilters.TxnTypeFilterList.Count > 0 Then xmlNode.AppendChild(xmlTxnTypeFilterList)

                    xmlNode.AppendChild(xmlFromReportModifiedDate)
                    xmlNode.AppendChild(xmlToReportModifiedDate)
                    xmlNode.AppendChild(xmlReportModifiedDateRangeMacro)
                    xmlNode.AppendChild(xmlFiscalYear)
                    xmlNode.AppendChild(xmlBudgetCriterion)
                    xmlNode.AppendChild(xmlSummarizeBudgetColumnsBy)
                    xmlNode.AppendChild(xmlSummarizeBudgetRowsBy)
                    xmlNode.AppendChild(xmlReportDetailLevelFilter)
                    xmlNode.AppendChild(xmlReportPostingStatusFilter)

                    If reportFilters.IncludeColumn.Count > 0 Then xmlNode.AppendChild(xmlIncludeColumn)

                    xmlNode.AppendChild(xmlIncludeAccounts)
                    xmlNode.AppendChild(xmlIncludeSubcolumns)
                    xmlNode.AppendChild(xmlReportAsOf)
                    xmlNode.AppendChild(xmlSummarizeRowsBy)
                    xmlNode.AppendChild(xmlSummarizeColumnsBy)
                    xmlNode.AppendChild(xmlReturnRows)
                    xmlNode.AppendChild(xmlReturnColumns)
                    xmlNode.AppendChild(xmlReportBasis)
                    xmlNode.AppendChild(xmlReportCalendar)

                    ' _root was found once before the loop, and each finished Report element goes
                    ' under it in reportListToRun order. Load reads them back in that same order.
                    _root.AppendChild(xmlNode)
                Next
                ' This writes the full document over any existing file at the path.
                _xmlDoc.Save(_xmlFileName)
                _xmlDoc.Clone()
            End If
        Catch ex As Exception
            ' Failures here are only logged. The caller gets no signal that the file was not
            ' written.
            glog.LogEntry(gError, ex.Message, gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Load appends to reportListToRun and never clears it, so calling it twice on the same
    ''' instance adds every saved report a second time. Elements are found by name, so their order
    ''' in the file does not matter. An element that is absent leaves the value set by New Report or
    ''' New ReportFilter. The Allows flags are taken from the file, not from
    ''' SetAllowFilterbyReportType, so changes to that table do not reach reports that were saved
    ''' earlier.
    ''' </summary>
    Public Sub Load()
        Try
            ' This must match the path Save writes to. A missing file is not an error, and
            ' reportListToRun is then left as it was.
            Dim _xmlFileName As String = appDataPath & "\IxlaTra\IxlaTraDesktop\ConfigReport.xml"
            If IO.File.Exists(_xmlFileName) Then
                Dim _xmlDoc As New XmlDocument
                ' With no resolver set, the document loads without fetching any external resource
                ' the file might reference.
                _xmlDoc.XmlResolver = Nothing
                ' If the file is not well-formed XML, Load raises here before any report is added.
                ' The catch then logs it, and reportListToRun keeps whatever it held before the
                ' call.
                _xmlDoc.Load(_xmlFileName)
                Dim _nodes As XmlNodeList
                ' This absolute path reads only Report elements directly under ConfigReport and
                ' then Reports. A file whose root has another name gives an empty node list, so
                ' nothing is added and no error is raised.
                _nodes = _xmlDoc.DocumentElement.SelectNodes("/ConfigReport/Reports/Report")

                ' Any conversion that throws inside this loop ends the whole load through the
                ' outer catch. Reports already added to reportListToRun stay there, and the
                ' remaining Report elements are not read.
                For Each _node As XmlNode In _nodes
                    ' The Report is created before the display-name test. An element that is then
                    ' skipped leaves this object unused and adds nothing to the list.
                    Dim _report As New Report()

                    ' A bare element name in SelectSingleNode searches only the direct children of
                    ' this Report element. A same-named element belonging to another report is
                    ' never picked up. Each value is looked up twice, once for the test and once
                    ' for its text.
                    If _node.SelectSingleNode("ReportDisplayName") IsNot Nothing Then
                        _report.ReportDisplayName = _node.SelectSingleNode("ReportDisplayName").InnerText
                    Else
                        ' A Report element without ReportDisplayName is dropped.
                        ' GetReportToRunByDisplayName is the only lookup into reportListToRun, and
                        ' it matches on that name.
                        Continue For
                    End If

                    If _node.SelectSingleNode("ReportGroup") IsNot Nothing Then
                        ' Group, type and name are restored as written in the file, not looked up
                        ' in the catalogue. A saved report keeps them even if SetReportList now
                        ' registers that name under a different group or type.
                        _report.ReportGroup = _node.SelectSingleNode("ReportGroup").InnerText
                    End If
                    If _node.SelectSingleNode("ReportType") IsNot Nothing Then
                        _report.ReportType = _node.SelectSingleNode("ReportType").InnerText
                    End If
                    If _node.SelectSingleNode("ReportName") IsNot Nothing Then
                        ' ReportName is restored independently of ReportType. Nothing here checks
                        ' that the pair matches an entry in reportFixedList.
                        _report.ReportName = _node.SelectSingleNode("ReportName").InnerText
                    End If
                    If _node.SelectSingleNode("DatabaseTableName") IsNot Nothing Then
                        ' DatabaseTableName is restored only from the file. No other method in
                        ' this class gives it a value.
                        _report.DatabaseTableName = _node.SelectSingleNode("DatabaseTableName").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsReportAccountFilter") IsNot Nothing Then
                        _report.AllowsReportAccountFilter = _node.SelectSingleNode("AllowsReportAccountFilter").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsReportEntityFilter") IsNot Nothing Then
                        _report.AllowsReportEntityFilter = _node.SelectSingleNode("AllowsReportEntityFilter").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsReportItemFilter") IsNot Nothing Then
                        _report.AllowsReportItemFilter = _node.SelectSingleNode("AllowsReportItemFilter").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsReportClassFilter") IsNot Nothing Then
                        _report.AllowsReportClassFilter = _node.SelectSingleNode("AllowsReportClassFilter").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsReportTxnTypeFilter") IsNot Nothing Then
                        _report.AllowsReportTxnTypeFilter = _node.SelectSingleNode("AllowsReportTxnTypeFilter").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsReportDetailLevelFilter") IsNot Nothing Then
                        _report.AllowsReportDetailLevelFilter = _node.SelectSingleNode("AllowsReportDetailLevelFilter").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsReportPostingStatusFilter") IsNot Nothing Then
                        _report.AllowsReportPostingStatusFilter = _node.SelectSingleNode("AllowsReportPostingStatusFilter").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsIncludeColumn") IsNot Nothing Then
                        _report.AllowsIncludeColumn = _node.SelectSingleNode("AllowsIncludeColumn").InnerText
                    End If

                    If _node.SelectSingleNode("AllowsIncludeAccounts") IsNot Nothing Then
                        _report.AllowsIncludeAccounts = _node.SelectSingleNode("AllowsIncludeAccounts").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsIncludeSubcolumns") IsNot Nothing Then
                        _report.AllowsIncludeSubcolumns = _node.SelectSingleNode("AllowsIncludeSubcolumns").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsReportAsOf") IsNot Nothing Then
                        _report.AllowsReportAsOf = _node.SelectSingleNode("AllowsReportAsOf").InnerText
                    End If

                    If _node.SelectSingleNode("AllowsBudgetCriterion") IsNot Nothing Then
                        _report.AllowsBudgetCriterion = _node.SelectSingleNode("AllowsBudgetCriterion").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsSummarizeBudgetColumnsBy") IsNot Nothing Then
                        _report.AllowsSummarizeBudgetColumnsBy = _node.SelectSingleNode("AllowsSummarizeBudgetColumnsBy").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsSummarizeBudgetRowsBy") IsNot Nothing Then
                        _report.AllowsSummarizeBudgetRowsBy = _node.SelectSingleNode("AllowsSummarizeBudgetRowsBy").InnerText
                    End If

                    If _node.SelectSingleNode("AllowsSummarizeRowsBy") IsNot Nothing Then
                        _report.AllowsSummarizeRowsBy = _node.SelectSingleNode("AllowsSummarizeRowsBy").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsSummarizeColumnsBy") IsNot Nothing Then
                        _report.AllowsSummarizeColumnsBy = _node.SelectSingleNode("AllowsSummarizeColumnsBy").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsReportBasis") IsNot Nothing Then
                        _report.AllowsReportBasis = _node.SelectSingleNode("AllowsReportBasis").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsReportCalendar") IsNot Nothing Then
                        ' For example, a Report element with ReportType GENERAL_SUMMARY but no
                        ' AllowsReportCalendar element gets the Report default for that flag. The
                        ' catalogue entry of that type has it True.
                        _report.AllowsReportCalendar = _node.SelectSingleNode("AllowsReportCalendar").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsReturnRows") IsNot Nothing Then
                        _report.AllowsReturnRows = _node.SelectSingleNode("AllowsReturnRows").InnerText
                    End If
                    If _node.SelectSingleNode("AllowsReturnColumns") IsNot Nothing Then
                        _report.AllowsReturnColumns = _node.SelectSingleNode("AllowsReturnColumns").InnerText
                    End If

                    ' A fresh ReportFilter is created for each report, so no filter value carries
                    ' over from the previous element.
                    Dim reportFilters As New ReportFilter()

                    ' Each date and macro is restored exactly as stored. The dates and the macro
                    ' are not checked against each other here.
                    If _node.SelectSingleNode("FromReportDate") IsNot Nothing Then
                        reportFilters.FromReportDate = _node.SelectSingleNode("FromReportDate").InnerText
                    End If
                    If _node.SelectSingleNode("ToReportDate") IsNot Nothing Then
                        reportFilters.ToReportDate = _node.SelectSingleNode("ToReportDate").InnerText
                    End If
                    If _node.SelectSingleNode("ReportDateMacro") IsNot Nothing Then
                        reportFilters.ReportDateMacro = _node.SelectSingleNode("ReportDateMacro").InnerText
                    End If
                    If _node.SelectSingleNode("AccountTypeFilter") IsNot Nothing Then
                        reportFilters.AccountTypeFilter = _node.SelectSingleNode("AccountTypeFilter").InnerText
                    End If

                    If _node.SelectSingleNode("AccountListIDList") IsNot Nothing Then
                        Dim _str As String = _node.SelectSingleNode("AccountListIDList").InnerText
                        Dim _tempList() As String
                        ' Save put a ";" after every entry, so "A;B;" splits into "A", "B" and "".
                        ' Empty pieces are dropped, which also drops any entry that was saved as
                        ' an empty string. An entry that itself contains ";" comes back as several
                        ' entries.
                        _tempList = Split(_str, ";")
                        ' A new list is built rather than added to the ReportFilter default. The
                        ' saved entries therefore replace whatever the default held.
                        Dim _realList As List(Of String) = New List(Of String)

                        ' Split returns one empty piece for empty text. An element that exists but
                        ' holds no text thus sets the property to an empty list rather than
                        ' leaving the default.
                        For Each l In _tempList
                            ' For example, "A;;B;" splits into "A", "", "B" and "", and this test
                            ' keeps {"A", "B"}.
                            If l <> "" Then _realList.Add(l)
                        Next

                        reportFilters.AccountListIDList = _realList
                    End If
                    If _node.SelectSingleNode("AccountFullNameList") IsNot Nothing Then
                        Dim _str As String = _node.SelectSingleNode("AccountFullNameList").InnerText
                        Dim _tempList() As String
                        _tempList = Split(_str, ";")
                        Dim _realList As List(Of String) = New List(Of String)

                        For Each l In _tempList
                            If l <> "" Then _realList.Add(l)
                        Next
                        reportFilters.AccountFullNameList = _realList
                    End If
                    ' The WithChildren values are plain text assignments. Unlike the lists, they
                    ' are not split or filtered, so they come back exactly as InnerText gives
                    ' them.
                    If _node.SelectSingleNode("AccountListIDWithChildren") IsNot Nothing Then
                        reportFilters.AccountListIDWithChildren = _node.SelectSingleNode("AccountListIDWithChildren").InnerText
                    End If
                    If _node.SelectSingleNode("AccountFullNameWithChildren") IsNot Nothing Then
                        reportFilters.AccountFullNameWithChildren = _node.SelectSingleNode("AccountFullNameWithChildren").InnerText
                    End If
                    If _node.SelectSingleNode("EntityTypeFilter") IsNot Nothing Then
                        reportFilters.EntityTypeFilter = _node.SelectSingleNode("EntityTypeFilter").InnerText
                    End If

                    If _node.SelectSingleNode("EntityListIDList") IsNot Nothing Then
                        Dim _str As String = _node.SelectSingleNode("EntityListIDList").InnerText
                        Dim _tempList() As String
                        _tempList = Split(_str, ";")
                        Dim _realList As List(Of String) = New List(Of String)

                        For Each l In _tempList
                            If l <> "" Then _realList.Add(l)
                        Next
                        reportFilters.EntityListIDList = _realList
                    End If

                    If _node.SelectSingleNode("EntityFullNameList") IsNot Nothing Then
                        Dim _str As String = _node.SelectSingleNode("EntityFullNameList").InnerText
                        Dim _tempList() As String
                        _tempList = Split(_str, ";")
                        Dim _realList As List(Of String) = New List(Of String)

                        For Each l In _tempList
                            If l <> "" Then _realList.Add(l)
                        Next
                        reportFilters.EntityFullNameList = _realList
                    End If

                    If _node.SelectSingleNode("EntityListIDWithChildren") IsNot Nothing Then
                        reportFilters.EntityListIDWithChildren = _node.SelectSingleNode("EntityListIDWithChildren").InnerText
                    End If
                    If _node.SelectSingleNode("EntityFullNameWithChildren") IsNot Nothing Then
                        reportFilters.EntityFullNameWithChildren = _node.SelectSingleNode("EntityFullNameWithChildren").InnerText
                    End If
                    If _node.SelectSingleNode("ItemTypeFilter") IsNot Nothing Then
                        reportFilters.ItemTypeFilter = _node.SelectSingleNode("ItemTypeFilter").InnerText
                    End If

                    If _node.SelectSingleNode("ItemListIDList") IsNot Nothing Then
                        Dim _str As String = _node.SelectSingleNode("ItemListIDList").InnerText
                        Dim _tempList() As String
                        _tempList = Split(_str, ";")
                        Dim _realList As List(Of String) = New List(Of String)

                        For Each l In _tempList
                            If l <> "" Then _realList.Add(l)
                        Next
                        reportFilters.ItemListIDList = _realList
                    End If

                    If _node.SelectSingleNode("ItemFullNameList") IsNot Nothing Then
                        Dim _str As String = _node.SelectSingleNode("ItemFullNameList").InnerText
                        Dim _tempList() As String
                        _tempList = Split(_str, ";")
                        Dim _realList As List(Of String) = New List(Of String)

                        For Each l In _tempList
                            If l <> "" Then _realList.Add(l)
                        Next
                        reportFilters.ItemFullNameList = _realList
                    End If
                    If _node.SelectSingleNode("ItemListIDWithChildren") IsNot Nothing Then
                        reportFilters.ItemListIDWithChildren = _node.SelectSingleNode("ItemListIDWithChildren").InnerText
                    End If
                    If _node.SelectSingleNode("ItemFullNameWithChildren") IsNot Nothing Then
                        reportFilters.ItemFullNameWithChildren = _node.SelectSingleNode("ItemFullNameWithChildren").InnerText
                    End If

                    If _node.SelectSingleNode("ClassListIDList") IsNot Nothing Then
                        Dim _str As String = _node.SelectSingleNode("ClassListIDList").InnerText
                        Dim _tempList() As String
                        _tempList = Split(_str, ";")
                        Dim _realList As List(Of String) = New List(Of String)

                        For Each l In _tempList
                            If l <> "" Then _realList.Add(l)
                        Next
                        reportFilters.ClassListIDList = _realList
                    End If

                    If _node.SelectSingleNode("ClassFullNameList") IsNot Nothing Then
                        Dim _str As String = _node.SelectSingleNode("ClassFullNameList").InnerText
                        Dim _tempList() As String
                        _tempList = Split(_str, ";")
                        Dim _realList As List(Of String) = New List(Of String)

                        For Each l In _tempList
                            If l <> "" Then _realList.Add(l)
                        Next
                        reportFilters.ClassFullNameList = _realList
                    End If
                    If _node.SelectSingleNode("ClassListIDWithChildren") IsNot Nothing Then
                        reportFilters.ClassListIDWithChildren = _node.SelectSingleNode("ClassListIDWithChildren").InnerText
                    End If
                    If _node.SelectSingleNode("ClassFullNameWithChildren") IsNot Nothing Then
                        reportFilters.ClassFullNameWithChildren = _node.SelectSingleNode("ClassFullNameWithChildren").InnerText
                    End If
                    If _node.SelectSingleNode("TxnTypeFilterList") IsNot Nothing Then
                        Dim _str As String = _node.SelectSingleNode("TxnTypeFilterList").InnerText
                        Dim _tempList() As String
                        _tempList = Split(_str, ";")
                        ' Each piece is converted to Enumerations.qbTxnTypeFilter by VB's implicit
                        ' conversion when it is added. The text must be in a form that converts
                        ' back to that type; text that does not convert raises and stops the load
                        ' as described above.
                        Dim _realList As List(Of Enumerations.qbTxnTypeFilter) = New List(Of Enumerations.qbTxnTypeFilter)

                        For Each l In _tempList
                            If l <> "" Then
                                ' The conversion goes through the enum's underlying number. Text
                                ' such as "3" is accepted even when no member has value 3, and is
                                ' stored as that number. Only text that is not a number raises.
                                _realList.Add(l)
                            End If
                        Next
                        reportFilters.TxnTypeFilterList = _realList
                    End If
                    If _node.SelectSingleNode("FromReportModifiedDate") IsNot Nothing Then
                        reportFilters.FromReportModifiedDate = _node.SelectSingleNode("FromReportModifiedDate").InnerText
                    End If
                    If _node.SelectSingleNode("ToReportModifiedDate") IsNot Nothing Then
                        reportFilters.ToReportModifiedDate = _node.SelectSingleNode("ToReportModifiedDate").InnerText
                    End If
                    If _node.SelectSingleNode("ReportModifiedDateRangeMacro") IsNot Nothing Then
                        reportFilters.ReportModifiedDateRangeMacro = _node.SelectSingleNode("ReportModifiedDateRangeMacro").InnerText
                    End If
                    If _node.SelectSingleNode("FiscalYear") IsNot Nothing Then
                        reportFilters.FiscalYear = _node.SelectSingleNode("FiscalYear").InnerText
                    End If
                    If _node.SelectSingleNode("BudgetCriterion") IsNot Nothing Then
                        reportFilters.BudgetCriterion = _node.SelectSingleNode("BudgetCriterion").InnerText
                    End If
                    If _node.SelectSingleNode("SummarizeBudgetColumnsBy") IsNot Nothing Then
                        reportFilters.SummarizeBudgetColumnsBy = _node.SelectSingleNode("SummarizeBudgetColumnsBy").InnerText
                    End If
                    If _node.SelectSingleNode("SummarizeBudgetRowsBy") IsNot Nothing Then
                        reportFilters.SummarizeBudgetRowsBy = _node.SelectSingleNode("SummarizeBudgetRowsBy").InnerText
                    End If
                    If _node.SelectSingleNode("ReportDetailLevelFilter") IsNot Nothing Then
                        reportFilters.ReportDetailLevelFilter = _node.SelectSingleNode("ReportDetailLevelFilter").InnerText
                    End If
                    If _node.SelectSingleNode("ReportPostingStatusFilter") IsNot Nothing Then
                        reportFilters.ReportPostingStatusFilter = _node.SelectSingleNode("ReportPostingStatusFilter").InnerText
                    End If
                    If _node.SelectSingleNode("IncludeColumn") IsNot Nothing Then
                        Dim _str As String = _node.SelectSingleNode("IncludeColumn").InnerText
                        Dim _tempList() As String
                        _tempList = Split(_str, ";")
                        ' The same rule as TxnTypeFilterList applies here. Each piece is converted
                        ' to Enumerations.qbIncludeColumn on Add, so the saved text must convert
                        ' back to that type.
                        Dim _realList As List(Of Enumerations.qbIncludeColumn) = New List(Of Enumerations.qbIncludeColumn)

                        For Each l In _tempList
                            If l <> "" Then _realList.Add(l)
                        Next
                        reportFilters.IncludeColumn = _realList
                    End If
                    If _node.SelectSingleNode("IncludeAccounts") IsNot Nothing Then
                        reportFilters.IncludeAccounts = _node.SelectSingleNode("IncludeAccounts").InnerText
                    End If
                    If _node.SelectSingleNode("IncludeSubcolumns") IsNot Nothing Then
                        reportFilters.IncludeSubcolumns = _node.SelectSingleNode("IncludeSubcolumns").InnerText
                    End If
                    If _node.SelectSingleNode("ReportAsOf") IsNot Nothing Then
                        reportFilters.ReportAsOf = _node.SelectSingleNode("ReportAsOf").InnerText
                    End If
                    If _node.SelectSingleNode("SummarizeRowsBy") IsNot Nothing Then
                        reportFilters.SummarizeRowsBy = _node.SelectSingleNode("SummarizeRowsBy").InnerText
                    End If
                    If _node.SelectSingleNode("SummarizeColumnsBy") IsNot Nothing Then
                        reportFilters.SummarizeColumnsBy = _node.SelectSingleNode("SummarizeColumnsBy").InnerText
                    End If
                    If _node.SelectSingleNode("ReturnRows") IsNot Nothing Then
                        reportFilters.ReturnRows = _node.SelectSingleNode("ReturnRows").InnerText
                    End If
                    If _node.SelectSingleNode("ReturnColumns") IsNot Nothing Then
                        reportFilters.ReturnColumns = _node.SelectSingleNode("ReturnColumns").InnerText
                    End If
                    If _node.SelectSingleNode("ReportBasis") IsNot Nothing Then
                        reportFilters.ReportBasis = _node.SelectSingleNode("ReportBasis").InnerText
                    End If
                    If _node.SelectSingleNode("ReportCalendar") IsNot Nothing Then
                        reportFilters.ReportCalendar = _node.SelectSingleNode("ReportCalendar").InnerText
                    End If

                    ' The filter is attached only after all its fields have been read. A
                    ' conversion failure therefore leaves this report out of reportListToRun
                    ' entirely rather than adding it half filled.
                    _report.ReportFilters = reportFilters
                    ' Reports are appended after anything already in the list, in file order.
                    ' Where display names repeat, GetReportToRunByDisplayName returns the one that
                    ' was first in the file, or an earlier entry that was already in the list.
                    reportListToRun.Add(_report)
                Next
            End If
        Catch ex As Exception
            ' Failures here are only logged. The caller cannot tell a partly loaded list from a
            ' complete one.
            glog.LogEntry(gError, ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' GetReportList runs this step first. It registers each catalogue entry by calling AddReport
    ''' with a group, a type and a name, in twelve blocks, one per qbReportByGroup value used here.
    ''' The type argument alone decides an entry's Allows flags. Changing an entry's type changes
    ''' the filters it offers, while moving it to another block changes only its group and its place
    ''' in the list.
    ''' </summary>
    Private Sub SetReportList()
        Try
            ' The catalogue is built only while the list is empty, so repeated calls to
            ' GetReportList add no duplicates. AddReport catches its own errors, so a report that
            ' fails to add is simply missing, and once the list holds anything it is not rebuilt.
            ' The order of these calls is the order of the list GetReportList returns. Each
            ' qbReportName should appear only once, since GetFixedReportByReportName returns the
            ' first match.
            If reportFixedList.Count = 0 Then
                'add reports to company & financial
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_BALANCE_SHEET_DETAIL)
                ' For example, RPT_PROFIT_AND_LOSS_DETAIL is GENERAL_DETAIL and gets
                ' AllowsReportAsOf True. RPT_PROFIT_AND_LOSS_STANDARD, further down, is
                ' GENERAL_SUMMARY and gets AllowsReportAsOf False and AllowsReportCalendar True.
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_EXPENSE_BY_VENDOR_DETAIL)
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_INCOME_BY_CUSTOMER_DETAIL)
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_PROFIT_AND_LOSS_DETAIL)
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_BALANCE_SHEET_BY_CLASS)
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_BALANCE_SHEET_PREV_YEAR_COMP)
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_BALANCE_SHEET_STANDARD)
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_EXPENSE_BY_VENDOR_SUMMARY)
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_INCOME_BY_CUSTOMER_SUMMARY)
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_PROFIT_AND_LOSS_BY_CLASS)
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_PROFIT_AND_LOSS_BY_JOB)
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_PROFIT_AND_LOSS_PREV_YEAR_COMP)
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_PROFIT_AND_LOSS_STANDARD)
                AddReport(Enumerations.qbReportByGroup.CompanyAndFinancial, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_PROFIT_AND_LOSS_YTD_COMP)

                'add reports to customers & receivables
                AddReport(Enumerations.qbReportByGroup.CustomersAndReceivables, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_CUSTOMER_BALANCE_DETAIL)
                ' RPT_OPEN_INVOICES and RPT_TXN_LIST_BY_CUSTOMER are GENERAL_DETAIL. They allow
                ' SummarizeRowsBy and ReportBasis, which the aged entries just below do not.
                AddReport(Enumerations.qbReportByGroup.CustomersAndReceivables, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_OPEN_INVOICES)
                AddReport(Enumerations.qbReportByGroup.CustomersAndReceivables, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_TXN_LIST_BY_CUSTOMER)
                ' The flags follow the type, not the name. RPT_AR_AGING_SUMMARY is registered as
                ' AGED_RECEIVABLE_OR_PAYABLE, so it gets the detail-style flags of that type,
                ' including the as-of date, and not the GENERAL_SUMMARY ones.
                AddReport(Enumerations.qbReportByGroup.CustomersAndReceivables, Enumerations.qbReportType.AGED_RECEIVABLE_OR_PAYABLE, Enumerations.qbReportName.RPT_AR_AGING_DETAIL)
                AddReport(Enumerations.qbReportByGroup.CustomersAndReceivables, Enumerations.qbReportType.AGED_RECEIVABLE_OR_PAYABLE, Enumerations.qbReportName.RPT_AR_AGING_SUMMARY)
                ' RPT_COLLECTIONS_REPORT is also registered as an aged type. It shares the as-of
                ' date, and the lack of ReportBasis, with the two aging reports.
                AddReport(Enumerations.qbReportByGroup.CustomersAndReceivables, Enumerations.qbReportType.AGED_RECEIVABLE_OR_PAYABLE, Enumerations.qbReportName.RPT_COLLECTIONS_REPORT)
                ' RPT_CUSTOMER_BALANCE_SUMMARY comes last in this block. In the list GetReportList
                ' returns, it follows the aged reports rather than sitting beside
                ' RPT_CUSTOMER_BALANCE_DETAIL.
                AddReport(Enumerations.qbReportByGroup.CustomersAndReceivables, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_CUSTOMER_BALANCE_SUMMARY)

                'add reports to sales
                AddReport(Enumerations.qbReportByGroup.Sales, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_PENDING_SALES)
                AddReport(Enumerations.qbReportByGroup.Sales, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_SALES_BY_CUSTOMER_DETAIL)
                AddReport(Enumerations.qbReportByGroup.Sales, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_SALES_BY_ITEM_DETAIL)
                AddReport(Enumerations.qbReportByGroup.Sales, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_SALES_BY_REP_DETAIL)
                AddReport(Enumerations.qbReportByGroup.Sales, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_SALES_BY_CUSTOMER_SUMMARY)
                AddReport(Enumerations.qbReportByGroup.Sales, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_SALES_BY_ITEM_SUMMARY)
                AddReport(Enumerations.qbReportByGroup.Sales, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_SALES_BY_REP_SUMMARY)
                ' The open sales order reports are GENERAL_DETAIL even though they come after the
                ' summaries in this block. Only the type argument sets the flags, not the
                ' position.
                AddReport(Enumerations.qbReportByGroup.Sales, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_OPEN_SALES_ORDER_BY_CUSTOMER)
                AddReport(Enumerations.qbReportByGroup.Sales, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_OPEN_SALES_ORDER_BY_ITEM)

                'add reports to jobs, time & mileage
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_ESTIMATES_BY_JOB)
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_JOB_PROGRESS_INVOICES_VS_ESTIMATES)
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_UNBILLED_COSTS_BY_JOB)
                ' RPT_JOB_PROFITABILITY_DETAIL is registered as JOB, so it gets the same
                ' summary-style flags as the other JOB reports in this block.
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.JOB, Enumerations.qbReportName.RPT_JOB_PROFITABILITY_DETAIL)
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.JOB, Enumerations.qbReportName.RPT_JOB_PROFITABILITY_SUMMARY)
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.JOB, Enumerations.qbReportName.RPT_ITEM_ESTIMATES_VS_ACTUALS)
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.JOB, Enumerations.qbReportName.RPT_ITEM_PROFITABILITY)
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.JOB, Enumerations.qbReportName.RPT_JOB_ESTIMATES_VS_ACTUALS_DETAIL)
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.JOB, Enumerations.qbReportName.RPT_JOB_ESTIMATES_VS_ACTUALS_SUMMARY)
                ' The four TIME entries get AllowsReportAccountFilter,
                ' AllowsReportDetailLevelFilter and AllowsReportPostingStatusFilter False, unlike
                ' every other entry in this block.
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.TIME, Enumerations.qbReportName.RPT_TIME_BY_ITEM)
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.TIME, Enumerations.qbReportName.RPT_TIME_BY_JOB_DETAIL)
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.TIME, Enumerations.qbReportName.RPT_TIME_BY_JOB_SUMMARY)
                AddReport(Enumerations.qbReportByGroup.JobsTimeAndMileage, Enumerations.qbReportType.TIME, Enumerations.qbReportName.RPT_TIME_BY_NAME)

                'add reports to vendors and payables
                AddReport(Enumerations.qbReportByGroup.VendorsAndPayables, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_1099_DETAIL)
                AddReport(Enumerations.qbReportByGroup.VendorsAndPayables, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_TXN_LIST_BY_VENDOR)
                AddReport(Enumerations.qbReportByGroup.VendorsAndPayables, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_UNPAID_BILLS_DETAIL)
                AddReport(Enumerations.qbReportByGroup.VendorsAndPayables, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_VENDOR_BALANCE_DETAIL)
                ' The two payables aging reports use the same aged type as the receivables ones.
                ' RPT_AP_AGING_SUMMARY therefore has exactly the flags of RPT_AR_AGING_SUMMARY.
                AddReport(Enumerations.qbReportByGroup.VendorsAndPayables, Enumerations.qbReportType.AGED_RECEIVABLE_OR_PAYABLE, Enumerations.qbReportName.RPT_AP_AGING_DETAIL)
                AddReport(Enumerations.qbReportByGroup.VendorsAndPayables, Enumerations.qbReportType.AGED_RECEIVABLE_OR_PAYABLE, Enumerations.qbReportName.RPT_AP_AGING_SUMMARY)
                ' The sales tax reports sit in the vendors block but are GENERAL_SUMMARY. Their
                ' flags match every other GENERAL_SUMMARY entry, wherever it appears.
                AddReport(Enumerations.qbReportByGroup.VendorsAndPayables, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_SALES_TAX_LIABILITY)
                AddReport(Enumerations.qbReportByGroup.VendorsAndPayables, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_SALES_TAX_REVENUE_SUMMARY)
                AddReport(Enumerations.qbReportByGroup.VendorsAndPayables, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_VENDOR_BALANCE_SUMMARY)

                'add reports to purchases
                AddReport(Enumerations.qbReportByGroup.Purchases, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_OPEN_POS)
                AddReport(Enumerations.qbReportByGroup.Purchases, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_OPEN_POS_BY_JOB)
                AddReport(Enumerations.qbReportByGroup.Purchases, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_PURCHASE_BY_ITEM_DETAIL)
                AddReport(Enumerations.qbReportByGroup.Purchases, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_PURCHASE_BY_VENDOR_DETAIL)
                AddReport(Enumerations.qbReportByGroup.Purchases, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_PURCHASE_BY_ITEM_SUMMARY)
                AddReport(Enumerations.qbReportByGroup.Purchases, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_PURCHASE_BY_VENDOR_SUMMARY)

                'add reports to inventory
                AddReport(Enumerations.qbReportByGroup.Inventory, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_INVENTORY_VALUATION_DETAIL)
                ' The stock status, valuation summary and worksheet entries are GENERAL_SUMMARY.
                ' Only RPT_INVENTORY_VALUATION_DETAIL in this block gets the as-of date.
                AddReport(Enumerations.qbReportByGroup.Inventory, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_INVENTORY_STOCK_STATUS_BY_ITEM)
                AddReport(Enumerations.qbReportByGroup.Inventory, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_INVENTORY_STOCK_STATUS_BY_VENDOR)
                AddReport(Enumerations.qbReportByGroup.Inventory, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_INVENTORY_VALUATION_SUMMARY)
                AddReport(Enumerations.qbReportByGroup.Inventory, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_PHYSICAL_INVENTORY_WORKSHEET)

                'add reports to payroll and employees
                AddReport(Enumerations.qbReportByGroup.PayrollAndEmployees, Enumerations.qbReportType.PAYROLL_DETAIL, Enumerations.qbReportName.RPT_EMPLOYEE_STATE_TAXES_DETAIL)
                AddReport(Enumerations.qbReportByGroup.PayrollAndEmployees, Enumerations.qbReportType.PAYROLL_DETAIL, Enumerations.qbReportName.RPT_PAYROLL_ITEM_DETAIL)
                AddReport(Enumerations.qbReportByGroup.PayrollAndEmployees, Enumerations.qbReportType.PAYROLL_DETAIL, Enumerations.qbReportName.RPT_PAYROLL_REVIEW_DETAIL)
                AddReport(Enumerations.qbReportByGroup.PayrollAndEmployees, Enumerations.qbReportType.PAYROLL_DETAIL, Enumerations.qbReportName.RPT_PAYROLL_TRANSACTION_DETAIL)
                AddReport(Enumerations.qbReportByGroup.PayrollAndEmployees, Enumerations.qbReportType.PAYROLL_DETAIL, Enumerations.qbReportName.RPT_PAYROLL_TRANSACTIONS_BY_PAYEE)
                ' The PAYROLL_SUMMARY entries keep the calendar and the return rows and columns of
                ' GENERAL_SUMMARY. Like payroll detail, they lose the transaction type filter and
                ' ReportBasis.
                AddReport(Enumerations.qbReportByGroup.PayrollAndEmployees, Enumerations.qbReportType.PAYROLL_SUMMARY, Enumerations.qbReportName.RPT_EMPLOYEE_EARNINGS_SUMMARY)
                AddReport(Enumerations.qbReportByGroup.PayrollAndEmployees, Enumerations.qbReportType.PAYROLL_SUMMARY, Enumerations.qbReportName.RPT_PAYROLL_LIABILITY_BALANCES)
                AddReport(Enumerations.qbReportByGroup.PayrollAndEmployees, Enumerations.qbReportType.PAYROLL_SUMMARY, Enumerations.qbReportName.RPT_PAYROLL_SUMMARY)

                'add reports to banking
                AddReport(Enumerations.qbReportByGroup.Banking, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_CHECK_DETAIL)
                AddReport(Enumerations.qbReportByGroup.Banking, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_DEPOSIT_DETAIL)
                AddReport(Enumerations.qbReportByGroup.Banking, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_MISSING_CHECKS)

                'add reports to accountant and taxes
                AddReport(Enumerations.qbReportByGroup.AccountantAndTaxes, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_AUDIT_TRAIL)
                ' The ledger, journal and transaction listings are GENERAL_DETAIL.
                ' RPT_INCOME_TAX_SUMMARY and RPT_TRIAL_BALANCE, at the end of the block, are
                ' GENERAL_SUMMARY.
                AddReport(Enumerations.qbReportByGroup.AccountantAndTaxes, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_GENERAL_LEDGER)
                AddReport(Enumerations.qbReportByGroup.AccountantAndTaxes, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_INCOME_TAX_DETAIL)
                AddReport(Enumerations.qbReportByGroup.AccountantAndTaxes, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_JOURNAL)
                AddReport(Enumerations.qbReportByGroup.AccountantAndTaxes, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_TXN_DETAIL_BY_ACCOUNT)
                AddReport(Enumerations.qbReportByGroup.AccountantAndTaxes, Enumerations.qbReportType.GENERAL_DETAIL, Enumerations.qbReportName.RPT_TXN_LIST_BY_DATE)
                AddReport(Enumerations.qbReportByGroup.AccountantAndTaxes, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_INCOME_TAX_SUMMARY)
                AddReport(Enumerations.qbReportByGroup.AccountantAndTaxes, Enumerations.qbReportType.GENERAL_SUMMARY, Enumerations.qbReportName.RPT_TRIAL_BALANCE)

                'add reports to budgets & forecasts
                AddReport(Enumerations.qbReportByGroup.BudgetsAndForecasts, Enumerations.qbReportType.BUDGET_OVERVIEW, Enumerations.qbReportName.RPT_BALANCE_SHEET_BUDGET_OVERVIEW)
                AddReport(Enumerations.qbReportByGroup.BudgetsAndForecasts, Enumerations.qbReportType.BUDGET_OVERVIEW, Enumerations.qbReportName.RPT_BALANCE_SHEET_BUDGET_VS_ACTUAL)
                AddReport(Enumerations.qbReportByGroup.BudgetsAndForecasts, Enumerations.qbReportType.BUDGET_OVERVIEW, Enumerations.qbReportName.RPT_PROFIT_AND_LOSS_BUDGET_OVERVIEW)
                AddReport(Enumerations.qbReportByGroup.BudgetsAndForecasts, Enumerations.qbReportType.BUDGET_OVERVIEW, Enumerations.qbReportName.RPT_PROFIT_AND_LOSS_BUDGET_PERFORMANCE)
                AddReport(Enumerations.qbReportByGroup.BudgetsAndForecasts, Enumerations.qbReportType.BUDGET_OVERVIEW, Enumerations.qbReportName.RPT_PROFIT_AND_LOSS_BUDGET_VS_ACTUAL)

                'add reports to custom reports
                AddReport(Enumerations.qbReportByGroup.CustomReports, Enumerations.qbReportType.CUSTOM_DETAIL, Enumerations.qbReportName.RPT_CUSTOM_DETAIL)
                ' The two custom reports each use their own type. CUSTOM_SUMMARY is the only type
                ' that allows both SummarizeRowsBy and SummarizeColumnsBy.
                AddReport(Enumerations.qbReportByGroup.CustomReports, Enumerations.qbReportType.CUSTOM_SUMMARY, Enumerations.qbReportName.RPT_CUSTOM_SUMMARY)
            End If
        Catch ex As Exception
            ' AddReport catches its own errors, so this catch sees only exceptions raised outside
            ' those calls. Either way, the entries added before the failure stay in
            ' reportFixedList.
            glog.LogEntry(gError, "Error setting Report Names. Reports class. " & ex.Message, gMyName, False)
            NewError(ClassName, "GetReportList", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one catalogue entry from its group, type and name, then sets its Allows flags from
    ''' the type. ReportDisplayName and DatabaseTableName are left unset on catalogue entries. A
    ''' failure is logged and reported, and the entry is not added.
    ''' </summary>
    Private Sub AddReport(ByVal _reportGroup As Enumerations.qbReportByGroup, ByVal _reportType As Enumerations.qbReportType, ByVal _reportName As Enumerations.qbReportName)
        Try
            ' Each call makes a separate Report object. Changing one catalogue entry's flags
            ' through the list from GetReportList does not affect any other entry of the same
            ' type.
            Dim _tempReport As New Report
            With _tempReport
                .ReportGroup = _reportGroup
                .ReportType = _reportType
                .ReportName = _reportName
            End With
            ' The flags are chosen by ReportType, so the type must be set before this call.
            SetAllowFilterbyReportType(_tempReport)
            ' SetAllowFilterbyReportType catches its own errors. If it fails partway, control
            ' still reaches this Add, and the entry joins the catalogue with only some flags set.
            reportFixedList.Add(_tempReport)
        Catch ex As Exception
            ' This catch gets exceptions from creating the Report, setting its three values or
            ' adding it to the list. The entry is then not added, and SetReportList goes on with
            ' its next call.
            glog.LogEntry(gError, "AddReport: Reports class. " & ex.Message, gMyName, False)
            NewError(ClassName, "AddReport", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sets all twenty Allows flags from the report type. There is one Case per type, and each Case
    ''' assigns every flag. A type with no Case here leaves all flags at the Report defaults. The
    ''' flags set here only reach entries built by AddReport; reports read by Load take their flags
    ''' from the file.
    ''' </summary>
    Private Sub SetAllowFilterbyReportType(ByRef _tempReport As Report)
        Try
            ' Only ReportType is read. Group and name have no effect here, so two reports of the
            ' same type always get identical flags from this method.
            Select Case _tempReport.ReportType
                ' Aged reports match GENERAL_DETAIL except that SummarizeRowsBy and ReportBasis
                ' are off.
                Case Enumerations.qbReportType.AGED_RECEIVABLE_OR_PAYABLE
                    With _tempReport
                        ' AllowsReportClassFilter is True in every Case, the only flag that is.
                        ' Every other flag is False in at least one type.
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True
                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = True
                        .AllowsIncludeAccounts = True
                        .AllowsIncludeSubcolumns = False
                        ' AllowsReportAsOf is True in only four Cases: this one, CUSTOM_DETAIL,
                        ' GENERAL_DETAIL and PAYROLL_DETAIL.
                        .AllowsReportAsOf = True
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsSummarizeBudgetRowsBy = False
                        .AllowsSummarizeRowsBy = False
                        .AllowsSummarizeColumnsBy = False
                        .AllowsReportBasis = False
                        .AllowsReportCalendar = False
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
                ' Budget reports allow only the class filter and the three budget settings. Every
                ' other flag is off.
                Case Enumerations.qbReportType.BUDGET_OVERVIEW
                    With _tempReport
                        .AllowsReportAccountFilter = False
                        .AllowsReportEntityFilter = False
                        .AllowsReportItemFilter = False
                        ' BUDGET_OVERVIEW is the only type with the entity and item filters off.
                        ' Every other Case sets both True.
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = False
                        .AllowsReportDetailLevelFilter = False
                        .AllowsReportPostingStatusFilter = False
                        .AllowsIncludeColumn = False
                        .AllowsIncludeAccounts = False
                        .AllowsIncludeSubcolumns = False
                        .AllowsReportAsOf = False
                        ' The three budget flags are True only in this Case. Every other type sets
                        ' BudgetCriterion and both budget summaries False.
                        .AllowsSummarizeBudgetColumnsBy = True
                        .AllowsSummarizeBudgetRowsBy = True
                        .AllowsBudgetCriterion = True
                        .AllowsSummarizeRowsBy = False
                        .AllowsSummarizeColumnsBy = False
                        .AllowsReportBasis = False
                        .AllowsReportCalendar = False
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
                ' Custom detail reports have exactly the same flags as GENERAL_DETAIL.
                Case Enumerations.qbReportType.CUSTOM_DETAIL
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True
                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = True
                        .AllowsIncludeAccounts = True
                        .AllowsIncludeSubcolumns = False
                        .AllowsReportAsOf = True
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False
                        .AllowsSummarizeRowsBy = True
                        .AllowsSummarizeColumnsBy = False
                        .AllowsReportBasis = True
                        .AllowsReportCalendar = False
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
                ' Custom summary reports match GENERAL_SUMMARY except that SummarizeRowsBy is also
                ' allowed.
                Case Enumerations.qbReportType.CUSTOM_SUMMARY
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True
                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = False
                        .AllowsIncludeAccounts = False
                        .AllowsIncludeSubcolumns = True
                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False
                        ' CUSTOM_SUMMARY is the only type with both SummarizeRowsBy and
                        ' SummarizeColumnsBy True. Every other Case allows at most one of the two.
                        .AllowsSummarizeRowsBy = True
                        .AllowsSummarizeColumnsBy = True
                        .AllowsReportBasis = True
                        .AllowsReportCalendar = True
                        .AllowsReturnRows = True
                        .AllowsReturnColumns = True
                    End With
                ' Detail types allow the as-of date, IncludeColumn and IncludeAccounts. They do
                ' not allow subcolumns, column summaries, the calendar, or return rows and
                ' columns. The summary type below has the reverse.
                Case Enumerations.qbReportType.GENERAL_DETAIL
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True
                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = True
                        .AllowsIncludeAccounts = True
                        .AllowsIncludeSubcolumns = False
                        .AllowsReportAsOf = True
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False
                        ' GENERAL_DETAIL allows SummarizeRowsBy and not SummarizeColumnsBy.
                        ' GENERAL_SUMMARY further down sets the reverse.
                        .AllowsSummarizeRowsBy = True
                        .AllowsSummarizeColumnsBy = False
                        .AllowsReportBasis = True
                        .AllowsReportCalendar = False
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
                ' Summary reports allow subcolumns, column summaries, the calendar, and return
                ' rows and columns. They do not allow the as-of date, IncludeColumn or
                ' IncludeAccounts.
                Case Enumerations.qbReportType.GENERAL_SUMMARY
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True
                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = False
                        .AllowsIncludeAccounts = False
                        .AllowsIncludeSubcolumns = True
                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False
                        ' With SummarizeRowsBy False and SummarizeColumnsBy True, this Case is the
                        ' mirror of GENERAL_DETAIL on those two flags.
                        .AllowsSummarizeRowsBy = False
                        .AllowsSummarizeColumnsBy = True
                        .AllowsReportBasis = True
                        .AllowsReportCalendar = True
                        .AllowsReturnRows = True
                        .AllowsReturnColumns = True
                    End With
                ' Job reports match GENERAL_SUMMARY except that ReportBasis, ReportCalendar,
                ' ReturnRows and ReturnColumns are off.
                Case Enumerations.qbReportType.JOB
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True
                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = False
                        .AllowsIncludeAccounts = False
                        .AllowsIncludeSubcolumns = True
                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False
                        .AllowsSummarizeRowsBy = False
                        .AllowsSummarizeColumnsBy = True
                        ' ReportBasis is False for JOB, AGED_RECEIVABLE_OR_PAYABLE,
                        ' BUDGET_OVERVIEW, both payroll types and TIME. It is True only for the
                        ' two custom types, the two general types and MEMORIZED_REPORT.
                        .AllowsReportBasis = False
                        .AllowsReportCalendar = False
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
                ' Payroll detail matches GENERAL_DETAIL except that the transaction type filter
                ' and ReportBasis are off.
                Case Enumerations.qbReportType.PAYROLL_DETAIL
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        ' The payroll types and TIME are the only ones that turn off the
                        ' transaction type filter while keeping the entity filter. BUDGET_OVERVIEW
                        ' turns off both.
                        .AllowsReportTxnTypeFilter = False
                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = True
                        .AllowsIncludeAccounts = True
                        .AllowsIncludeSubcolumns = False
                        .AllowsReportAsOf = True
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False
                        .AllowsSummarizeRowsBy = True
                        .AllowsSummarizeColumnsBy = False
                        .AllowsReportBasis = False
                        .AllowsReportCalendar = False
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
                ' Payroll summary matches GENERAL_SUMMARY except that the transaction type filter
                ' and ReportBasis are off.
                Case Enumerations.qbReportType.PAYROLL_SUMMARY
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = False
                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = False
                        .AllowsIncludeAccounts = False
                        .AllowsIncludeSubcolumns = True
                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False
                        .AllowsSummarizeRowsBy = False
                        .AllowsSummarizeColumnsBy = True
                        .AllowsReportBasis = False
                        .AllowsReportCalendar = True
                        .AllowsReturnRows = True
                        .AllowsReturnColumns = True
                    End With
                ' Time reports allow the entity, item and class filters but not the account
                ' filter. They also allow no detail level and no posting status filter, yet
                ' IncludeColumn is on.
                Case Enumerations.qbReportType.TIME
                    With _tempReport
                        ' TIME and BUDGET_OVERVIEW are the only types that turn off the account,
                        ' detail level and posting status filters. TIME keeps the entity and item
                        ' filters, which budget reports do not.
                        .AllowsReportAccountFilter = False
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = False
                        .AllowsReportDetailLevelFilter = False
                        .AllowsReportPostingStatusFilter = False
                        ' TIME is the only type with IncludeColumn True and IncludeAccounts False.
                        ' Every other type that allows IncludeColumn also allows IncludeAccounts.
                        .AllowsIncludeColumn = True
                        .AllowsIncludeAccounts = False
                        .AllowsIncludeSubcolumns = True
                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False
                        .AllowsSummarizeRowsBy = False
                        .AllowsSummarizeColumnsBy = True
                        .AllowsReportBasis = False
                        .AllowsReportCalendar = True
                        .AllowsReturnRows = True
                        .AllowsReturnColumns = True
                    End With
                ' Memorized reports allow every record filter, IncludeAccounts, SummarizeRowsBy,
                ' ReportBasis and ReportCalendar. They allow no as-of date, no IncludeColumn, no
                ' subcolumns, and no return rows or columns.
                Case Enumerations.qbReportType.MEMORIZED_REPORT
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True
                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = False
                        ' MEMORIZED_REPORT is the only type with IncludeAccounts True and
                        ' IncludeColumn False.
                        .AllowsIncludeAccounts = True
                        .AllowsIncludeSubcolumns = False
                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False
                        .AllowsSummarizeRowsBy = True
                        .AllowsSummarizeColumnsBy = False
                        .AllowsReportBasis = True
                        ' MEMORIZED_REPORT is the only type that allows ReportCalendar but not
                        ' return rows and columns. Every other type with the calendar on also sets
                        ' both return flags True.
                        .AllowsReportCalendar = True
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
            End Select
        Catch ex As Exception
            ' If a property setter raises, the flags assigned before it keep their new values, and
            ' later ones keep the Report defaults. The error is handled here, so AddReport still
            ' adds the entry.
            glog.LogEntry(gError, "SetAllowFilterbyReportType: Reports class. " & ex.Message, gMyName, False)
            NewError(ClassName, "SetAllowFilterbyReportType", ex.Message, "", Nothing)
        End Try
    End Sub
End Class
