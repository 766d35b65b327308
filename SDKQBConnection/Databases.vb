Imports System.Xml
Imports System.IO

'***************************************************************************************************************************************
'   Databases Collection Class
'
'   All Properties and Methods concerning the configured Databases
'
'***************************************************************************************************************************************
Public Class Databases

    ''' <summary>
    ''' Ordered list of entries. Save writes them in this order, MoveDatabasePosition reorders it,
    ''' and Load and UpdateDatabase replace it with a new list.
    ''' </summary>
    Public databases As List(Of Database)

    ''' <summary>
    ''' Added to each character code of passwords and override strings on Save and subtracted on
    ''' Load. Example: "A" (65) is saved as Chr(97), which is "a", and is read back as 65.
    ''' </summary>
    Private Const EncryptionFactor As Integer = 32

    Public Sub New()

        ' Starts empty, so Add and ItemExists work before any Load.
        databases = New List(Of Database)

    End Sub

    ''' <summary>
    ''' There is no duplicate check: a second Add with the same name appends another entry, and
    ''' ItemExists only ever returns the first.
    ''' </summary>
    Public Sub Add(ByVal _name As String)
        Dim dtb As New Database
        dtb.Name = _name
        databases.Add(dtb)
    End Sub

    ''' <summary>
    ''' Linear search that returns the first entry whose Name equals _name, or Nothing. Callers use
    ''' it both as a lookup and as an existence test.
    ''' </summary>
    Public Function ItemExists(ByVal _name As String) As Database
        Try
            For Each c In databases
                If c.Name = _name Then
                    Return c
                End If
            Next
            Return Nothing
        Catch ex As Exception
            glog.LogEntry(gError, "ItemExists:" & ex.Message, gMyName, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes the entry, then inserts it at an index of the shortened list. Example: moving A to 2
    ''' in [A, B, C] gives [B, C], then [B, C, A]. Errors are logged, not raised.
    ''' </summary>
    Public Sub MoveDatabasePosition(ByVal _DatabaseName As String, ByVal _ToPosition As Integer)
        Try
            Dim d As New Database
            d = ItemExists(_DatabaseName)

            databases.Remove(d)
            databases.Insert(_ToPosition, d)

        Catch ex As Exception
            glog.LogEntry(gError, "MoveDatabasePosition:" & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces every entry with a matching Name by the given object, at the same position. When no
    ''' name matches, the rebuilt list is unchanged and nothing is added. The field then refers to a
    ''' new list, so a reference taken earlier keeps the old contents.
    ''' </summary>
    Public Sub UpdateDatabase(_database As Database)
        Try

            Dim tmpDatabases As New List(Of Database)
            For Each deskt As Database In databases
                If deskt.Name <> _database.Name Then
                    tmpDatabases.Add(deskt)
                Else
                    tmpDatabases.Add(_database)
                End If
            Next
            databases = tmpDatabases

        Catch ex As Exception
            glog.LogEntry(gError, "UpdateDatabase:" & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites only the Databases section of an existing config file and keeps all other nodes. A
    ''' missing file means nothing is written. A missing /ConfigFile/Databases node makes the next
    ''' step throw, which is logged and leaves the file unchanged.
    ''' </summary>
    Public Sub Save(ByVal configFilePath As String)
        Try
            Dim doc As New XmlDocument()
            If System.IO.File.Exists(configFilePath) Then
                doc.Load(configFilePath)

                ' Get the Databases section
                Dim databasesSection As XmlNode = doc.DocumentElement.SelectSingleNode("/ConfigFile/Databases")

                ' Remove the existing Database entries before writing the current list
                Dim oldEntries As XmlNodeList = databasesSection.SelectNodes("Database")
                ' Every old Database element is removed, so entries deleted from the list
                ' disappear from the file and each remaining one is written once.
                For idx As Integer = oldEntries.Count - 1 To 0 Step -1
                    databasesSection.RemoveChild(oldEntries(idx))
                Next


                ' Each entry becomes one Database element whose child names match the tags Load
                ' looks for.
                For Each dt As Database In databases
                    ' Section for each Database
                    Dim DatabaseSection As XmlElement = doc.CreateElement("Database")

                    ' Section for each Database.Name
                    Dim nameSection As XmlElement = doc.CreateElement("Name")
                    nameSection.InnerText = dt.Name

                    Dim DbNameSection As XmlElement = doc.CreateElement("DbName")
                    DbNameSection.InnerText = dt.DbName

                    Dim NameAccessDBSection As XmlElement = doc.CreateElement("NameAccessDB")
                    NameAccessDBSection.InnerText = dt.NameAccessDB

                    Dim DbServerSection As XmlElement = doc.CreateElement("DbServer")
                    DbServerSection.InnerText = dt.DbServer

                    Dim DbFormatSection As XmlElement = doc.CreateElement("DbFormat")
                    DbFormatSection.InnerText = dt.DbFormat

                    Dim DbUserSection As XmlElement = doc.CreateElement("DbUser")
                    DbUserSection.InnerText = dt.DbUser

                    Dim DbPasswordSection As XmlElement
                    Dim p As String = ""
                    ' Each password character is shifted up by EncryptionFactor before writing,
                    ' and Load shifts it back down.
                    For Each i As String In dt.DbPassword
                        p = p & Chr(Asc(i) + EncryptionFactor)
                    Next
                    DbPasswordSection = doc.CreateElement("DbPassword")
                    DbPasswordSection.InnerText = p

                    Dim DbPortSection As XmlElement = doc.CreateElement("DbPort")
                    DbPortSection.InnerText = dt.DbPort

                    Dim IntegratedSecuritSection As XmlElement = doc.CreateElement("IntegratedSecurity")
                    ' CStr of a Boolean writes "True" or "False", which CBool accepts on Load.
                    IntegratedSecuritSection.InnerText = CStr(dt.IntegratedSecurity)

                    Dim OracleSIDSection As XmlElement = doc.CreateElement("OracleSID")
                    OracleSIDSection.InnerText = dt.OracleSID

                    Dim DBTimeoutSection As XmlElement = doc.CreateElement("DBTimeout")
                    ' CStr uses the current culture, as does CDec on Load, so the value reads back
                    ' under the same culture settings.
                    DBTimeoutSection.InnerText = CStr(dt.DBTimeout)

                    Dim OverwriteConnectionStringSection As XmlElement
                    p = ""
                    ' Gets the same shift as the password, since an override string can embed
                    ' credentials.
                    For Each i As String In dt.OverwriteConnectionString
                        p = p & Chr(Asc(i) + EncryptionFactor)
                    Next
                    OverwriteConnectionStringSection = doc.CreateElement("OverwriteConnectionString")
                    OverwriteConnectionStringSection.InnerText = p

                    Dim OverwriteSection As XmlElement = doc.CreateElement("Overwrite")
                    OverwriteSection.InnerText = CStr(dt.Overwrite)

                    Dim SDKDBVerSection As XmlElement = doc.CreateElement("SDKDBVer")
                    SDKDBVerSection.InnerText = CStr(dt.SDKDBVer)

                    Dim DbTypeSection As XmlElement = doc.CreateElement("DbType")
                    ' Stored as the enum's integer, so reordering the members of DatabaseType
                    ' would change what saved entries load as.
                    DbTypeSection.InnerText = CStr(CInt(dt.DbType))

                    ' Add the Databases section
                    DatabaseSection.AppendChild(nameSection)
                    ' This order fixes the layout inside each saved element. Load finds children
                    ' by name, so the order does not matter for reading.
                    DatabaseSection.AppendChild(DbNameSection)
                    DatabaseSection.AppendChild(NameAccessDBSection)

                    DatabaseSection.AppendChild(DbServerSection)
                    DatabaseSection.AppendChild(DbFormatSection)
                    DatabaseSection.AppendChild(DbUserSection)
                    DatabaseSection.AppendChild(DbPasswordSection)
                    DatabaseSection.AppendChild(DbPortSection)
                    DatabaseSection.AppendChild(IntegratedSecuritSection)
                    DatabaseSection.AppendChild(OracleSIDSection)
                    DatabaseSection.AppendChild(DBTimeoutSection)
                    DatabaseSection.AppendChild(OverwriteConnectionStringSection)
                    DatabaseSection.AppendChild(OverwriteSection)
                    DatabaseSection.AppendChild(SDKDBVerSection)
                    DatabaseSection.AppendChild(DbTypeSection)

                    ' Add to the Databases node
                    databasesSection.AppendChild(DatabaseSection)
                Next

                ' Writes back to the same path the document was loaded from.
                doc.Save(configFilePath)  'original config file written out again with changes
                doc.Clone()
            End If
        Catch ex As Exception
            ' Any failure is logged through glog and swallowed, so the caller gets no sign that
            ' the save did not happen.
            glog.LogEntry(gError, "Save:" & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' _DuplicateRecords is only ever set to True, never reset, so the caller must pass False to
    ''' learn whether this load skipped a repeated name.
    ''' </summary>
    Public Sub Load(ByVal configFilePath As String, Optional ByRef _DuplicateRecords As Boolean = False)
        Try
            ' A missing file leaves the current list untouched.
            If System.IO.File.Exists(configFilePath) Then


                Dim _doc As New XmlDocument()
                _doc.Load(configFilePath)
                Dim _nodelist As XmlNodeList

                _nodelist = _doc.DocumentElement.SelectNodes("/ConfigFile/Databases/Database")
                ' The list is replaced before reading, so ItemExists below sees only entries
                ' already taken from this file.
                databases = New List(Of Database)

                For Each _node As XmlNode In _nodelist
                    Dim dtb As New Database

                    If (_node.SelectSingleNode("Name") Is Nothing) = False Then
                        dtb.Name = _node.SelectSingleNode("Name").InnerText
                    Else
                        ' Entries without a Name element, or with an empty one, are dropped
                        ' because the name is the lookup key.
                        Continue For
                    End If

                    If dtb.Name = "" Then
                        Continue For
                    End If

                    'Check if record already exists
                    If (IsNothing(ItemExists(dtb.Name)) = False) Then
                        ' The first entry with a given name wins. Later ones are skipped and
                        ' flagged.
                        _DuplicateRecords = True
                        Continue For
                    End If


                    ' Missing child elements leave the Database defaults in place, so files with
                    ' fewer tags still load.
                    If (_node.SelectSingleNode("DbName") Is Nothing) = False Then
                        dtb.DbName = _node.SelectSingleNode("DbName").InnerText
                    End If
                    If (_node.SelectSingleNode("NameAccessDB") Is Nothing) = False Then
                        dtb.NameAccessDB = _node.SelectSingleNode("NameAccessDB").InnerText
                    End If

                    If (_node.SelectSingleNode("DbServer") Is Nothing) = False Then
                        dtb.DbServer = _node.SelectSingleNode("DbServer").InnerText
                    End If

                    If (_node.SelectSingleNode("DbFormat") Is Nothing) = False Then
                        dtb.DbFormat = _node.SelectSingleNode("DbFormat").InnerText
                    End If

                    If (_node.SelectSingleNode("DbUser") Is Nothing) = False Then
                        dtb.DbUser = _node.SelectSingleNode("DbUser").InnerText
                    End If

                    If (_node.SelectSingleNode("DbPassword") Is Nothing) = False Then
                        Dim p As String = ""
                        ' Reverses the upward shift made by Save. Text not written by Save is
                        ' shifted down just the same.
                        For Each i As String In _node.SelectSingleNode("DbPassword").InnerText
                            p = p & Chr(Asc(i) - EncryptionFactor)
                        Next
                        dtb.DbPassword = p
                    End If

                    If (_node.SelectSingleNode("DbPort") Is Nothing) = False Then
                        dtb.DbPort = _node.SelectSingleNode("DbPort").InnerText
                    End If
                    If (_node.SelectSingleNode("IntegratedSecurity") Is Nothing) = False Then
                        ' CBool, CDec, CLng and CInt throw on text they cannot parse. The
                        ' exception ends the loop, so the list keeps only the entries added before
                        ' the bad one.
                        dtb.IntegratedSecurity = CBool(_node.SelectSingleNode("IntegratedSecurity").InnerText)
                    End If

                    If (_node.SelectSingleNode("OracleSID") Is Nothing) = False Then
                        dtb.OracleSID = _node.SelectSingleNode("OracleSID").InnerText
                    End If
                    If (_node.SelectSingleNode("DBTimeout") Is Nothing) = False Then
                        dtb.DBTimeout = CDec(_node.SelectSingleNode("DBTimeout").InnerText)
                    End If

                    If (_node.SelectSingleNode("Overwrite") Is Nothing) = False Then
                        dtb.Overwrite = CBool(_node.SelectSingleNode("Overwrite").InnerText)
                    End If

                    If (_node.SelectSingleNode("SDKDBVer") Is Nothing) = False Then
                        dtb.SDKDBVer = CLng(_node.SelectSingleNode("SDKDBVer").InnerText)
                    End If

                    If (_node.SelectSingleNode("DbType") Is Nothing) = False Then
                        ' CType does not check that the integer is a defined DatabaseType member,
                        ' so an unknown number still loads and then gets an empty
                        ' ConnectionString.
                        dtb.DbType = CType(CInt(_node.SelectSingleNode("DbType").InnerText), Enumerations.DatabaseType)
                    End If


                    If (_node.SelectSingleNode("OverwriteConnectionString") Is Nothing) = False Then
                        Dim p As String = ""
                        For Each i As String In _node.SelectSingleNode("OverwriteConnectionString").InnerText
                            p = p & Chr(Asc(i) - EncryptionFactor)
                        Next
                        dtb.OverwriteConnectionString = p
                    End If
                    databases.Add(dtb)
                Next
            End If
        Catch ex As Exception
            ' Errors, including parse failures, are logged and not rethrown.
            glog.LogEntry(gError, "Load:" & ex.Message, gMyName, False)
        End Try
    End Sub

End Class
