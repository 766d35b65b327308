''' <summary>
''' The Enumerations pieces as the libraries use them: the log file (glog/gLog) and the qbXML text
''' lookups (gEnum) that the request builders and response readers call.
''' </summary>
Public Class EnumerationsTests

    <Fact>
    Public Sub LogEntryAppendsItsLineToTheLogFile()
        Dim glog As New Enumerations.LSLogFile()
        Dim message As String = "EnumerationsTests " & Guid.NewGuid.ToString

        ' The final argument is left False here; only the written line is checked afterwards.
        glog.LogEntry("E", message, "SDKQBConnection", False)

        ' Only the tab-separated tail (level, source, then message) is matched, so whatever the
        ' line starts with is not pinned down; the Guid makes the message unique among earlier
        ' entries in the shared log.
        Assert.Contains(File.ReadAllLines(glog.LogFilePath), Function(line) line.EndsWith(vbTab & "E" & vbTab & "SDKQBConnection" & vbTab & message))
    End Sub

    <Fact>
    Public Sub LogEntryDoesNotThrowWhenTheFolderCannotBeMade()
        Dim glog As New Enumerations.LSLogFile()
        ' The folder is put under an existing temp file, so creating it must fail because one part
        ' of the path is a file.
        Dim blockingFile As String = Path.GetTempFileName()
        glog.LogFolder = Path.Combine(blockingFile, "Log Files")
        glog.LogFilePath = Path.Combine(glog.LogFolder, "x.log")

        ' The call must swallow that failure; reaching the next line is part of the test.
        glog.LogEntry("E", "lost", "SDKQBConnection", False)

        Assert.False(Directory.Exists(glog.LogFolder))
        ' The folder never came into being, so only the blocking file needs removing.
        File.Delete(blockingFile)
    End Sub

    ''' <summary>Report.vb writes ReportBasis from the filter and reads it back from ReportRet.</summary>
    <Fact>
    Public Sub ReportBasisTagRoundTrip()
        Dim gEnum As New Enumerations.QBEnumerations
        Dim basis As Enumerations.QBEnum = gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbReportBasis)

        ' The lookup works both ways: qbCash gives the tag Cash, and GetEnumCodeByXmlTag turns
        ' Cash back into qbCash.
        Dim xmlTag As String = basis.GetEnumXMLtagByCode(Enumerations.qbReportBasis.qbCash)

        Assert.Equal("Cash", xmlTag)
        Assert.Equal(Enumerations.qbReportBasis.qbCash, CType(basis.GetEnumCodeByXmlTag(xmlTag), Enumerations.qbReportBasis))
    End Sub

    <Fact>
    Public Sub ReportRequestIsNamedInQbXmlSpelling()
        Dim gEnum As New Enumerations.QBEnumerations
        Dim reportName As Enumerations.QBEnum = gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbReportName)

        Assert.Equal("GeneralDetailReport", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbReportType).GetEnumXMLtagByCode(Enumerations.qbReportType.GENERAL_DETAIL))
        ' Tags keep qbXML's own casing and may begin with a digit, as 1099Detail does, so they
        ' cannot be built from the member names.
        Assert.Equal("OpenPOsByJob", reportName.GetEnumXMLtagByCode(Enumerations.qbReportName.RPT_OPEN_POS_BY_JOB))
        Assert.Equal("APAgingDetail", reportName.GetEnumXMLtagByCode(Enumerations.qbReportName.RPT_AP_AGING_DETAIL))
        Assert.Equal("1099Detail", reportName.GetEnumXMLtagByCode(Enumerations.qbReportName.RPT_1099_DETAIL))
    End Sub

    ''' <summary>Task.vb matches a day's description with DayOfWeek.ToString.</summary>
    <Fact>
    Public Sub DayDescriptionsAreTheNamesOfDayOfWeek()
        Dim days As Enumerations.QBEnum = New Enumerations.QBEnumerations().GetQBEnumByEnumType(Enumerations.EnumType.DaysOfTheWeek)

        ' Each DayOfWeek value is cast straight to DaysOfTheWeek, which relies on the two enums
        ' sharing their numeric codes.
        For Each day As DayOfWeek In [Enum].GetValues(GetType(DayOfWeek))
            Assert.Equal(day.ToString, days.GetEnumDescriptionByCode(CType(day, Enumerations.DaysOfTheWeek)))
        Next
    End Sub

    ''' <summary>An unknown ColType falls back to None, so the column is named from its title.</summary>
    <Fact>
    Public Sub UnknownColTypeGivesNone()
        Dim colTypes As Enumerations.QBEnum = New Enumerations.QBEnumerations().GetQBEnumByEnumType(Enumerations.EnumType.qbReportColType)

        ' An unknown tag gives None rather than throwing, while a known tag such as Amount maps to
        ' its own code.
        Assert.Equal(Enumerations.qbReportColType.None, CType(colTypes.GetEnumCodeByXmlTag("NoSuchColType"), Enumerations.qbReportColType))
        Assert.Equal(Enumerations.qbReportColType.Amount, CType(colTypes.GetEnumCodeByXmlTag("Amount"), Enumerations.qbReportColType))
    End Sub

End Class
