' Parses an XML employee response into Employee objects and appends them to a caller-supplied
' list. WalkEmployeeQueryRs loads the XML from its argument or from the shared gResponse field,
' picks the add, modify or query response element, and stores the first match in the shared
' gResponseNode. After checking the shared gStatusCode, it passes each EmployeeRet node to
' WalkEmployeeRet. WalkEmployeeRet copies child element text into one Employee along with its
' contact, note, earnings and custom-field data, then adds it to the list. Both methods catch
' their own exceptions, log them and record them through NewError, so callers receive whatever was
' added before a failure.
Imports System.Xml

Partial Public Class Employees


#Region "Events"

    ''' <summary>
    ''' Handler signatures for cancel, error, record-progress and status notifications. RecordEvent
    ''' carries a count sent so far and a total count, and the others carry at most one message
    ''' string.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ErrorEventEventHandler(_Message As String)
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(_Status As String)

#End Region

#Region "Parse Response"

    ''' <summary>
    ''' Fills _employeeList in place and returns nothing. When _Response is empty, the shared
    ''' gResponse is parsed instead. _AddRs is tested before _ModRs, so passing both True reads
    ''' EmployeeAddRs. With neither set, EmployeeQueryRs is read.
    ''' </summary>
    Private Sub WalkEmployeeQueryRs(_employeeList As List(Of Employee), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)

        Try
            Dim xmlDoc As New XmlDocument

            ' VB string comparison treats Nothing as equal to "", so a Nothing argument also falls
            ' through to gResponse.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            Dim responseList As XmlNodeList
            ' The element name must match the kind of request that produced the response, or
            ' responseList is empty and nothing is parsed.
            If _AddRs Then
                responseList = xmlDoc.GetElementsByTagName("EmployeeAddRs")
            ElseIf _ModRs Then
                responseList = xmlDoc.GetElementsByTagName("EmployeeModRs")
            Else
                responseList = xmlDoc.GetElementsByTagName("EmployeeQueryRs")
            End If
            Dim i As Integer = 0

            ' When the chosen response element is absent, the method ends without error and the
            ' list is left unchanged.
            If responseList.Count > 0 Then
                ' Only the first matching response element is stored in the shared gResponseNode,
                ' which later code in the class may read.
                gResponseNode = responseList.Item(0)
                ' gStatusCode is shared state read as a string. A negative value exits before any
                ' EmployeeRet is walked, and a non-numeric value throws and lands in the Catch
                ' below.
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                End If
                Dim itemList As XmlNodeList

                ' A leading // in XPath searches from the document root, not from gResponseNode,
                ' so every EmployeeRet anywhere in the loaded document is walked.
                itemList = gResponseNode.SelectNodes("//EmployeeRet")

                For i = 0 To itemList.Count - 1
                    Dim item As XmlNode = itemList.Item(i)
                    ' Each record is parsed independently, and WalkEmployeeRet catches its own
                    ' errors. One bad EmployeeRet therefore skips only that employee, and the loop
                    ' continues.
                    WalkEmployeeRet(item, _employeeList)

                Next

            End If

        Catch ex As Exception
            ' Exceptions are logged and registered with NewError but not rethrown. Any employees
            ' added before the failure stay in the list.
            glog.LogEntry(gError, "Error Parsing Employee Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkEmployeeQueryRs", ex.Message, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one Employee from an EmployeeRet node and appends it to _employeeList only if every
    ''' step succeeds. A failure partway leaves the list untouched for that record. All values are
    ''' copied as InnerText strings from child elements.
    ''' </summary>
    Private Sub WalkEmployeeRet(EmployeeRet As System.Xml.XmlNode, _employeeList As List(Of Employee))

        Try


            ' A Nothing node is skipped silently, without logging or adding to the list.
            If EmployeeRet Is Nothing Then
                Exit Sub
            End If


            ' Only tmpEmployee reaches the list directly. Child records are attached to its own
            ' collections below.
            Dim tmpEmployee As New Employee
            Dim tmpadditionalContact As New AdditionalContact
            Dim tmpAdditionalNote As New AdditionalNotesRet
            Dim tmpEarning As New Earnings

            With tmpEmployee
                ' Each optional element follows the same pattern: test for the node, then read its
                ' text. A missing element leaves the property at its default. ListID is read first
                ' because the child lists below copy it as their parent key.
                If EmployeeRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = EmployeeRet.SelectSingleNode("./ListID").InnerText
                If EmployeeRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = EmployeeRet.SelectSingleNode("./TimeCreated").InnerText
                If EmployeeRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = EmployeeRet.SelectSingleNode("./TimeModified").InnerText
                If EmployeeRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = EmployeeRet.SelectSingleNode("./EditSequence").InnerText
                If EmployeeRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = EmployeeRet.SelectSingleNode("./Name").InnerText
                If EmployeeRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = EmployeeRet.SelectSingleNode("./IsActive").InnerText
                If EmployeeRet.SelectSingleNode("./Salutation") IsNot Nothing Then .Salutation = EmployeeRet.SelectSingleNode("./Salutation").InnerText
                If EmployeeRet.SelectSingleNode("./FirstName") IsNot Nothing Then .FirstName = EmployeeRet.SelectSingleNode("./FirstName").InnerText
                If EmployeeRet.SelectSingleNode("./MiddleName") IsNot Nothing Then .MiddleName = EmployeeRet.SelectSingleNode("./MiddleName").InnerText
                If EmployeeRet.SelectSingleNode("./LastName") IsNot Nothing Then .LastName = EmployeeRet.SelectSingleNode("./LastName").InnerText
                If EmployeeRet.SelectSingleNode("./Suffix") IsNot Nothing Then .Suffix = EmployeeRet.SelectSingleNode("./Suffix").InnerText
                If EmployeeRet.SelectSingleNode("./JobTitle") IsNot Nothing Then .JobTitle = EmployeeRet.SelectSingleNode("./JobTitle").InnerText
                ' Reference fields are nested, so the ListID and FullName children are read only
                ' when the SupervisorRef wrapper exists.
                If EmployeeRet.SelectSingleNode("./SupervisorRef") IsNot Nothing Then
                    If EmployeeRet.SelectSingleNode("./SupervisorRef/ListID") IsNot Nothing Then .SupervisorRef_ListID = EmployeeRet.SelectSingleNode("./SupervisorRef/ListID").InnerText
                    If EmployeeRet.SelectSingleNode("./SupervisorRef/FullName") IsNot Nothing Then .SupervisorRef_FullName = EmployeeRet.SelectSingleNode("./SupervisorRef/FullName").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./TargetBonus") IsNot Nothing Then .TargetBonus = EmployeeRet.SelectSingleNode("./TargetBonus").InnerText
                If EmployeeRet.SelectSingleNode("./Department") IsNot Nothing Then .Department = EmployeeRet.SelectSingleNode("./Department").InnerText
                If EmployeeRet.SelectSingleNode("./Description") IsNot Nothing Then .Description = EmployeeRet.SelectSingleNode("./Description").InnerText
                ' Only Addr1, Addr2, City, State and PostalCode are read from the address. Any
                ' other child elements of EmployeeAddress are ignored.
                If EmployeeRet.SelectSingleNode("./EmployeeAddress") IsNot Nothing Then
                    If EmployeeRet.SelectSingleNode("./EmployeeAddress/Addr1") IsNot Nothing Then .EmployeeAddress_Addr1 = EmployeeRet.SelectSingleNode("./EmployeeAddress/Addr1").InnerText
                    If EmployeeRet.SelectSingleNode("./EmployeeAddress/Addr2") IsNot Nothing Then .EmployeeAddress_Addr2 = EmployeeRet.SelectSingleNode("./EmployeeAddress/Addr2").InnerText
                    If EmployeeRet.SelectSingleNode("./EmployeeAddress/City") IsNot Nothing Then .EmployeeAddress_City = EmployeeRet.SelectSingleNode("./EmployeeAddress/City").InnerText
                    If EmployeeRet.SelectSingleNode("./EmployeeAddress/State") IsNot Nothing Then .EmployeeAddress_State = EmployeeRet.SelectSingleNode("./EmployeeAddress/State").InnerText
                    If EmployeeRet.SelectSingleNode("./EmployeeAddress/PostalCode") IsNot Nothing Then .EmployeeAddress_PostalCode = EmployeeRet.SelectSingleNode("./EmployeeAddress/PostalCode").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./PrintAs") IsNot Nothing Then .PrintAs = EmployeeRet.SelectSingleNode("./PrintAs").InnerText
                If EmployeeRet.SelectSingleNode("./Phone") IsNot Nothing Then .Phone = EmployeeRet.SelectSingleNode("./Phone").InnerText
                If EmployeeRet.SelectSingleNode("./Mobile") IsNot Nothing Then .Mobile = EmployeeRet.SelectSingleNode("./Mobile").InnerText
                If EmployeeRet.SelectSingleNode("./Pager") IsNot Nothing Then .Pager = EmployeeRet.SelectSingleNode("./Pager").InnerText
                If EmployeeRet.SelectSingleNode("./PagerPIN") IsNot Nothing Then .PagerPIN = EmployeeRet.SelectSingleNode("./PagerPIN").InnerText
                If EmployeeRet.SelectSingleNode("./AltPhone") IsNot Nothing Then .AltPhone = EmployeeRet.SelectSingleNode("./AltPhone").InnerText
                If EmployeeRet.SelectSingleNode("./Fax") IsNot Nothing Then .Fax = EmployeeRet.SelectSingleNode("./Fax").InnerText
                ' SSN is copied only when Preferences.IsPersonalDataAccessAllowed is true.
                ' Otherwise the property keeps its default even if the response contains it.
                If Preferences.IsPersonalDataAccessAllowed Then
                    If EmployeeRet.SelectSingleNode("./SSN") IsNot Nothing Then .SSN = EmployeeRet.SelectSingleNode("./SSN").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Email") IsNot Nothing Then .Email = EmployeeRet.SelectSingleNode("./Email").InnerText
                ' An employee can carry several AdditionalContactRef elements, and each becomes
                ' one AdditionalContact in additionalContactList, in document order.
                Dim ADContactList As XmlNodeList = EmployeeRet.SelectNodes("./AdditionalContactRef")
                For l As Integer = 0 To ADContactList.Count - 1
                    ' A fresh instance on each pass keeps every list entry a separate object.
                    ' Reusing one would make all entries hold the last contact's values.
                    tmpadditionalContact = New AdditionalContact
                    Dim noteItem As XmlNode = ADContactList.Item(l)
                    If noteItem.SelectSingleNode("./ContactName") IsNot Nothing Then tmpadditionalContact.ContactName = noteItem.SelectSingleNode("./ContactName").InnerText
                    If noteItem.SelectSingleNode("./ContactValue") IsNot Nothing Then tmpadditionalContact.ContactValue = noteItem.SelectSingleNode("./ContactValue").InnerText
                    ' Links the contact to its employee through the ListID read earlier. An
                    ' EmployeeRet without ListID gives the children whatever default ListID holds.
                    tmpadditionalContact.PARENT_IDKEY = .ListID
                    .additionalContactList.Add(tmpadditionalContact)
                Next
                ' The primary and secondary contacts are flattened into six separate Employee
                ' properties rather than a list. Each is read only when its wrapper element
                ' exists.
                If EmployeeRet.SelectSingleNode("./EmergencyContacts") IsNot Nothing Then
                    If EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact") IsNot Nothing Then
                        If EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact/ContactName") IsNot Nothing Then .EmergContactPrimaryName = EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact/ContactName").InnerText
                        If EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact/ContactValue") IsNot Nothing Then .EmergContactPrimaryValue = EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact/ContactValue").InnerText
                        If EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact/Relation") IsNot Nothing Then .EmergContactPrimaryRelation = EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact/Relation").InnerText
                    End If
                    If EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact") IsNot Nothing Then
                        If EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact/ContactName") IsNot Nothing Then .EmergContactSecondaryName = EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact/ContactName").InnerText
                        If EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact/ContactValue") IsNot Nothing Then .EmergContactSecondaryValue = EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact/ContactValue").InnerText
                        If EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact/Relation") IsNot Nothing Then .EmergContactSecondaryRelation = EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact/Relation").InnerText
                    End If
                End If
                If EmployeeRet.SelectSingleNode("./EmployeeType") IsNot Nothing Then .EmployeeType = EmployeeRet.SelectSingleNode("./EmployeeType").InnerText
                If EmployeeRet.SelectSingleNode("./PartOrFullTime") IsNot Nothing Then .PartOrFullTime = EmployeeRet.SelectSingleNode("./PartOrFullTime").InnerText
                If EmployeeRet.SelectSingleNode("./Exempt") IsNot Nothing Then .Exempt = EmployeeRet.SelectSingleNode("./Exempt").InnerText
                If EmployeeRet.SelectSingleNode("./KeyEmployee") IsNot Nothing Then .KeyEmployee = EmployeeRet.SelectSingleNode("./KeyEmployee").InnerText
                If EmployeeRet.SelectSingleNode("./Gender") IsNot Nothing Then .Gender = EmployeeRet.SelectSingleNode("./Gender").InnerText
                If EmployeeRet.SelectSingleNode("./HiredDate") IsNot Nothing Then .HiredDate = EmployeeRet.SelectSingleNode("./HiredDate").InnerText
                If EmployeeRet.SelectSingleNode("./OriginalHireDate") IsNot Nothing Then .OriginalHireDate = EmployeeRet.SelectSingleNode("./OriginalHireDate").InnerText
                If EmployeeRet.SelectSingleNode("./AdjustedServiceDate") IsNot Nothing Then .AdjustedServiceDate = EmployeeRet.SelectSingleNode("./AdjustedServiceDate").InnerText
                If EmployeeRet.SelectSingleNode("./ReleasedDate") IsNot Nothing Then .ReleasedDate = EmployeeRet.SelectSingleNode("./ReleasedDate").InnerText
                If EmployeeRet.SelectSingleNode("./BirthDate") IsNot Nothing Then .BirthDate = EmployeeRet.SelectSingleNode("./BirthDate").InnerText
                If EmployeeRet.SelectSingleNode("./AccountNumber") IsNot Nothing Then .AccountNumber = EmployeeRet.SelectSingleNode("./AccountNumber").InnerText
                If EmployeeRet.SelectSingleNode("./Notes") IsNot Nothing Then .Notes = EmployeeRet.SelectSingleNode("./Notes").InnerText
                If EmployeeRet.SelectSingleNode("./USCitizen") IsNot Nothing Then .USCitizen = EmployeeRet.SelectSingleNode("./USCitizen").InnerText
                If EmployeeRet.SelectSingleNode("./Ethnicity") IsNot Nothing Then .Ethnicity = EmployeeRet.SelectSingleNode("./Ethnicity").InnerText
                If EmployeeRet.SelectSingleNode("./Disabled") IsNot Nothing Then .Disabled = EmployeeRet.SelectSingleNode("./Disabled").InnerText
                If EmployeeRet.SelectSingleNode("./DisabilityDesc") IsNot Nothing Then .DisabilityDesc = EmployeeRet.SelectSingleNode("./DisabilityDesc").InnerText
                If EmployeeRet.SelectSingleNode("./OnFile") IsNot Nothing Then .OnFile = EmployeeRet.SelectSingleNode("./OnFile").InnerText
                If EmployeeRet.SelectSingleNode("./WorkAuthExpireDate") IsNot Nothing Then .WorkAuthExpireDate = EmployeeRet.SelectSingleNode("./WorkAuthExpireDate").InnerText
                If EmployeeRet.SelectSingleNode("./USVeteran") IsNot Nothing Then .USVeteran = EmployeeRet.SelectSingleNode("./USVeteran").InnerText
                If EmployeeRet.SelectSingleNode("./MilitaryStatus") IsNot Nothing Then .MilitaryStatus = EmployeeRet.SelectSingleNode("./MilitaryStatus").InnerText
                If EmployeeRet.SelectSingleNode("./BillingRateRef") IsNot Nothing Then
                    If EmployeeRet.SelectSingleNode("./BillingRateRef/ListID") IsNot Nothing Then .BillingRateRef_ListID = EmployeeRet.SelectSingleNode("./BillingRateRef/ListID").InnerText
                    If EmployeeRet.SelectSingleNode("./BillingRateRef/FullName") IsNot Nothing Then .BillingRateRef_FullName = EmployeeRet.SelectSingleNode("./BillingRateRef/FullName").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = EmployeeRet.SelectSingleNode("./ExternalGUID").InnerText
                ' Each AdditionalNotesRet becomes one AdditionalNotesRet object. Its Note element
                ' is stored in the Notes property, and its parent key is the employee's ListID.
                Dim adnotelist As XmlNodeList = EmployeeRet.SelectNodes("./AdditionalNotesRet")
                For k As Integer = 0 To adnotelist.Count - 1
                    tmpAdditionalNote = New AdditionalNotesRet
                    Dim noteItem As XmlNode = adnotelist.Item(k)
                    If noteItem.SelectSingleNode("./NoteID") IsNot Nothing Then tmpAdditionalNote.NoteID = noteItem.SelectSingleNode("./NoteID").InnerText
                    If noteItem.SelectSingleNode("./DateNote") IsNot Nothing Then tmpAdditionalNote.DateNote = noteItem.SelectSingleNode("./DateNote").InnerText
                    If noteItem.SelectSingleNode("./Note") IsNot Nothing Then tmpAdditionalNote.Notes = noteItem.SelectSingleNode("./Note").InnerText
                    tmpAdditionalNote.PARENT_IDKEY = .ListID
                    .AdditionalNotesRetList.Add(tmpAdditionalNote)
                Next
                ' The whole EmployeePayrollInfo block, covering pay period, class, ClearEarnings
                ' and earnings lines, is read only when personal data access is allowed. Otherwise
                ' earningsList stays as the Employee created it.
                If Preferences.IsPersonalDataAccessAllowed Then
                    If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/PayPeriod") IsNot Nothing Then .PayPeriod = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/PayPeriod").InnerText
                    If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClassRef") IsNot Nothing Then
                        If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClassRef/ListID").InnerText
                        If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClassRef/FullName").InnerText
                    End If
                    If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClearEarnings") IsNot Nothing Then .ClearEarnings = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClearEarnings").InnerText
                    ' Every Earnings element under EmployeePayrollInfo becomes one Earnings
                    ' object, with wage reference, rate and rate percent copied as text.
                    Dim earningsList As XmlNodeList = EmployeeRet.SelectNodes("./EmployeePayrollInfo/Earnings")
                    For k As Integer = 0 To earningsList.Count - 1
                        tmpEarning = New Earnings
                        Dim earningsItem As XmlNode = earningsList.Item(k)
                        If earningsItem.SelectSingleNode("./PayrollItemWageRef") IsNot Nothing Then
                            If earningsItem.SelectSingleNode("./PayrollItemWageRef/ListID ") IsNot Nothing Then tmpEarning.PayrollItemWageRef_ListID = earningsItem.SelectSingleNode("./PayrollItemWageRef/ListID").InnerText
                            If earningsItem.SelectSingleNode("./PayrollItemWageRef/FullName") IsNot Nothing Then tmpEarning.PayrollItemWageRef_FullName = earningsItem.SelectSingleNode("./PayrollItemWageRef/FullName").InnerText
                        End If
                        If earningsItem.SelectSingleNode("./Rate") IsNot Nothing Then tmpEarning.Rate = earningsItem.SelectSingleNode("./Rate").InnerText
                        If earningsItem.SelectSingleNode("./RatePercent") IsNot Nothing Then tmpEarning.RatePercent = earningsItem.SelectSingleNode("./RatePercent").InnerText
                        ' SeqNum is the zero-based position in the response. Three earnings lines
                        ' get 0, 1 and 2, keeping their order once detached from the XML.
                        tmpEarning.SeqNum = k
                        tmpEarning.PARENT_IDKEY = .ListID
                        .earningsList.Add(tmpEarning)
                    Next
                End If

                ' Custom fields are stored positionally rather than by name. The first DataExtRet
                ' goes to CustomField1, the second to CustomField2, and so on.
                Dim customfieldList As XmlNodeList = EmployeeRet.SelectNodes("./DataExtRet")
                If customfieldList IsNot Nothing Then
                    For n As Integer = 0 To customfieldList.Count - 1
                        Dim curItem As XmlNode = customfieldList.Item(n)
                        ' Each slot holds name and value joined by a colon, so a field named
                        ' Region with value West becomes "Region:West". Only indexes 0 through 14
                        ' have a Case, so a sixteenth and any later DataExtRet are dropped. A
                        ' DataExtRet missing either DataExtName or DataExtValue throws, and the
                        ' Catch then discards the whole employee.
                        Select Case n
                            Case 0
                                .CustomField1 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 1
                                .CustomField2 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 2
                                .CustomField3 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 3
                                .CustomField4 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 4
                                .CustomField5 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 5
                                .CustomField6 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 6
                                .CustomField7 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 7
                                .CustomField8 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 8
                                .CustomField9 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 9
                                .CustomField10 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 10
                                .CustomField11 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 11
                                .CustomField12 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 12
                                .CustomField13 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 13
                                .CustomField14 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                            Case 14
                                .CustomField15 = curItem.SelectSingleNode("./DataExtName").InnerText & ":" & curItem.SelectSingleNode("./DataExtValue").InnerText
                        End Select
                    Next
                End If
            End With

            ' Reached only when no step above threw, so the list never receives a partly parsed
            ' employee.
            _employeeList.Add(tmpEmployee)

        Catch ex As Exception
            ' Errors are logged under gAppName, and NewError records the table and method name.
            ' The caller's loop then moves on to the next EmployeeRet.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            NewError(TableNameQB, "WalkEmployeeRet", ex.Message, "", Nothing)
        End Try

    End Sub

#End Region

End Class
