' Holds one currency record as strings, loads it from a database row, checks it and turns it into
' request XML. SetDataFromDB fills the fields and stores the ListID in the shared gIDKEYUpdating,
' which every error handler in the class then reports. The CheckBeforeSend methods return an empty
' string when an add or a modify has the fields it needs. The BuildXml methods append elements to
' the shared gXmlBuilder. An empty string in any field means the value is absent, so it fails a
' presence check and is not written.
Imports SDKDatabase

Public Class Currency

    ''' <summary>
    ''' Every field is a String. Column values that are not strings are converted when they are
    ''' assigned, so an empty string is the only marker for a value that was not provided.
    ''' </summary>
    Public ListID, TimeCreated, TimeModified, EditSequence As String
    Public Name As String
    Public IsActive As String
    Public CurrencyCode As String
    Public ThousandSeparator As String
    Public ThousandSeparatorGrouping As String
    Public DecimalPlaces As String
    Public DecimalSeparator As String
    Public IsUserDefinedCurrency As String
    Public ExchangeRate As String
    Public AsOfDate As String
    Public UserData As String
    Public Operation As String
    ''' <summary>
    ''' Starting every field as an empty string means a record that was never loaded fails both
    ''' checks, and both builders write nothing for it.
    ''' </summary>
    Sub New()
        ListID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        Name = ""
        IsActive = ""
        CurrencyCode = ""
        ThousandSeparator = ""
        ThousandSeparatorGrouping = ""
        DecimalPlaces = ""
        DecimalSeparator = ""
        IsUserDefinedCurrency = ""
        ExchangeRate = ""
        AsOfDate = ""
        UserData = ""
        Operation = ""
    End Sub

    ''' <summary>
    ''' Reads each column by name from the late-bound row dr and maps DBNull to an empty string. A
    ''' missing column or a failed conversion jumps to the handler. Fields after that point keep
    ''' their previous values, so the object can be left half filled. The error is logged and passed
    ''' to NewError rather than rethrown.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr.Item("ListID")) Then
                Me.ListID = ""
            Else
                Me.ListID = dr.Item("ListID")
            End If
            ' This is set right after ListID so that any later failure, here or in the check and
            ' build methods, is reported with this record's key. If reading ListID itself fails,
            ' the previous record's key is reported instead.
            gIDKEYUpdating = Me.ListID

            If IsDBNull(dr.Item("TimeCreated")) Then
                Me.TimeCreated = ""
            Else
                Me.TimeCreated = dr.Item("TimeCreated")
            End If

            If IsDBNull(dr.Item("TimeModified")) Then
                Me.TimeModified = ""
            Else
                Me.TimeModified = dr.Item("TimeModified")
            End If

            If IsDBNull(dr.Item("EditSequence")) Then
                Me.EditSequence = ""
            Else
                Me.EditSequence = dr.Item("EditSequence")
            End If

            If IsDBNull(dr.Item("Name")) Then
                Me.Name = ""
            Else
                Me.Name = dr.Item("Name")
            End If

            If IsDBNull(dr.Item("IsActive")) Then
                Me.IsActive = ""
            Else
                Me.IsActive = dr.Item("IsActive")
            End If

            If IsDBNull(dr.Item("CurrencyCode")) Then
                Me.CurrencyCode = ""
            Else
                Me.CurrencyCode = dr.Item("CurrencyCode")
            End If

            If IsDBNull(dr.Item("ThousandSeparator")) Then
                Me.ThousandSeparator = ""
            Else
                Me.ThousandSeparator = dr.Item("ThousandSeparator")
            End If

            If IsDBNull(dr.Item("ThousandSeparatorGrouping")) Then
                Me.ThousandSeparatorGrouping = ""
            Else
                Me.ThousandSeparatorGrouping = dr.Item("ThousandSeparatorGrouping")
            End If

            If IsDBNull(dr.Item("DecimalPlaces")) Then
                Me.DecimalPlaces = ""
            Else
                Me.DecimalPlaces = dr.Item("DecimalPlaces")
            End If

            If IsDBNull(dr.Item("DecimalSeparator")) Then
                Me.DecimalSeparator = ""
            Else
                Me.DecimalSeparator = dr.Item("DecimalSeparator")
            End If

            If IsDBNull(dr.Item("IsUserDefinedCurrency")) Then
                Me.IsUserDefinedCurrency = ""
            Else
                Me.IsUserDefinedCurrency = dr.Item("IsUserDefinedCurrency")
            End If

            If IsDBNull(dr.Item("ExchangeRate")) Then
                Me.ExchangeRate = ""
            Else
                Me.ExchangeRate = dr.Item("ExchangeRate")
            End If

            If IsDBNull(dr.Item("AsOfDate")) Then
                Me.AsOfDate = ""
            Else
                Me.AsOfDate = dr.Item("AsOfDate")
            End If

            If IsDBNull(dr.Item("UserData")) Then
                Me.UserData = ""
            Else
                Me.UserData = dr.Item("UserData")
            End If

            If IsDBNull(dr.Item("Operation")) Then
                Me.Operation = ""
            Else
                ' Only Operation is lowercased, so a stored Add or MODIFY becomes add or modify.
                Me.Operation = LCase(dr.Item("Operation"))
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Currency: " & gIDKEYUpdating, gMyName)
            NewError("Currency", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns all problems joined with no separator, and an empty result means Name and
    ''' CurrencyCode are both set. With both empty, the caller gets the two sentences back to back.
    ''' On an exception the exception message is returned instead of an empty string.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        'To add a Currency record, you need to enter a name and a CurrencyCode
        Try
            Dim errmess As String
            errmess = ""
            If Me.Name = "" Then errmess = errmess & "To add a Currency record, you need to enter a name."
            If Me.CurrencyCode = "" Then errmess = errmess & "To add a Currency record, you need to enter a CurrencyCode."
            Return errmess
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Currency: " & gIDKEYUpdating, gMyName)
            NewError("Currency", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Uses the same contract as the add check, but a modify must carry the ListID and EditSequence
    ''' read from the database. A blank Name or CurrencyCode passes here, because the builder simply
    ''' leaves those elements out.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        'To update a Currency record, you need to provide the ListID and the EditSequence
        Try
            Dim errmess As String
            errmess = ""
            If Me.ListID = "" Then
                errmess = errmess & "To update a Currency record, you have to provide a valid ListID."
            End If
            If Me.EditSequence = "" Then
                errmess = errmess & "To update a Currency record, you have to provide a valid EditSequence."
            End If
            Return errmess
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Currency: " & gIDKEYUpdating, gMyName)
            NewError("Currency", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends add-request child elements to the shared gXmlBuilder in a fixed order. No enclosing
    ''' request element is opened or closed here. Returns an empty string on success or the
    ''' exception message on failure.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                ' IsActive is passed through QBFormatBoolean before it is written, rather than
                ' copied as stored.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If Me.CurrencyCode <> "" Then .CreateElement("CurrencyCode", Me.CurrencyCode)
                ' Add in a aggregate if we need that.
                If Me.ThousandSeparator <> "" Or Me.ThousandSeparatorGrouping <> "" Or Me.DecimalPlaces <> "" Or Me.DecimalSeparator <> "" Then
                    ' The CurrencyFormat aggregate is opened only when at least one of its four
                    ' fields is set, so an empty aggregate is never written. For example, with
                    ' only DecimalPlaces set to 2, the output is CurrencyFormat wrapping just
                    ' DecimalPlaces.
                    .OpenAggregateOnly("CurrencyFormat", "", "", "")
                    If Me.ThousandSeparator <> "" Then .CreateElement("ThousandSeparator", Me.ThousandSeparator)
                    If Me.ThousandSeparatorGrouping <> "" Then .CreateElement("ThousandSeparatorGrouping", Me.ThousandSeparatorGrouping)
                    If Me.DecimalPlaces <> "" Then .CreateElement("DecimalPlaces", Me.DecimalPlaces)
                    If Me.DecimalSeparator <> "" Then .CreateElement("DecimalSeparator", Me.DecimalSeparator)
                    ' The open and the close sit inside the same condition, which keeps them
                    ' balanced.
                    .EndAggregate("CurrencyFormat")
                End If
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Currency: " & gIDKEYUpdating, gMyName)
            NewError("Currency", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Mirrors BuildXml_AddRq but first writes ListID and EditSequence, which identify the record
    ''' being changed. The remaining elements follow in the same order and under the same rule of
    ''' leaving out empty values.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                If Me.ListID <> "" Then .CreateElement("ListID", Me.ListID)
                If Me.EditSequence <> "" Then .CreateElement("EditSequence", Me.EditSequence)
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If Me.CurrencyCode <> "" Then .CreateElement("CurrencyCode", Me.CurrencyCode)
                ' Add in a aggregate if we need that.
                If Me.ThousandSeparator <> "" Or Me.ThousandSeparatorGrouping <> "" Or Me.DecimalPlaces <> "" Or Me.DecimalSeparator <> "" Then
                    .OpenAggregateOnly("CurrencyFormat", "", "", "")
                    If Me.ThousandSeparator <> "" Then .CreateElement("ThousandSeparator", Me.ThousandSeparator)
                    If Me.ThousandSeparatorGrouping <> "" Then .CreateElement("ThousandSeparatorGrouping", Me.ThousandSeparatorGrouping)
                    If Me.DecimalPlaces <> "" Then .CreateElement("DecimalPlaces", Me.DecimalPlaces)
                    If Me.DecimalSeparator <> "" Then .CreateElement("DecimalSeparator", Me.DecimalSeparator)
                    .EndAggregate("CurrencyFormat")
                End If
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Currency:" & gIDKEYUpdating, gMyName)
            NewError("Currency", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
