''' <summary>
''' The qbXML request builder. The request body is written element by element into a buffer;
''' NewSendRequest wraps it in the QBXML envelope and sends it to QuickBooks over the open session.
''' </summary>
Public Module XMLBuilder

    Public Class XMLBLDR

        Private mBody As New Text.StringBuilder

        ''' <summary>
        ''' Starts a new, empty request body.
        ''' </summary>
        Public Sub NewClear()
            mBody = New Text.StringBuilder
        End Sub

        ''' <summary>
        ''' Opens an aggregate; each non-empty value becomes its attribute (metaData, iterator,
        ''' iteratorID).
        ''' </summary>
        Public Sub OpenAggregateOnly(ByVal _name As String, Optional ByVal _metaData As String = "", Optional ByVal _iterator As String = "", Optional ByVal _iteratorID As String = "")
            mBody.Append("<" & _name)
            If _metaData <> "" Then mBody.Append(" metaData=""" & XmlEscape(_metaData) & """")
            If _iterator <> "" Then mBody.Append(" iterator=""" & XmlEscape(_iterator) & """")
            If _iteratorID <> "" Then mBody.Append(" iteratorID=""" & XmlEscape(_iteratorID) & """")
            mBody.Append(">")
        End Sub

        ''' <summary>
        ''' Opens an aggregate with one attribute, e.g. requestID.
        ''' </summary>
        Public Sub OpenAggregate(ByVal _name As String, ByVal _attribute As String, ByVal _value As String)
            mBody.Append("<" & _name & " " & _attribute & "=""" & XmlEscape(_value) & """>")
        End Sub

        ''' <summary>
        ''' Writes one element; the value is XML-escaped and an empty value is written too.
        ''' </summary>
        Public Sub CreateElement(ByVal _name As String, ByVal _value As String)
            mBody.Append("<" & _name & ">" & XmlEscape(_value) & "</" & _name & ">")
        End Sub

        Public Sub EndAggregate(ByVal _name As String)
            mBody.Append("</" & _name & ">")
        End Sub

        ''' <summary>
        ''' Writes a {_filterType}DateRangeFilter: "Txn" and "Transaction" filter on FromTxnDate/ToTxnDate,
        ''' "Modified" and "TransactionModified" on FromModifiedDate/ToModifiedDate. With NoDateFilter
        ''' (0) the given dates are written, empty or "0001-01-01T00:00:00" ones left out; any other
        ''' macro is written as DateMacro.
        ''' </summary>
        Public Sub AddDateFilter(ByVal _filterType As String, ByVal _fromDate As String, ByVal _toDate As String, ByVal _dateMacro As Integer)
            Dim modified As Boolean = _filterType.EndsWith("Modified")
            OpenAggregateOnly(_filterType & "DateRangeFilter")
            If _dateMacro = Enumerations.qbDateMacro.NoDateFilter Then
                If _fromDate <> "" And _fromDate <> "0001-01-01T00:00:00" Then
                    If modified Then CreateElement("FromModifiedDate", _fromDate) Else CreateElement("FromTxnDate", QBFormatDate(_fromDate))
                End If
                If _toDate <> "" And _toDate <> "0001-01-01T00:00:00" Then
                    If modified Then CreateElement("ToModifiedDate", _toDate) Else CreateElement("ToTxnDate", QBFormatDate(_toDate))
                End If
            Else
                CreateElement("DateMacro", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbDateMacro).GetEnumXMLtagByCode(_dateMacro))
            End If
            EndAggregate(_filterType & "DateRangeFilter")
        End Sub

        ''' <summary>
        ''' A date as qbXML writes it (yyyy-MM-dd); "" when the text is empty or not a date.
        ''' </summary>
        Public Function QBFormatDate(ByVal _date As String) As String
            Dim d As Date
            If _date = "" OrElse Not Date.TryParse(_date, d) Then Return ""
            Return d.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function QBFormatDateTime(ByVal _date As Date) As String
            Return _date.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function QBFormatBoolean(ByVal _value As Boolean) As String
            If _value Then Return "true"
            Return "false"
        End Function

        Public Function QBFormatDecimal(ByVal _value As Decimal) As String
            Return _value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' An amount: two decimals.
        ''' </summary>
        Public Function QBFormatDecimalTotal(ByVal _value As Decimal) As String
            Return _value.ToString("0.00", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' A price or rate: up to five decimals.
        ''' </summary>
        Public Function QBFormatPrice(ByVal _value As Decimal) As String
            Return _value.ToString("0.00###", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' The whole request message: the body in its QBXML envelope.
        ''' </summary>
        Public Function GetXmlRequest() As String
            Return "<?xml version=""1.0"" encoding=""utf-8""?><?qbxml version=""" & gQBXmlVersion & """?>" &
                "<QBXML><QBXMLMsgsRq onError=""stopOnError"">" & mBody.ToString & "</QBXMLMsgsRq></QBXML>"
        End Function

        ''' <summary>
        ''' Sends the request over the open session and returns QuickBooks' response. On a failure
        ''' the message goes to gResponseQBError (emptied by each send) and "" is returned.
        ''' </summary>
        Public Function NewSendRequest() As String
            gResponseQBError = ""
            Try
                Return gmyRqPro.ProcessRequest(gTicket, GetXmlRequest())
            Catch ex As Exception
                gResponseQBError = ex.Message
                glog.LogEntry(gError, ex.Message & ". Method: NewSendRequest", gMyName, False)
                Return ""
            End Try
        End Function

        Private Function XmlEscape(ByVal _value As String) As String
            If _value Is Nothing Then Return ""
            Return Security.SecurityElement.Escape(_value)
        End Function

    End Class

End Module
