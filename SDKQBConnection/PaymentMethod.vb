Imports System


Public Class PaymentMethod
	'PaymentMethod Fields  ***OK****'CUSTOMIZE or modify w/ Customize.xls to add/remove fields
	Public ListID As String = "" 'sqltype=varchar(36)  'Req* 'NOT ON ADD
	Public TimeCreated As String = "" 'sqltype=datetime 'NOT ON ADD
	Public TimeModified As String = "" 'sqltype=datetime 'NOT ON ADD
	Public EditSequence As String = "" 'sqltype=varchar(16) 'Req* 'NOT ON ADD
	Public Name As String = "" 'sqltype=varchar(31)  'Req*
	Public IsActive As String = "" 'sqltype=bool 'NOT ON ADD
       Public PaymentMethodType As String = "" 'sqltype=varchar(27)  'Req* on ADD
       'ExtendedData
       Public UserData As String = "" 'for extended data
       'Local DB Specific Fields (Always local to your database, but you might send this info on add tran) 'NOT ON QB
       Public Operation As String = "" 'sqltype=varchar(15)  'NOT ON QB
       '✓✓✓✓Methods
       Public Sub SetDataFromDB(ByRef dr)
           ' A missing column throws partway through. Fields read before it hold the new row's
           ' values and later ones keep their old values.
           Try
               If (IsDBNull(dr("ListID"))) Then
                   ListID = ""
               Else
                   ListID = dr("ListID")
               End If
               ' Set straight after ListID is read so every later error log and record names this
               ' ListID. If reading ListID itself fails, they carry whatever value was set
               ' before.
               gIDKEYUpdating = ListID
               If (IsDBNull(dr("TimeCreated"))) Then
                   TimeCreated = ""
               Else
                   TimeCreated = dr("TimeCreated")
               End If
               If (IsDBNull(dr("TimeModified"))) Then
                   TimeModified = ""
               Else
                   TimeModified = dr("TimeModified")
               End If
               If (IsDBNull(dr("EditSequence"))) Then
                   EditSequence = ""
               Else
                   EditSequence = dr("EditSequence")
               End If
               If (IsDBNull(dr("Name"))) Then
                   Name = ""
               Else
                   Name = dr("Name")
               End If
               If (IsDBNull(dr("IsActive"))) Then
                   IsActive = ""
               Else
                   IsActive = dr("IsActive")
               End If
               If (IsDBNull(dr("PaymentMethodType"))) Then
                   PaymentMethodType = ""
               Else
                   PaymentMethodType = dr("PaymentMethodType")
               End If
               If (IsDBNull(dr("UserData"))) Then
                   UserData = ""
               Else
                   UserData = dr("UserData")
               End If
               If (IsDBNull(dr("Operation"))) Then
                   Operation = ""
               Else
                   ' Operation is kept in lower case whatever the row holds. A null becomes an
                   ' empty string.
                   Operation = LCase(dr("Operation"))
               End If
           Catch ex As Exception
               glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. PaymentMethod: " & gIDKEYUpdating, gMyName, False)
               NewError("PaymentMethod", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
           End Try
       End Sub
       ''' <summary>
       ''' Returns an empty string when the record may be added, otherwise the reason. A
       ''' whitespace-only Name still passes.
       ''' </summary>
       Public Function CheckBeforeSend_AddRq() As String
           Try
               Dim sout As String = ""
               If Name = "" Then
                   sout &= "To add a PaymentMethod record, you need to enter a name."
               End If
               Return sout
           Catch ex As Exception
               glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. PaymentMethod: " & gIDKEYUpdating, gMyName, False)
               NewError("PaymentMethod", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
               ' The exception text doubles as a non-empty failure result.
               Return ex.Message
           End Try
       End Function
	''' <summary>
	''' Writes only non-empty fields. ListID, EditSequence and the times are never sent on an
	''' add. Elements go out in call order.
	''' </summary>
	Public Function BuildXml_AddRq() As String
           Try
               With gXmlBuilder 'gXmlBuilder is an instance of XMLBLDR where Dim as String = CreateElement("XMLTag" , DataToBeSetIntoTag) Function will create XMLTag > DataToBeSetIntoTag < /XMLTag
                   If Name <> "" Then .CreateElement("Name", Name)
                   If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                   If PaymentMethodType <> "" Then .CreateElement("PaymentMethodType", PaymentMethodType)
               End With
               ' An empty string means success, matching CheckBeforeSend_AddRq.
               Return ""
           Catch ex As Exception
               glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. PaymentMethod: " & gIDKEYUpdating, gMyName, False)
               NewError("PaymentMethod", "BuildXmlAddRq", ex.Message, gIDKEYUpdating, Nothing)
               Return ex.Message
           End Try
       End Function
End Class
