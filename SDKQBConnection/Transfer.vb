' Holds one transfer transaction as strings, loads it from a database row, validates it and writes
' its fields as request elements into the shared gXmlBuilder. SetDataFromDB must run first: it
' fills the fields that every later method reads, and it sets the global gIDKEYUpdating that all
' error messages quote. A caller then runs CheckBeforeSend_AddRq or CheckBeforeSend_ModRq and, on
' an empty result, the matching BuildXml method. The build methods write only the inner elements,
' never an enclosing request element. Every method catches its own exceptions, logs them through
' glog and NewError, and reports failure only through its return value, or not at all for
' SetDataFromDB.
Imports System.Windows.Forms
Imports System.Xml
Imports Enumerations
Imports SDKDatabase
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices.Marshal

Public Class Transfer
    ''' <summary>
    ''' Every field is a String, and an empty string means "not supplied". The build methods skip
    ''' empty fields, so a blank value is left out of the request rather than sent as an empty
    ''' element.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public TxnDate As String = "" 'Default=[Sys:CurrentDateMMDDYYYY]
    Public TransferFromAccountRef_ListID As String = "" 'Required - XML Element is required if ancestor aggregates are being added.
    Public TransferFromAccountRef_FullName As String = "" 'Required - XML Element is required if ancestor aggregates are being added.
    Public FromAccountBalance As String = ""
    Public TransferToAccountRef_ListID As String = "" 'Required - XML Element is required if ancestor aggregates are being added.
    Public TransferToAccountRef_FullName As String = "" 'Required - XML Element is required if ancestor aggregates are being added.
    Public ToAccountBalance As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public Amount As String = ""
    Public Memo As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Stored in lower case by SetDataFromDB, so any comparison against it must use lower-case
    ''' text.
    ''' </summary>
    Public Operation As String = "" 'Database String

    ''' <summary>
    ''' dr is late-bound, so each dr.Item(name) call is resolved at run time, and a missing column
    ''' throws only when it is reached. A DBNull column becomes "". Any other value is turned into a
    ''' String by Visual Basic's implicit conversion. If a column lookup fails, the fields before it
    ''' hold the new values and the fields after it keep whatever they held before, so an instance
    ''' reused across rows can mix data from two rows.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try


            'Assign Data from Database
            If IsDBNull(dr.Item("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr.Item("TxnID")
            End If
            ' Set as soon as TxnID is known, so an error later in this method, or in the check and
            ' build methods, is logged against this transaction. A null TxnID leaves the key as
            ' "".
            gIDKEYUpdating = TxnID

            If IsDBNull(dr.Item("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr.Item("TimeCreated")
            End If

            If IsDBNull(dr.Item("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr.Item("TimeModified")
            End If

            If IsDBNull(dr.Item("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr.Item("EditSequence")
            End If

            If IsDBNull(dr.Item("TxnNumber")) Then
                TxnNumber = ""
            Else
                TxnNumber = dr.Item("TxnNumber")
            End If

            If IsDBNull(dr.Item("TxnDate")) Then
                TxnDate = ""
            Else
                TxnDate = dr.Item("TxnDate")
            End If

            If IsDBNull(dr.Item("TransferFromAccountRef_ListID")) Then
                TransferFromAccountRef_ListID = ""
            Else
                TransferFromAccountRef_ListID = dr.Item("TransferFromAccountRef_ListID")
            End If

            If IsDBNull(dr.Item("TransferFromAccountRef_FullName")) Then
                TransferFromAccountRef_FullName = ""
            Else
                TransferFromAccountRef_FullName = dr.Item("TransferFromAccountRef_FullName")
            End If

            If IsDBNull(dr.Item("TransferToAccountRef_ListID")) Then
                TransferToAccountRef_ListID = ""
            Else
                TransferToAccountRef_ListID = dr.Item("TransferToAccountRef_ListID")
            End If

            If IsDBNull(dr.Item("TransferToAccountRef_FullName")) Then
                TransferToAccountRef_FullName = ""
            Else
                TransferToAccountRef_FullName = dr.Item("TransferToAccountRef_FullName")
            End If

            ' FromAccountBalance is not read here, but ToAccountBalance is. Neither balance is
            ' written by the build methods.
            If IsDBNull(dr.Item("ToAccountBalance")) Then
                ToAccountBalance = ""
            Else
                ToAccountBalance = dr.Item("ToAccountBalance")
            End If

            If IsDBNull(dr.Item("ClassRef_ListID")) Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr.Item("ClassRef_ListID")
            End If

            If IsDBNull(dr.Item("ClassRef_FullName")) Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr.Item("ClassRef_FullName")
            End If

            If IsDBNull(dr.Item("Amount")) Then
                Amount = ""
            Else
                Amount = dr.Item("Amount")
            End If

            If IsDBNull(dr.Item("Memo")) Then
                Memo = ""
            Else
                Memo = dr.Item("Memo")
            End If

            If IsDBNull(dr.Item("UserData")) Then
                UserData = ""
            Else
                UserData = dr.Item("UserData")
            End If

            If IsDBNull(dr.Item("Operation")) Then
                Operation = ""
            Else
                ' LCase normalises the value, so "Add" and "ADD" are both stored as "add".
                Operation = LCase(dr.Item("Operation"))
            End If

        Catch ex As Exception
            ' The error is recorded but not rethrown, so the caller continues with a partly filled
            ' object and cannot tell from the call that it failed.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Transfer: " & gIDKEYUpdating, gMyName, False)
            NewError("Transfer", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Runs no checks and returns "". By the convention of CheckBeforeSend_ModRq, an empty result
    ''' means the record may be sent.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            'Check Data to send
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Transfer: " & gIDKEYUpdating, gMyName, False)
            NewError("Transfer", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Each failed check appends its message with no separator. For example, if both TxnID and
    ''' EditSequence are empty, the result is the two sentences run together. An empty return means
    ''' both values are present.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim tempCheck As String = ""

            ' These two checks matter because BuildXml_ModRq writes TxnID and EditSequence only
            ' when they are non-empty. Without this check, a modify request could be built with
            ' neither value.
            If TxnID = "" Then
                tempCheck = tempCheck & "To update a Transfer record, you have to provide a valid TxnID."
            End If

            If EditSequence = "" Then
                tempCheck = tempCheck & "To update a Transfer record, you have to provide a valid EditSequence."
            End If

            Return tempCheck

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Transfer: " & gIDKEYUpdating, gMyName, False)
            NewError("Transfer", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes the elements in a fixed order: TxnDate, TransferFromAccountRef, TransferToAccountRef,
    ''' ClassRef, Amount, Memo. Moving a block changes the order of the output. It returns "" on
    ''' success, or the exception message on failure. Elements written before a failure stay in
    ''' gXmlBuilder, because nothing here removes them.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder

                'Required Fields
                'The whole node is required
                'Add aggregate
                'TransferFromAccountRef
                'Either ListID or Fullname are required
                'if either are missing, elements list aggregate cannot be included in the list of fields added
                'TransferToAccountRef
                'Either ListID or Fullname are required
                'if either are missing, elements list aggregate cannot be included in the list of fields added
                'XML Elements

                'TxnDate
                'Default: [Sys:CurrentDateMMDDYYYY]
                'Optional
                If TxnDate <> "" Then
                    ' The date is formatted twice: once as a test and once for output. If the
                    ' formatter yields "" for the stored TxnDate, the element is left out silently
                    ' rather than raising an error.
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If

                'TransferFromAccountRef
                '*ListID
                '*Fullname

                'Required Aggregate
                'Required: Either ListID or FullName must be added
                'String100
                If TransferFromAccountRef_ListID <> "" Or TransferFromAccountRef_FullName <> "" Then
                    ' The aggregate is opened only when at least one of the two reference fields
                    ' is set, so an empty TransferFromAccountRef is never written. The same holds
                    ' for the other reference aggregates below. If both fields are empty, the
                    ' aggregate is left out, and nothing in this class reports it.
                    .OpenAggregateOnly("TransferFromAccountRef", "", "", "")
                    If TransferFromAccountRef_ListID <> "" Then
                        .CreateElement("ListID", TransferFromAccountRef_ListID)
                    End If

                    ' ListID takes precedence. FullName is written only when ListID is empty. For
                    ' example, with ListID "X" and FullName "Checking", only the ListID element is
                    ' written.
                    If TransferFromAccountRef_FullName <> "" And TransferFromAccountRef_ListID = "" Then
                        .CreateElement("FullName", TransferFromAccountRef_FullName)
                    End If

                    .EndAggregate("TransferFromAccountRef")
                End If

                'TransferToAccountRef
                '*ListID
                '*Fullname

                'Required Aggregate
                'Required: Either ListID or FullName must be added
                'String100
                If TransferToAccountRef_ListID <> "" Or TransferToAccountRef_FullName <> "" Then
                    ' Follows the same rules as the source account: the aggregate is written only
                    ' if one field is set, and ListID wins when both are present.
                    .OpenAggregateOnly("TransferToAccountRef", "", "", "")
                    If TransferToAccountRef_ListID <> "" Then
                        .CreateElement("ListID", TransferToAccountRef_ListID)
                    End If

                    If TransferToAccountRef_FullName <> "" And TransferToAccountRef_ListID = "" Then
                        .CreateElement("FullName", TransferToAccountRef_FullName)
                    End If
                    .EndAggregate("TransferToAccountRef")
                End If

                'ClassRef
                '*ListID
                '*Fullname

                'Optional Aggregate
                'Either ListID or FullName is required if this Aggregate is added
                'String100
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    ' The class reference is optional and follows the same rules: no aggregate
                    ' when both fields are empty, and FullName only when ListID is absent.
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then
                        .CreateElement("ListID", ClassRef_ListID)
                    End If

                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                        .CreateElement("FullName", ClassRef_FullName)
                    End If

                    .EndAggregate("ClassRef")
                End If

                'Amount
                'Optional
                If Amount <> "" Then
                    ' Decimal.Parse uses the current culture. For example, "1234.50" parses to
                    ' 1234.50 under a culture that uses a point as its decimal separator. Text
                    ' that is not numeric throws a FormatException. The Catch block turns it into
                    ' the return value, after the date and reference elements have already been
                    ' written.
                    .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                End If

                'Memo
                'Optional
                If Memo <> "" Then
                    ' The memo is written as given, with no length check or trimming.
                    .CreateElement("Memo", Memo)
                End If

            End With

            ' A successful build always returns "", so a non-empty return always comes from the
            ' Catch block.
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Transfer: " & gIDKEYUpdating, gMyName, False)
            NewError("Transfer", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds the same elements as BuildXml_AddRq, but first writes TxnID and EditSequence to
    ''' identify the record to change. Every element, including the two account references, is
    ''' written only when its value is present, so fields left blank are omitted from the modify
    ''' request.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder

                'XML Elements

                '*TxnID
                'Optional
                If TxnID <> "" Then
                    ' Written only when present. CheckBeforeSend_ModRq is what ensures that TxnID
                    ' and EditSequence are both non-empty before this runs.
                    .CreateElement("TxnID", TxnID)
                End If

                '*EditSequence
                'Optional
                If EditSequence <> "" Then
                    .CreateElement("EditSequence", EditSequence)
                End If

                'TxnDate
                'Optional
                If TxnDate <> "" Then
                    ' The date is handled as in BuildXml_AddRq: a TxnDate that formats to "" is
                    ' omitted without an error.
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If

                'TransferFromAccountRef
                '*ListID
                '*Fullname

                'Optional Aggregate
                'Required: Either ListID or FullName must be added
                'String100
                If TransferFromAccountRef_ListID <> "" Or TransferFromAccountRef_FullName <> "" Then
                    ' Here the aggregate is optional: leaving both fields empty omits it from the
                    ' modify request. When both fields are set, ListID is still preferred.
                    .OpenAggregateOnly("TransferFromAccountRef", "", "", "")
                    If TransferFromAccountRef_ListID <> "" Then
                        .CreateElement("ListID", TransferFromAccountRef_ListID)
                    End If

                    If TransferFromAccountRef_FullName <> "" And TransferFromAccountRef_ListID = "" Then
                        .CreateElement("FullName", TransferFromAccountRef_FullName)
                    End If

                    .EndAggregate("TransferFromAccountRef")
                End If

                'TransferToAccountRef
                '*ListID
                '*Fullname

                'Optional Aggregate
                'Required: Either ListID or FullName must be added
                'String100
                If TransferToAccountRef_ListID <> "" Or TransferToAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("TransferToAccountRef", "", "", "")
                    If TransferToAccountRef_ListID <> "" Then
                        .CreateElement("ListID", TransferToAccountRef_ListID)
                    End If

                    If TransferToAccountRef_FullName <> "" And TransferToAccountRef_ListID = "" Then
                        .CreateElement("FullName", TransferToAccountRef_FullName)
                    End If
                    .EndAggregate("TransferToAccountRef")
                End If

                'ClassRef
                '*ListID
                '*Fullname

                'Optional Aggregate
                'Either ListID or FullName is required if this Aggregate is added
                'String100
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then
                        .CreateElement("ListID", ClassRef_ListID)
                    End If

                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                        .CreateElement("FullName", ClassRef_FullName)
                    End If

                    .EndAggregate("ClassRef")
                End If

                'Amount
                'Optional
                If Amount <> "" Then
                    ' Parsing works as in BuildXml_AddRq. An Amount that is not numeric aborts the
                    ' build, leaves the elements already written in gXmlBuilder, and returns the
                    ' exception message.
                    .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                End If


                'Memo
                'Optional
                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If
            End With

            ' Returns "" on success. As in the add build, any non-empty return is an exception
            ' message.
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Transfer: " & gIDKEYUpdating, gMyName, False)
            NewError("Transfer", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function
End Class
