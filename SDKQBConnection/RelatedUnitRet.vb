' Holds one related unit of a unit-of-measure set as plain string fields. SetDataFromDB loads it
' from a database row, CheckBeforeSend_AddRq validates it, and BuildXml_AddRq writes it as a
' RelatedUnit aggregate into the shared gXmlBuilder. PARENT_IDKEY and SeqNum link the row to its
' parent record and its position, but neither is written to the XML. Exceptions are caught, logged
' through glog and recorded with NewError rather than passed to the caller.
Option Explicit On


Public Class RelatedUnitRet
    Public Const TableNameQB As String = "RelatedUnit"
    Public Const TableNameDB As String = "relatedunitret"

    Public Name As String
    Public Abbreviation As String
    Public ConversionRatio As String

    Public PARENT_IDKEY As String
    Public SeqNum As Integer

    Sub New()
        Name = ""
        Abbreviation = ""
        ConversionRatio = ""

        PARENT_IDKEY = ""
        ' -1 means no sequence number; a null SeqNum column loads as -1 too.
        SeqNum = -1

    End Sub
    Sub SetDataFromDB(ByRef dr As Object)


        Try
            'get data from irow and put into this class properties
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("Abbreviation")) Then Abbreviation = "" Else Abbreviation = dr("Abbreviation")
            If IsDBNull(dr("ConversionRatio")) Then ConversionRatio = "" Else ConversionRatio = dr("ConversionRatio")
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            ' Separate Try so a SeqNum that Integer.Parse rejects is only logged, not passed to
            ' NewError; SeqNum keeps its previous value (-1 on a fresh object) and the fields
            ' already loaded stay set.
            Try
                If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. RelatedUnitRet", gMyName, False)
            NewError("RelatedUnitRet", "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Messages are appended to whatever BeforeSend already holds, with no separator, so two
    ''' missing fields give two sentences run together.
    ''' </summary>
    Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)

        Try
            'if there is no value in BeforeSend then you can send record to .net datasource
            If Name = "" Then BeforeSend &= "To add an UnitOfMeasureSet record, you need to enter a name."
            If Abbreviation = "" Then BeforeSend &= "To add an UnitOfMeasureSet record, you need to enter an Abbreviation."
            If ConversionRatio = "" Then BeforeSend &= "To add an UnitOfMeasureSet record, you need to enter a ConversionRatio."

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. RelatedUnitRet", gMyName, False)
            BeforeSend &= ex.Message

            NewError("RelatedUnitRet", "CheckBeforeSend_AddRq", ex.Message, "", Nothing)
        End Try
    End Sub

    Sub BuildXml_AddRq()
        Try
            ' Elements are appended at the builder's current position; empty fields are skipped,
            ' so calling this without the check can emit an empty RelatedUnit aggregate.
            With gXmlBuilder
                'SAMPLE
                '<SDKInvoiceAddRs requestID="SDKInvoiceAdd" statusCode="24001" statusSeverity="Error"><SDKStatusMessage><StatusCode>24001</StatusCode><StatusSeverity>Error</StatusSeverity><StatusMessage>cInvoiceAdd.AddRq - Tag &lt;Customer&gt; expects one of the attributes : ID</StatusMessage></SDKStatusMessage></SDKInvoiceAddRs>

                .OpenAggregateOnly(TableNameQB, "", "", "")

                'unique field
                If Name <> "" Then .CreateElement("Name", Name)

                'required fiels
                If Abbreviation <> "" Then .CreateElement("Abbreviation", Abbreviation)
                If ConversionRatio <> "" Then .CreateElement("ConversionRatio", ConversionRatio)

                ' Closes with the same TableNameQB used to open it, keeping open and end tags
                ' matched.
                .EndAggregate(TableNameQB)
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. RelatedUnitRet", gMyName, False)

            NewError("RelatedUnitRet", "BuildXmlAddRq", ex.Message, "", Nothing)
        End Try
    End Sub
End Class
