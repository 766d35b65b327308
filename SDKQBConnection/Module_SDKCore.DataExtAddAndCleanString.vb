' Builds qbXML fragments in the shared builder gXmlBuilder, and cleans values and column names for
' a target database. BuildXmlTableHeaderDelRq replaces gXmlBuilder with a fresh builder and leaves
' two aggregates open for later calls to fill and close. BuildDataExtAdd does not create a
' builder: it appends to whatever gXmlBuilder already holds. It takes the custom field name either
' from the field text itself or from gDataExtDef by position. CorrectFieldName turns free text
' into a table or column name and, for columns only, asks WordReserved, which picks a
' reserved-word list by gDatabaseSchema.DbType. Every method except WordReserved catches its own
' exceptions and reports them through glog and NewError instead of letting them propagate.
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports Enumerations

Partial Public Module Module_SDKCore

#Region "Data Ext "

    ''' <summary>
    ''' Returns True only when a name was resolved and the elements were written. On a False return
    ''' nothing was appended, except when an exception arrives midway: elements already written then
    ''' stay in gXmlBuilder. The enclosing request must already be open in gXmlBuilder, because this
    ''' method neither opens nor closes it.
    ''' </summary>
    Public Function BuildDataExtAdd(_customField As String, _customFieldPosition As Integer, Optional ListDataExtType As String = "", Optional ListID As String = "", Optional FullName As String = "", Optional TxnDataExtType As String = "", Optional TxnID As String = "", Optional TxnLineID As String = "") As Boolean

        Try
            ' A field of "Null" is treated like an empty field, so no elements are written for it.
            If _customField = "" Or _customField = "Null" Then Return False

            Dim dataExtName As String = ""
            Dim dataExtValue As String = ""

            ' In named mode the field carries its own name, so "Color : Red" gives the name
            ' "Color" and the value "Red". A field without a colon leaves the name empty, and the
            ' method returns False at the name check below.
            If gPrintCustomFieldName Then
                If _customField.Contains(":") Then
                    Dim splitCustomField() As String = Split(Trim(_customField), ":")
                    dataExtName = Trim(splitCustomField(0))
                    ' Only the second piece is kept, so "Size:10:20" yields the value "10".
                    ' "Color:" yields an empty value, which later leaves out the DataExtValue
                    ' element.
                    If splitCustomField.Length > 1 Then
                        dataExtValue = Trim(splitCustomField(1))
                    End If
                End If
            Else
                ' In positional mode the whole field is the value, and the name comes from the
                ' field definitions at this position.
                Dim dataExtNamePos As Long = _customFieldPosition
                Dim dataExtType As String = ""

                ' The list type wins when both types are given, which matches the element choice
                ' further down. With neither type there is nothing to look the name up under, so
                ' the method returns False.
                If ListDataExtType <> "" Then
                    dataExtType = ListDataExtType
                ElseIf TxnDataExtType <> "" Then
                    dataExtType = TxnDataExtType
                Else
                    Return False
                End If

                ' Custom fields on a transaction line are looked up under "Item" instead of under
                ' the transaction type.
                If TxnLineID <> "" Then
                    dataExtName = gDataExtDef.GetCustomFieldNameByPosition(dataExtNamePos, "Item")
                Else
                    dataExtName = gDataExtDef.GetCustomFieldNameByPosition(dataExtNamePos, dataExtType)
                End If


                dataExtValue = _customField
            End If

            ' Catches both an unresolved positional lookup and a named field that had no colon.
            If dataExtName = "" Then
                Return False
            End If

            ' Lets a caller send a name with no value: "Null" becomes empty, and an empty value
            ' omits DataExtValue.
            If dataExtValue = "Null" Then
                dataExtValue = ""
            End If

            ' The elements are written in a fixed sequence: OwnerID 0, then DataExtName, then the
            ' object reference, then DataExtValue last.
            With gXmlBuilder

                .CreateElement("OwnerID", 0)
                .CreateElement("DataExtName", dataExtName)

                If ListDataExtType <> "" Then

                    .CreateElement("ListDataExtType", ListDataExtType)

                    .OpenAggregateOnly("ListObjRef", "", "", "")

                    ' ListID takes priority over FullName. If both are empty, the ListObjRef
                    ' aggregate is still written, with nothing inside it.
                    If ListID <> "" Then
                        .CreateElement("ListID", ListID)
                    ElseIf FullName <> "" Then
                        .CreateElement("FullName", FullName)
                    End If

                    .EndAggregate("ListObjRef")

                ElseIf TxnDataExtType <> "" Then

                    ' TxnID is written even when it is empty, unlike ListID and FullName above.
                    .CreateElement("TxnDataExtType", TxnDataExtType)
                    .CreateElement("TxnID", TxnID)

                    If TxnLineID <> "" Then
                        .CreateElement("TxnLineID", TxnLineID)
                    End If

                End If

                ' An empty value, including one that was "Null", leaves the DataExtValue element
                ' out entirely.
                If dataExtValue <> "" Then
                    .CreateElement("DataExtValue", dataExtValue)
                End If

            End With

            Return True

        Catch ex As Exception
            ' After logging, the caller gets False, the same result as a field that was skipped.
            glog.LogEntry(gError, ex.Message & ". Method: BuildDataExtAdd", gMyName, False)
            NewError("ModuleDLL", "BuildDataExtAdd", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Starts a new delete request. For example, "Customer" and 3 give an open CustomerDelRq
    ''' carrying requestID "3", with an open CustomerDel inside it. Whatever gXmlBuilder held before
    ''' is discarded, because a new instance replaces it. Both aggregates are left open for the
    ''' caller to add elements and close.
    ''' </summary>
    Public Sub BuildXmlTableHeaderDelRq(_tableNameQB As String, _requestID As Integer)
        Try

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregate(_tableNameQB & "DelRq", "requestID", _requestID.ToString)
                .OpenAggregateOnly(_tableNameQB & "Del", "", "", "")
            End With

        Catch ex As Exception
            ' Nothing is returned to signal the failure, and gXmlBuilder may be left as a partly
            ' built new instance.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlTableHeaderDelRq.", gMyName, False)
            NewError(_tableNameQB, "BuildXmlTableHeaderDelRq", ex.Message, "", Nothing)
        End Try
    End Sub

#Region "Clean String"

    ''' <summary>
    ''' Three character codes become an apostrophe. Then every character that the current ANSI code
    ''' page cannot hold becomes a space, while a real question mark is kept. If an exception is
    ''' caught, there is no Return in the Catch, so the function yields Nothing.
    ''' </summary>
    Public Function FilterField(s As String) As String

        Try
            Dim tempX1 As String

            ' Chr maps these codes through the system ANSI code page, so the characters matched
            ' depend on that page.
            tempX1 = Replace(s, Chr(144), "'")
            tempX1 = Replace(tempX1, Chr(145), "'")
            tempX1 = Replace(tempX1, Chr(180), "'")
            s = tempX1
            ' The buffer is reset so that it can collect the output of the loop. Empty input skips
            ' the loop and returns "".
            tempX1 = ""

            Dim i As Integer
            For i = 1 To Len(s)

                ' Asc converts through the ANSI code page, where a character with no mapping comes
                ' back as 63. AscW gives the true code, so only a real "?" is 63 for both. For
                ' example, "a?b" keeps its "?", while a character outside the page turns into a
                ' space.
                If Asc(Mid(s, i, 1)) = 63 Then
                    If AscW(Mid(s, i, 1)) <> 63 Then
                        tempX1 = tempX1 + " "
                    Else
                        tempX1 = tempX1 + "?"
                    End If
                Else
                    tempX1 = tempX1 + Mid(s, i, 1)
                End If
            Next i

            Return tempX1
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: FilterField", gMyName, False)
            NewError("ModuleDLL", "FilterField", ex.Message, "", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Removes hyphens only, so "12-34-5" becomes "12345". No return type is declared, so the
    ''' result is an Object. A caught exception makes it return Nothing.
    ''' </summary>
    Public Function DeleteSpecialCharacters(_value As String)
        Try

            Dim temp As String = _value

            temp = Replace(temp, "-", "")

            Return temp

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteSpecialCharacters", gMyName, False)
            NewError("ModuleDLL", "CorrectFieldName", ex.Message, "", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Returns a name usable as a table or column. "% Unit Cost (US$)" gives "PER_UnitCostUS", "1st
    ''' Qtr" gives "Col_1stQtr", and "Order" as a column on SQL Server gives "Col_Order". A caught
    ''' exception makes it return Nothing.
    ''' </summary>
    Public Function CorrectFieldName(_value As String, _tableName As Boolean, Optional _colValue As String = "") As String

        Dim i As Integer
        Dim tempChar As String
        Dim Ret As String = ""
        ' "#" is dropped, just like the punctuation in the filter below.
        Const ReplaceChar = "#"

        Try

            ' A non-empty _colValue replaces _value entirely. If _value is Nothing and no
            ' _colValue is given, Trim throws, and the catch makes the function return Nothing.
            If _colValue <> "" Then
                _value = _colValue.Trim
            Else
                _value = _value.Trim
            End If

            For i = 1 To Len(_value)
                tempChar = Mid(_value, i, 1)
                ' Spaces, slashes, periods, semicolons, colons, apostrophes, commas, asterisks and
                ' ampersands are dropped outright. They never reach the mapping below.
                If tempChar <> " " And tempChar <> "/" And tempChar <> "." And tempChar <> ";" And tempChar <> ":" And tempChar <> "'" And tempChar <> "," And tempChar <> "*" And tempChar <> "&" Then
                    If tempChar <> ReplaceChar Then
                        ' Of the characters left, $, -, (, ) and ? are removed, while %, > and <
                        ' become PER_, GT_ and LT_. For example, "<5" becomes "LT_5". Every other
                        ' character is copied unchanged.
                        If tempChar = "$" Then tempChar = ""
                        If tempChar = "%" Then tempChar = "PER_"
                        If tempChar = "-" Then tempChar = ""
                        If tempChar = ">" Then tempChar = "GT_"
                        If tempChar = "<" Then tempChar = "LT_"
                        If tempChar = "(" Then tempChar = ""
                        If tempChar = ")" Then tempChar = ""
                        If tempChar = "?" Then tempChar = ""
                        If tempChar = "&" Then tempChar = "AND"
                        If Ret = "" Then Ret = tempChar Else Ret &= tempChar
                    End If
                End If
            Next i

            ' A name that begins with a digit gets the prefix Col_. An empty result has an empty
            ' first character, which is not numeric, so empty input comes back as "".
            Dim temp As String = Left(Ret, 1)
            If IsNumeric(temp) Then Ret = "Col_" & Ret

            Ret = Trim(Ret)

            ' Only column names are checked against reserved words; table names pass through
            ' unchanged. WordReserved returns "True" or "False" as a String, and the If converts
            ' that back to a Boolean.
            If Not _tableName Then
                If WordReserved(Ret) Then
                    Ret = "Col_" & Ret
                End If
            End If

            Return Ret

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CorrectFieldName", gMyName, False)
            NewError("ModuleDLL", "CorrectFieldName", ex.Message, "", Nothing)
        End Try

    End Function

    ''' <summary>
    ''' The check depends on gDatabaseSchema being set, since the word list is chosen by its DbType.
    ''' Names are upper-cased and matched against whole words of the list.
    ''' </summary>
    Public Function WordReserved(ByRef _nameCorrected As String) As String

        ' The general list, used for both SQL Server and Azure. The double space after CONVERT
        ' yields an empty entry, which the split later drops.
        Const ReservedWord = "AABORT ABS ABSOLUTE ACCESS ACTION ADA ADD ADMIN AFTER " &
                         "AGGREGATE ALIAS ALL ALLOCATE ALSO ALTER ALWAYS ANALYSE ANALYZE AND ANY " &
                         "ARE ARRAY AS ASC ASENSITIVE ASSERTION ASSIGNMENT ASYMMETRIC AT ATOMIC " &
                         "ATTRIBUTE ATTRIBUTES AUDIT AUTHORIZATION AUTO_INCREMENT AVG AVG_ROW_LENGTH " &
                         "BACKUP BACKWARD BEFORE BEGIN BERNOULLI BETWEEN BIGINT BINARY BIT BIT_LENGTH " &
                         "BITVAR BLOB BOOL BOOLEAN BOTH BREADTH BREAK BROWSE BULK BY CACHE CALL CALLED " &
                         "CARDINALITY CASCADE CASCADED CASE CAST CATALOG CATALOG_NAME CEIL CEILING " &
                         "CHAIN CHANGE CHAR CHAR_LENGTH CHARACTER CHARACTER_LENGTH CHARACTER_SET_CATALOG " &
                         "CHARACTER_SET_NAME CHARACTER_SET_SCHEMA CHARACTERISTICS CHARACTERS CHECK " &
                         "CHECKED CHECKPOINT CHECKSUM CLASS CLASS_ORIGIN CLOB CLOSE CLUSTER CLUSTERED " &
                         "COALESCE COBOL COLLATE COLLATION COLLATION_CATALOG COLLATION_NAME COLLATION_SCHEMA " &
                         "COLLECT COLUMN COLUMN_NAME COLUMNS COMMAND_FUNCTION COMMAND_FUNCTION_CODE " &
                         "COMMENT COMMIT COMMITTED COMPLETION COMPRESS COMPUTE CONDITION CONDITION_NUMBER " &
                         "CONNECT CONNECTION CONNECTION_NAME CONSTRAINT CONSTRAINT_CATALOG CONSTRAINT_NAME " &
                         "CONSTRAINT_SCHEMA CONSTRAINTS CONSTRUCTOR CONTAINS CONTAINSTABLE CONTINUE CONVERSION " &
                         "CONVERT  COPY CORR CORRESPONDING COUNT COVAR_POP COVAR_SAMP CREATE CREATEDB " &
                         "CREATEROLE CREATEUSER CROSS CSV CUBE CUME_DIST CURRENT CURRENT_DATE " &
                         "CURRENT_DEFAULT_TRANSFORM_GROUP CURRENT_PATH CURRENT_ROLE CURRENT_TIME " &
                         "CURRENT_TIMESTAMP CURRENT_TRANSFORM_GROUP_FOR_TYPE CURRENT_USER CURSOR " &
                         "CURSOR_NAME CYCLE DATA DATABASE DATABASES DATE DATETIME DATETIME_INTERVAL_CODE " &
                         "DATETIME_INTERVAL_PRECISION DAY DAY_HOUR DAY_MICROSECOND DAY_MINUTE DAY_SECOND " &
                         "DAYOFMONTH DAYOFWEEK DAYOFYEAR DBCC DEALLOCATE DEC DECIMAL DECLARE DEFAULT " &
                         "DEFAULTS DEFERRABLE DEFERRED DEFINED DEFINER DEGREE DELAY_KEY_WRITE DELAYED " &
                         "DELETE DELIMITER DELIMITERS DENSE_RANK DENY DEPTH DEREF DERIVED DESC DESCRIBE " &
                         "DESCRIPTOR DESTROY DESTRUCTOR DETERMINISTIC DIAGNOSTICS DICTIONARY DISABLE " &
                         "DISCONNECT DISK DISPATCH DISTINCT DISTINCTROW DISTRIBUTED DIV DO DOMAIN DOUBLE " &
                         "DROP DUAL DUMMY DUMP DYNAMIC DYNAMIC_FUNCTION DYNAMIC_FUNCTION_CODE EACH " &
                         "ELEMENT ELSE ELSEIF ENABLE ENCLOSED ENCODING ENCRYPTED END END-EXEC ENUM " &
                         "EQUALS ERRLVL ESCAPE ESCAPED EVERY EXCEPT EXCEPTION EXCLUDE EXCLUDING EXCLUSIVE " &
                         "EXEC EXECUTE EXISTING EXISTS EXIT EXP EXPLAIN EXTERNAL EXTRACT FALSE FETCH " &
                         "FIELDS FILE FILLFACTOR FILTER FINAL FIRST FLOAT FLOAT4 FLOAT8 FLOOR FLUSH " &
                         "FOLLOWING FOR FORCE FOREIGN FORTRAN FORWARD FOUND FREE FREETEXT FREETEXTTABLE " &
                         "FREEZE FROM FULL FULLTEXT FUNCTION FUSION G GENERAL GENERATED GET GLOBAL GO GOTO " &
                         "GRANT GRANTED GRANTS GREATEST GROUP GROUPING HANDLER HAVING HEADER HEAP " &
                         "HIERARCHY HIGH_PRIORITY HOLD HOLDLOCK HOST HOSTS HOUR HOUR_MICROSECOND " &
                         "HOUR_MINUTE HOUR_SECOND IDENTIFIED IDENTITY IDENTITY_INSERT IDENTITYCOL IF " &
                         "IGNORE ILIKE IMMEDIATE IMMUTABLE IMPLEMENTATION IMPLICIT IN INCLUDE INCLUDING " &
                         "INCREMENT INDEX INDICATOR INFILE INFIX INHERIT INHERITS INITIAL INITIALIZE " &
                         "INITIALLY INNER INOUT INPUT INSENSITIVE INSERT INSERT_ID INSTANCE " &
                         "INSTANTIABLE INSTEAD INT INT1 INT2 INT3 INT4 INT8 INTEGER INTERSECT " &
                         "INTERSECTION INTERVAL INTO INVOKER IS ISAM ISNULL ISOLATION ITERATE JOIN K " &
                         "KEY KEY_MEMBER KEY_TYPE KEYS KILL LANCOMPILER LANGUAGE LARGE LAST " &
                         "LAST_INSERT_ID LATERAL LEADING LEAST LEAVE LEFT LENGTH LESS LEVEL LIKE LIMIT " &
                         "LINENO LINES LISTEN LN LOAD LOCAL LOCALTIME LOCALTIMESTAMP LOCATION LOCATOR " &
                         "LOCK LOGIN LOGS LONG LONGBLOB LONGTEXT LOOP LOW_PRIORITY LOWER M MAP MATCH " &
                         "MATCHED MAX MAX_ROWS MAXEXTENTS MAXVALUE MEDIUMBLOB MEDIUMINT MEDIUMTEXT " &
                         "MEMBER MERGE MESSAGE_LENGTH MESSAGE_OCTET_LENGTH MESSAGE_TEXT METHOD " &
                         "MIDDLEINT MIN MIN_ROWS MINUS MINUTE MINUTE_MICROSECOND MINUTE_SECOND MINVALUE " &
                         "MLSLABEL MOD MODE MODIFIES MODIFY MODULE MONTH MONTHNAME MORE MOVE MULTISET " &
                         "MUMPS MYISAM NAME NAMES NATIONAL NATURAL NCHAR NCLOB NESTING NEW NEXT NO " &
                         "NO_WRITE_TO_BINLOG NOAUDIT NOCHECK NOCOMPRESS NOCREATEDB NOCREATEROLE " &
                         "NOCREATEUSER NOINHERIT NOLOGIN NONCLUSTERED NONE NORMALIZE NORMALIZED " &
                         "NOSUPERUSER NOT NOTHING NOTIFY NOTNULL NOWAIT NULL NULLABLE NULLIF NULLS " &
                         "NUMBER NUMERIC OBJECT OCTET_LENGTH OCTETS OF OFF OFFLINE OFFSET OFFSETS OIDS " &
                         "OLD ON ONLINE ONLY OPEN OPENDATASOURCE OPENQUERY OPENROWSET OPENXML OPERATION " &
                         "OPERATOR OPTIMIZE OPTION OPTIONALLY OPTIONS OR ORDER ORDERING ORDINALITY " &
                         "OTHERS OUT OUTER OUTFILE OUTPUT OVER OVERLAPS OVERLAY OVERRIDING OWNER " &
                         "PACK_KEYS PAD PARAMETER PARAMETER_MODE PARAMETER_NAME PARAMETER_ORDINAL_POSITION " &
                         "PARAMETER_SPECIFIC_CATALOG PARAMETER_SPECIFIC_NAME PARAMETER_SPECIFIC_SCHEMA " &
                         "PARAMETERS PARTIAL PARTITION PASCAL PASSWORD PATH PCTFREE PERCENT PERCENT_RANK " &
                         "PERCENTILE_CONT PERCENTILE_DISC PLACING PLAN PLI POSITION POSTFIX POWER " &
                         "PRECEDING PRECISION PREFIX PREORDER PREPARE PREPARED PRESERVE PRIMARY PRINT " &
                         "PRIOR PRIVILEGES PROC PROCEDURAL PROCEDURE PROCESS PROCESSLIST PUBLIC PURGE " &
                         "QUOTE RAID0 RAISERROR RANGE RANK RAW READ READS READTEXT REAL RECHECK " &
                         "RECONFIGURE RECURSIVE REF REFERENCES REFERENCING REGEXP REGR_AVGX REGR_AVGY " &
                         "REGR_COUNT REGR_INTERCEPT REGR_R2 REGR_SLOPE REGR_SXX REGR_SXY REGR_SYY " &
                         "REINDEX RELATIVE RELEASE RELOAD RENAME REPEAT REPEATABLE REPLACE REPLICATION " &
                         "REQUIRE RESET RESIGNAL RESOURCE RESTART RESTORE RESTRICT RESULT RETURN " &
                         "RETURNED_CARDINALITY RETURNED_LENGTH RETURNED_OCTET_LENGTH RETURNED_SQLSTATE " &
                         "RETURNS REVOKE RIGHT RLIKE ROLE ROLLBACK ROLLUP ROUTINE ROUTINE_CATALOG " &
                         "ROUTINE_NAME ROUTINE_SCHEMA ROW ROW_COUNT ROW_NUMBER ROWCOUNT ROWGUIDCOL ROWID " &
                         "ROWNUM ROWS RULE SAVE SAVEPOINT SCALE SCHEMA SCHEMA_NAME SCHEMAS SCOPE " &
                         "SCOPE_CATALOG SCOPE_NAME SCOPE_SCHEMA SCROLL SEARCH SECOND SECOND_MICROSECOND " &
                         "SECTION SECURITY SELECT SELF SENSITIVE SEPARATOR SEQUENCE SERIALIZABLE " &
                         "SERVER_NAME SESSION SESSION_USER SET SETOF SETS SETUSER SHARE SHOW SHUTDOWN " &
                         "SIGNAL SIMILAR SIMPLE SIZE SMALLINT SOME SONAME SOURCE SPACE SPATIAL SPECIFIC " &
                         "SPECIFIC_NAME SPECIFICTYPE SQL SQL_BIG_RESULT SQL_BIG_SELECTS SQL_BIG_TABLES " &
                         "SQL_CALC_FOUND_ROWS SQL_LOG_OFF SQL_LOG_UPDATE SQL_LOW_PRIORITY_UPDATES " &
                         "SQL_SELECT_LIMIT SQL_SMALL_RESULT SQL_WARNINGS SQLCA SQLCODE SQLERROR SQLEXCEPTION " &
                         "SQLSTATE SQLWARNING SQRT SSL STABLE START STARTING STATE STATEMENT STATIC " &
                         "STATISTICS STATUS STDDEV_POP STDDEV_SAMP STDIN STDOUT STORAGE STRAIGHT_JOIN " &
                         "STRICT STRING STRUCTURE STYLE SUBCLASS_ORIGIN SUBLIST SUBMULTISET SUBSTRING " &
                         "SUCCESSFUL SUM SUPERUSER SYMMETRIC SYNONYM SYSDATE SYSID SYSTEM SYSTEM_USER " &
                         "TABLE TABLE_NAME TABLES TABLESAMPLE TABLESPACE TEMP TEMPLATE TEMPORARY " &
                         "TERMINATE TERMINATED TEXT TEXTSIZE THAN THEN TIES TIME TIMESTAMP " &
                         "TIMEZONE_HOUR TIMEZONE_MINUTE TINYBLOB TINYINT TINYTEXT TO TOAST TOP " &
                         "TOP_LEVEL_COUNT TRAILING TRAN TRANSACTION TRANSACTION_ACTIVE TRANSACTIONS_COMMITTED " &
                         "TRANSACTIONS_ROLLED_BACK TRANSFORM TRANSFORMS TRANSLATE TRANSLATION TREAT " &
                         "TRIGGER TRIGGER_CATALOG TRIGGER_NAME TRIGGER_SCHEMA TRIM TRUE TRUNCATE TRUSTED " &
                         "TSEQUAL TYPE UESCAPE UID UNBOUNDED UNCOMMITTED UNDER UNDO UNENCRYPTED UNION " &
                         "UNIQUE UNKNOWN UNLISTEN UNLOCK UNNAMED UNNEST UNSIGNED UNTIL UPDATE UPDATETEXT " &
                         "UPPER USAGE USE USER USER_DEFINED_TYPE_CATALOG USER_DEFINED_TYPE_CODE " &
                         "USER_DEFINED_TYPE_NAME USER_DEFINED_TYPE_SCHEMA USING UTC_DATE UTC_TIME " &
                         "UTC_TIMESTAMP VACUUM VALID VALIDATE VALIDATOR VALUE VALUES VAR_POP VAR_SAMP " &
                         "VARBINARY VARCHAR VARCHAR2 VARCHARACTER VARIABLE VARIABLES VARYING VERBOSE VIEW " &
                         "VOLATILE WAITFOR WHEN WHENEVER WHERE WHILE WIDTH_BUCKET WINDOW WITH WITHIN " &
                         "WITHOUT WORK WRITE WRITETEXT X509 XOR YEAR YEAR_MONTH ZEROFILL ZONE"

        ' The Access list mixes case, has trailing commas and includes "GROUP BY". Upper-casing
        ' the list and splitting it on both spaces and commas turn it into single upper-case
        ' words, so GROUP and BY each match on their own.
        Const ReservedWord_Access = "ADD ALL Alphanumeric ALTER AND ANY Application AS ASC Assistant AUTOINCREMENT Avg " &
                        "BETWEEN BINARY BIT BOOLEAN BY BYTE " &
                        "CHAR, CHARACTER COLUMN CompactDatabase CONSTRAINT Container " &
                        "Count COUNTER CREATE CreateDatabase CreateField CreateGroup CreateIndex CreateObject CreateProperty " &
                        "CreateRelation CreateTableDef CreateUser CreateWorkspace CURRENCY CurrentUser " &
                        "DATABASE DATE DATETIME DELETE DESC Description DISALLOW DISTINCT DISTINCTROW Document DOUBLE DROP " &
                        "Echo Else End Eqv Error EXISTS Exit " &
                        "FALSE Field, Fields FillCache FLOAT, FLOAT4, FLOAT8 FOREIGN Form, Forms FROM Full FUNCTION " &
                        "GENERAL GetObject GetOption GotoPage GROUP GROUP BY GUID " &
                        "HAVING Idle IEEEDOUBLE, IEEESINGLE If IGNORE Imp IN INDEX Index, Indexes INNER INSERT InsertText " &
                        "INT, INTEGER, INTEGER1, INTEGER2, INTEGER4 INTO IS " &
                        "JOIN KEY LastModified LEFT Level Like LOGICAL, LOGICAL1 LONG, LONGBINARY, LONGTEXT " &
                        "Macro Match Max, Min, Mod MEMO Module MONEY Move " &
                        "NAME NewPassword NO Not Note NULL NUMBER, NUMERIC " &
                        "Object OLEOBJECT OFF ON OpenRecordset OPTION OR ORDER Orientation Outer OWNERACCESS " &
                        "Parameter PARAMETERS Partial PERCENT PIVOT PRIMARY PROCEDURE Property " &
                        "Queries Query Quit " &
                        "REAL Recalc Recordset REFERENCES Refresh RefreshLink RegisterDatabase Relation Repaint RepairDatabase Report Reports Requery RIGHT " &
                        "SCREEN SECTION SELECT SET SetFocus SetOption SHORT SINGLE SMALLINT SOME SQL StDev, StDevP STRING Sum " &
                        "TABLE TableDef, TableDefs TableID TEXT TIME, TIMESTAMP TOP TRANSFORM TRUE Type " &
                        "UNION UNIQUE UPDATE USER " &
                        "VALUE VALUES Var, VarP VARBINARY, VARCHAR VERSION " &
                        "WHERE WITH Workspace " &
                        "Xor " &
                        "Year YES YESNO"

        'http://dev.mysql.com/doc/refman/5.7/en/reserved-words.html
        Const ReservedWord_MySQL = "ADD ALL ALTER ANALYZE AND AS ASC AUTO_INCREMENT BDB BERKELEYDB BETWEEN BIGINT BINARY BLOB BOTH BTREE BY CASCADE CASE CHANGE CHAR CHARACTER CHECK COLLATE COLUMN COLUMNS CONSTRAINT CREATE CROSS CURRENT_DATE CURRENT_TIME CURRENT_TIMESTAMP DATABASE DATABASES DAY_HOUR DAY_MINUTE DAY_SECOND DEC DECIMAL DEFAULT DELAYED DELETE DESC DESCRIBE DISTINCT DISTINCTROW DIV DOUBLE DROP ELSE ENCLOSED ERRORS ESCAPED EXISTS EXPLAIN FALSE FIELDS FLOAT FOR FORCE FOREIGN FROM FULLTEXT FUNCTION GEOMETRY GRANT GROUP HASH HAVING HELP HIGH_PRIORITY HOUR_MINUTE HOUR_SECOND IF IGNORE IN INDEX INFILE INNER INNODB INSERT INT INTEGER INTERVAL INTO IS JOIN KEY KEYS KILL LEADING LEFT LIKE LIMIT LINES LOAD LOCALTIME LOCALTIMESTAMP LOCK LONG LONGBLOB LONGTEXT LOW_PRIORITY MASTER_SERVER_ID MATCH MEDIUMBLOB MEDIUMINT MEDIUMTEXT MIDDLEINT MINUTE_SECOND MOD MRG_MYISAM NATURAL NOT NULL NUMERIC ON OPTIMIZE OPTION OPTIONALLY OR ORDER OUTER OUTFILE PRECISION PRIMARY PRIVILEGES PROCEDURE PURGE READ REAL REFERENCES REGEXP RENAME REPLACE REQUIRE RESTRICT RETURNS REVOKE RIGHT RLIKE RTREE SELECT SET SHOW SMALLINT SOME SONAME SPATIAL SQL_BIG_RESULT SQL_CALC_FOUND_ROWS SQL_SMALL_RESULT SSL STARTING STRAIGHT_JOIN STRIPED TABLE TABLES TERMINATED THEN TINYBLOB TINYINT TINYTEXT TO TRAILING TRUE TYPES UNION UNIQUE UNLOCK UNSIGNED UPDATE USAGE USE USER_RESOURCES USING VALUES VARBINARY VARCHAR VARCHARACTER VARYING WARNINGS WHEN WHERE WITH WRITE XOR YEAR_MONTH ZEROFILL"

        ' The Oracle list, written in the same space-separated format as the others.
        Const ReservedWord_Oracle = "ACCESS ADD ALL ALTER AND ANY AS ASC " &
                "AUDIT BETWEEN BY " &
                "CHAR CHECK CLUSTER COLUMN COMMENT COMPRESS CONNECT CREATE CURRENT " &
                "DATE DECIMAL DEFAULT DELETE DESC DISTINCT DROP " &
                "ELSE EXCLUSIVE EXISTS " &
                "FILE FLOAT FOR FROM " &
                "GRANT GROUP " &
                "HAVING " &
                "IDENTIFIED IMMEDIATE IN INCREMENT INDEX INITIAL INSERT INTEGER INTERSECT INTO IS " &
                "LEVEL LIKE LOCK LONG " &
                "MAXEXTENTS MINUS MLSLABEL MODE MODIFY " &
                "NOAUDIT NOCOMPRESS NOT NOWAIT NULL NUMBER " &
                "OF OFFLINE ON ONLINE OPTION OR ORDER " &
                "PCTFREE PRIOR PRIVILEGES PUBLIC " &
                "RAW RENAME RESOURCE REVOKE ROW ROWID ROWNUM ROWS " &
                "SELECT SESSION SET SHARE SIZE SMALLINT START SUCCESSFUL SYNONYM SYSDATE " &
                "TABLE THEN TO TRIGGER " &
                "UID UNION UNIQUE UPDATE USER " &
                "VALIDATE VALUES VARCHAR VARCHAR2 VIEW " &
                "WHENEVER WHERE WITH"

        ' Each branch upper-cases both the list and the name, splits the list on spaces and commas
        ' with empty entries removed, and looks for an exact whole-word match. So "Orders" does
        ' not match ORDER, and an empty name never matches. The list is split again on every call.
        ' The Boolean result comes back as "True" or "False" because the function is declared As
        ' String. A DbType not listed here returns "False". _nameCorrected is passed ByRef but
        ' never changed.
        Select Case gDatabaseSchema.DbType
            Case Enumerations.DatabaseType.ACCESS
                Return ReservedWord_Access.ToUpper().Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries).Contains(UCase(_nameCorrected))
            Case Enumerations.DatabaseType.SQLSERVER
                Return ReservedWord.ToUpper().Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries).Contains(UCase(_nameCorrected))
            ' Azure shares the general list with SQL Server.
            Case Enumerations.DatabaseType.Azure
                Return ReservedWord.ToUpper().Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries).Contains(UCase(_nameCorrected))
            Case Enumerations.DatabaseType.MYSQL
                Return ReservedWord_MySQL.ToUpper().Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries).Contains(UCase(_nameCorrected))
            Case Enumerations.DatabaseType.ORACLE
                Return ReservedWord_Oracle.ToUpper().Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries).Contains(UCase(_nameCorrected))
            Case Else
                Return False
        End Select

    End Function

#End Region

End Module
