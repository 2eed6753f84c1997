' Wraps Oracle Managed Data Access calls for a database tool: opening and closing an
' OracleConnection, reading data dictionary views into arrays or a DataGridView, adding audit
' columns and triggers to tables, and running SQL typed by the user. Functions take an open
' connection from pODPOraConnect and report through an eRetCode result plus a ByRef message; some
' helpers show a message box instead. The list readers share one shape: the output array is reset
' to a single element, grown by one per row read, and ok is returned only when at least one row
' came back. Two module values persist between calls: the dictionary name cache pstrOracleDicWord
' and the view text length cache mintViewLen, which connecting and disconnecting reset to -1.
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Imports Microsoft.VisualBasic


Friend Module basOracleODP





#Region "定数定義"

    ''' <summary>
    ''' Coarse type families that pOraGetDataType maps Oracle DATA_TYPE names onto; eOther is also
    ''' the fallback for any name not listed there.
    ''' </summary>
    Public Enum eOracleDataType As Integer
        eString = 1
        eNumric = 2
        eDate = 3
        eBinary = 4
        eObject = 5
        eOther = 6
    End Enum

    ''' <summary>
    ''' Column name and comment pair consumed by pODPOraUpDateColumnComment, which reads only
    ''' strColumnName and strComment of each element.
    ''' </summary>
    Structure pinfColumn

        Dim strColumnName As String
        Dim strType As String
        Dim intNum As Integer
        Dim strComment As String

    End Structure

    ''' <summary>
    ''' Name of the helper table holding a display name per table; pODPOraGetTableViewList joins it,
    ''' and the ZZ table functions near the end check, read and update it.
    ''' </summary>
    Public Const pTABLE_INFO = "ZZ_TABLEINFO_"
    ''' <summary>
    ''' Separator placed between a table name and its comment or display name in list entries, e.g.
    ''' "EMP @ Employees"; the bare name is the part before this exact string, spaces included.
    ''' </summary>
    Public Const pTABLE_INFO_JPN_KEY = " @ "

    ''' <summary>
    ''' テーブル情報情報
    ''' </summary>
    ''' <remarks></remarks>
    Structure pinfUserTables

        Dim TableSpace As String
        ''' <summary>
        ''' RowNum, Block and AvgRowLen hold the NUM_ROWS, BLOCKS and AVG_ROW_LEN optimizer
        ''' statistics read by pGetTableName2UserTables.
        ''' </summary>
        Dim RowNum As Double
        Dim Block As Double
        Dim AvgRowLen As Integer
        ''' <summary>
        ''' Holds SAMPLE_SIZE after pGetTableName2UserTables divides it by 1024 twice, so a stored
        ''' 2097152 becomes 2.
        ''' </summary>
        Dim SampleSize As Double '単位:Byte
        ''' <summary>
        ''' Set to 1900/01/01 when LAST_ANALYZED cannot be converted, as for a table whose
        ''' statistics have never been gathered.
        ''' </summary>
        Dim LastAnaDay As Date
        ''' <summary>
        ''' Filled only when the USER_TABLES or DBA_TABLES query throws; a successful or empty
        ''' lookup leaves it as it was.
        ''' </summary>
        Dim ErrMsg As String
        Dim Temporary As Boolean

    End Structure

#End Region


#Region "変数定義"


    Public pSelectSQLExecuteStop As Boolean = False
    ''' <summary>
    ''' Lower-cased names from the DICTIONARY view, loaded by pODPOraGetDicList; Nothing means not
    ''' loaded yet and makes pChkSQLtoDictionary load it.
    ''' </summary>
    Public pstrOracleDicWord() As String = Nothing


    ''' <summary>
    ''' Oracle expressions used verbatim as column DEFAULT clauses by pODPCreateTableName2LogField,
    ''' so each must be valid SQL text rather than a value; SYS_CONTEXT('USERENV', ...) reads
    ''' attributes of the session that writes the row.
    ''' </summary>
    Private Const mMSG_ORA_SYSDATE As String = "SYSDATE"
    Private Const mMSG_ORA_HOST As String = "SYS_CONTEXT('USERENV', 'HOST')"
    Private Const mMSG_ORA_IP As String = "SYS_CONTEXT('USERENV', 'IP_ADDRESS')"
    Private Const mMSG_ORA_OSUSER As String = "SYS_CONTEXT('USERENV', 'OS_USER')"
    Private Const mMSG_ORA_SESSIONUSER As String = "SYS_CONTEXT('USERENV', 'SESSION_USER')"
    Private Const mMSG_ORA_MODULE As String = "SYS_CONTEXT('USERENV', 'MODULE')"

    ''' <summary>
    ''' File name that pChkODPFileDLL looks for beside the application.
    ''' </summary>
    Private Const mFILE_DLL = "Oracle.ManagedDataAccess.dll"

    ''' <summary>
    ''' Cached maximum view text length used as InitialLONGFetchSize for view DDL; -1 means not read
    ''' yet, and pODPOraConnect and pODPOraDisConnect reset it so the next connection reads it
    ''' again.
    ''' </summary>
    Private mintViewLen% = -1

#End Region


#Region "DLLチェックに使用する関数"
    ''' <summary>
    ''' Returns the pChk_File result for the driver DLL path joined to the application path, letting
    ''' a caller detect a missing driver before any connection is tried.
    ''' </summary>
    Public Function pChkODPFileDLL() As eRetCode
        pChkODPFileDLL = eRetCode.failed

        Dim strFile As String = pGetAppPath() 'カレントパスの取得
        Dim strString As String = pAdd_PathFileNet(strFile, mFILE_DLL)


        ' Fileの存在のチェック
        pChkODPFileDLL = pChk_File(strString)


    End Function
#End Region


#Region "データタイプの取得"

    ''' <summary>
    ''' Maps an Oracle DATA_TYPE name to a family, ignoring case: "varchar2" gives eString and
    ''' "Number" gives eNumric. Names must match exactly, so a value carrying its precision, such as
    ''' "TIMESTAMP(6)", falls through to eOther.
    ''' </summary>
    Public Function pOraGetDataType(ByVal sDataType As String) As eOracleDataType
        pOraGetDataType = eOracleDataType.eOther

        Select Case sDataType.ToUpper()
            Case "CHAR", "VARCHAR2", "VARCHAR", "NCHAR", "NVARCHAR2"
                pOraGetDataType = eOracleDataType.eString
            Case "NUMBER", "BINARY_FLOAT", "BINARY_DOUBLE" '数値
                pOraGetDataType = eOracleDataType.eNumric
            Case "DATE", "TIMESTAMP", "INTERVAL YEAR TO MONTH", "INTERVAL DAY TO SECOND" '日付
                pOraGetDataType = eOracleDataType.eDate
            Case "RAW", "LONG RAW" 'バイナリー
                pOraGetDataType = eOracleDataType.eBinary
            Case "CLOB", "NCLOB", "BLOB" 'バイナリーオブジェクト
                pOraGetDataType = eOracleDataType.eObject
            ' ROWID and BFILE are listed only to make their eOther result explicit; it equals the
            ' starting value.
            Case "ROWID"
                pOraGetDataType = eOracleDataType.eOther
            Case "BFILE"
                pOraGetDataType = eOracleDataType.eOther
            Case Else
        End Select

    End Function

#End Region

#Region "接続処理"

    ''' <summary>
    ''' Builds a connection string from the arguments and opens the connection into rConn. On
    ''' failure rConn still holds the unopened OracleConnection object, so the returned code, not
    ''' rConn being set, tells whether the open worked.
    ''' </summary>
    Public Function pODPOraConnect( _
                   ByVal strUser As String, ByVal strPass As String, _
                   ByVal strDataSource As String, ByVal bolSysDba As Boolean, _
                   ByRef rConn As OracleConnection, _
                   ByRef rMsg As String) As eRetCode

        pODPOraConnect = eRetCode.failed
        Dim strConn As String = ""
        ' Clears the view text length cache, since the new connection may reach a database with
        ' different views.
        mintViewLen% = -1

        strConn = "User Id=" & strUser & _
                  ";Password=" & strPass & _
                  "; Data Source=" & strDataSource & ";"
        ' A SYSDBA logon appends the privilege attribute to the same string.
        If bolSysDba Then strConn = strConn & ";DBA Privilege=SYSDBA"

        Try
            rConn = New OracleConnection()
            rConn.ConnectionString = strConn
            rConn.Open()
            pODPOraConnect = eRetCode.ok
        Catch ex As OracleException   'Oracleのエラーの場合
            rMsg = "接続に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.ErrorCode
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Catch ex As Exception
            rMsg = "接続に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        End Try

    End Function

#End Region

#Region "切断処理"
    ''' <summary>
    ''' Closes and disposes the connection. objConn is ByVal, so setting it to Nothing clears only
    ''' the local copy and the caller's variable still refers to the closed object. If Close throws,
    ''' the view length cache is left as it was and rMsg explains the failure.
    ''' </summary>
    Public Function pODPOraDisConnect(ByVal objConn As OracleConnection, ByRef rMsg As String) As eRetCode
        pODPOraDisConnect = eRetCode.failed

        Try
            objConn.Close()
            objConn.Dispose()
            objConn.ConnectionString = Nothing
            objConn = Nothing
            mintViewLen% = -1
            pODPOraDisConnect = eRetCode.ok
        Catch ex As Exception
            rMsg = "切断に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        End Try

    End Function
#End Region

#Region "Tableのリストを返す"
    ''' <summary>
    ''' Per-column flags recording which audit columns a table already has, plus intFindCount, the
    ''' number of them found; shared by the add and drop routines for the audit columns.
    ''' </summary>
    Private Structure minfAddFd
        Dim bolCreateMode As Boolean
        Dim MkYmd As Boolean
        Dim bolMKComputer As Boolean
        Dim MkIp As Boolean
        Dim bolMKOsUser As Boolean
        Dim bolMKOraUser As Boolean
        Dim bolMKModule As Boolean
        Dim UpdYmd As Boolean
        Dim bolUPDComputer As Boolean
        Dim UpdIp As Boolean
        Dim bolUPDOsUser As Boolean
        Dim bolUPDOraUser As Boolean
        Dim bolUPDModule As Boolean

        Dim intFindCount As Integer

    End Structure

    ''' <summary>
    ''' Resets the audit flags and the found counter before a column scan; the callers pass a
    ''' freshly declared local.
    ''' </summary>
    Private Sub SetinfAddField(ByRef rFd As minfAddFd)

        rFd.MkYmd = False
        rFd.bolMKComputer = False
        rFd.MkIp = False
        rFd.bolMKOsUser = False
        rFd.bolMKOraUser = False
        rFd.bolMKModule = False

        rFd.UpdYmd = False
        rFd.bolUPDComputer = False
        rFd.UpdIp = False
        rFd.bolUPDOsUser = False
        rFd.bolUPDOraUser = False
        rFd.bolUPDModule = False

        rFd.intFindCount = 0

    End Sub

    ''' <summary>
    ''' Lists table names in name order into rTable. With no owner USER_TABLES is read; with an
    ''' owner, DBA_TABLES filtered by a bound :pOwner. On zero rows the result is failed and rTable
    ''' keeps its single empty element, so rTable(0) can be indexed either way.
    ''' </summary>
    Public Function pODPOraGetTableList(ByVal objConn As OracleConnection, ByRef rTable() As String, ByRef rMsg As String, Optional ByVal strOwner As String = "") As eRetCode
        pODPOraGetTableList = eRetCode.failed

        Dim strSql As String = ""
        Dim Count As Integer = -1
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        ReDim rTable(0)
        rTable(0) = ""
        If IsNull(strOwner, True) Then
            strSql = "Select TABLE_NAME from USER_TABLES "
            strSql = strSql & " Order by TABLE_NAME"
        Else
            strSql = "Select TABLE_NAME from DBA_TABLES "
            strSql = strSql & " Where owner = :pOwner "
            strSql = strSql & " Order by TABLE_NAME"
            ' BindByName makes :pOwner bind by name instead of by position, which the
            ' multi-parameter queries further down rely on as well.
            objCmd.BindByName = True
            objCmd.Parameters.Add("pOwner", strOwner)
        End If

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            While objRecd.Read()

                ' Count starts at -1, so the first row lands at index 0 and Count ends as the last
                ' index; Count > -1 therefore means at least one row was read.
                Count = Count + 1
                ReDim Preserve rTable(Count)
                rTable(Count) = objRecd("TABLE_NAME").ToString()

            End While
            objRecd.Close()
            objRecd.Dispose()
            If Count > -1 Then pODPOraGetTableList = eRetCode.ok
        Catch ex As Exception
            rMsg = "テーブル一覧の取得に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Like pODPOraGetTableList, but each entry carries the table comment after
    ''' pTABLE_INFO_JPN_KEY, e.g. "EMP @ Employees", while tables without a comment appear bare. The
    ''' LEFT OUTER JOIN keeps tables that have no comment row.
    ''' </summary>
    Public Function pODPOraGetTableCommentList(ByVal objConn As OracleConnection, ByRef rTable() As String, ByRef rMsg As String, Optional ByVal strOwner As String = "") As eRetCode
        pODPOraGetTableCommentList = eRetCode.failed

        Dim strSql As String = ""
        Dim Count As Integer = -1
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing
        Dim strComment As String = ""

        ReDim rTable(0)
        rTable(0) = ""
        If IsNull(strOwner, True) Then
            strSql = "Select "
            strSql = strSql & " t.TABLE_NAME,c.COMMENTS "
            strSql = strSql & " from USER_TABLES t"
            strSql = strSql & "    LEFT OUTER JOIN USER_TAB_COMMENTS c"
            strSql = strSql & "        On t.TABLE_NAME = c.TABLE_NAME "

            strSql = strSql & " Order by t.TABLE_NAME"
        Else
            strSql = "Select "
            strSql = strSql & " t.TABLE_NAME,c.COMMENTS "
            strSql = strSql & " from DBA_TABLES t"
            strSql = strSql & "    LEFT OUTER JOIN dba_tab_comments c"
            ' The DBA views span several owners, so the comment is matched on owner as well as
            ' name to avoid pairing a table with another schema's comment of the same table name.
            strSql = strSql & "        On t.OWNER = c.OWNER And t.TABLE_NAME = c.TABLE_NAME "

            strSql = strSql & " Order by t.TABLE_NAME"

        End If

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            While objRecd.Read()
                ' A zero-length result from pIn2String is taken as no comment, and the bare table
                ' name is stored.
                strComment = pIn2String(objRecd("COMMENTS").ToString(), False, "", False)

                Count += 1
                ReDim Preserve rTable(Count)
                If strComment.Length = 0 Then
                    rTable(Count) = objRecd("TABLE_NAME").ToString()
                Else
                    rTable(Count) = objRecd("TABLE_NAME").ToString() & pTABLE_INFO_JPN_KEY & strComment
                End If
            End While
            objRecd.Close()
            objRecd.Dispose()
            If Count > -1 Then pODPOraGetTableCommentList = eRetCode.ok
        Catch ex As Exception
            rMsg = "テーブル一覧の取得に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Loads all DICTIONARY view names into pstrOracleDicWord, lower-cased for case-free matching
    ''' in pChkSQLtoDictionary. The array is reset first, so a failed or empty load leaves exactly
    ''' one empty entry and returns failed; the error text is not passed back.
    ''' </summary>
    Public Function pODPOraGetDicList(ByVal objConn As OracleConnection) As eRetCode
        pODPOraGetDicList = eRetCode.failed

        Dim strSql As String = ""
        Dim Count As Integer = -1
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing
        Dim strComment As String = ""

        ReDim pstrOracleDicWord(0)
        pstrOracleDicWord(0) = ""

        strSql = "Select TABLE_NAME from DICTIONARY "
        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader

            While objRecd.Read()

                Count += 1
                ReDim Preserve pstrOracleDicWord(Count)
                pstrOracleDicWord(Count) = objRecd("TABLE_NAME").ToString().ToLower

            End While
            objRecd.Close()
            objRecd.Dispose()
            If Count > -1 Then pODPOraGetDicList = eRetCode.ok
        Catch ex As Exception
            strComment = "ディクショナリー一覧の取得に失敗しました."
            strComment = strComment & vbCrLf & " " & ex.Message
            strComment = strComment & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns ok when the SQL text contains any data dictionary view name as a whole name, compared
    ''' in lower case: "tab" is found in "select * from tab", not in "table". The name list is loaded
    ''' on the first call and kept for later calls; its empty entry, left by a failed load, matches
    ''' nothing.
    ''' </summary>
    Public Function pChkSQLtoDictionary(ByVal objConn As OracleConnection, ByVal Sql As String) As eRetCode
        pChkSQLtoDictionary = eRetCode.failed

        Dim i As Integer
        ' The load runs only while the cache is Nothing; after any attempt, even a failed one, it
        ' is an array and this function does not reload it.
        If IsNothing(pstrOracleDicWord) Then
            pODPOraGetDicList(objConn)
        End If

        ' Line breaks become spaces so a name at a line end still meets a non-name character, and
        ' lower-casing lets the SQL match the lower-cased cache.
        Sql = pReplaseCRLFtoSpace(Sql).ToLower

        For i = 0 To pstrOracleDicWord.Length - 1
            ' Regex.Escape is needed because names such as v$session contain $, a regex anchor.
            ' The lookarounds count $ and # as name characters besides \w, so v$session is not
            ' found inside gv$session, where the g stands directly before it.
            If pstrOracleDicWord(i) <> "" AndAlso System.Text.RegularExpressions.Regex.IsMatch(Sql, "(?<![\w$#])" & System.Text.RegularExpressions.Regex.Escape(pstrOracleDicWord(i)) & "(?![\w$#])") Then
                pChkSQLtoDictionary = eRetCode.ok
                Exit For
            End If
        Next

    End Function

#Region "TableとViewのリストを返す"

    ''' <summary>
    ''' Lists the user's tables, and views unless bolView is False, from USER_OBJECTS into the
    ''' parallel arrays rName and rType. strWhere is appended as a raw condition, e.g. "OBJECT_NAME
    ''' LIKE 'A%'" yields Where (OBJECT_TYPE = 'TABLE' Or OBJECT_TYPE = 'VIEW') And OBJECT_NAME LIKE
    ''' 'A%'. With bolZZTableInfo, a display name is appended after pTABLE_INFO_JPN_KEY.
    ''' </summary>
    Public Function pODPOraGetTableViewList( _
             ByVal objConn As OracleConnection, _
             ByRef rName() As String, _
             ByRef rType() As String, _
             ByRef rMsg As String, _
             Optional ByVal bolView As Boolean = True, _
             Optional ByRef rLen As Integer = 0, _
             Optional ByVal strWhere As String = "", _
             Optional ByVal bolZZTableInfo As Boolean = False _
             ) As eRetCode

        pODPOraGetTableViewList = eRetCode.failed

        Dim strSql As String = ""
        Dim Count As Integer = -1
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing
        Dim strFields As String = ""

        ReDim rName(0)
        ReDim rType(0)
        rName(0) = ""
        rType(0) = ""

        strSql = "Select "
        strSql = strSql & " OBJECT_NAME"
        strSql = strSql & ",OBJECT_TYPE "
        If bolZZTableInfo Then
            strSql = strSql & ",jpn_name "
        End If
        strSql = strSql & " From USER_OBJECTS "

        ' The join fails when the helper table does not exist; pODPOraChkZZTableInfo reports
        ' whether it does before bolZZTableInfo is passed as True.
        If bolZZTableInfo Then
            strSql = strSql & " LEFT OUTER JOIN " & pTABLE_INFO
            strSql = strSql & "    ON OBJECT_NAME = TABLE_NAME "
        End If
        strSql = strSql & " Where (OBJECT_TYPE = 'TABLE' "
        If bolView Then
            strSql = strSql & " Or OBJECT_TYPE = 'VIEW' "
        End If
        ' Closing the parenthesis before strWhere keeps the Or between the two object types from
        ' swallowing the caller's condition.
        strSql = strSql & " ) "
        If Not IsNull(strWhere, True) Then strSql = strSql & " And " & strWhere

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            While objRecd.Read()

                Count += 1
                ReDim Preserve rName(Count)
                ReDim Preserve rType(Count)

                ' rLen only grows: it ends as the largest LenB of any object name read, or the
                ' caller's starting value if that is larger, and it is measured before the display
                ' name suffix is added.
                If rLen < LenB(objRecd("OBJECT_NAME")) Then
                    rLen = LenB(objRecd("OBJECT_NAME"))
                End If
                rName(Count) = objRecd("OBJECT_NAME").ToString()
                rType(Count) = objRecd("OBJECT_TYPE").ToString()
                If bolZZTableInfo Then
                    strFields = pIn2String(objRecd("jpn_name"), False, "", False)

                    ' An empty display name leaves the plain object name in rName.
                    If strFields.Length = 0 Then
                    Else
                        rName(Count) &= pTABLE_INFO_JPN_KEY & strFields
                    End If
                End If

            End While
            objRecd.Close()
            If Count > -1 Then pODPOraGetTableViewList = eRetCode.ok
        Catch ex As Exception
            rMsg = "オブジェクト一覧の取得に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function

#End Region

#Region "他のTableのGrantsリストを返す"

    ''' <summary>
    ''' Lists tables of other owners on which strOwner has been granted privileges, as parallel
    ''' owner and table arrays ordered by owner then table. strWhere is placed right after
    ''' p.TABLE_NAME, so it must begin with the comparison itself, e.g. "LIKE 'EMP%'".
    ''' </summary>
    Public Function pODPOraGetGrantsTableList( _
             ByVal objConn As OracleConnection, ByVal strOwner As String, _
             ByRef rOwner() As String, ByRef rTable() As String, _
             ByRef rMsg As String, _
             Optional ByRef rLen As Integer = 0, _
             Optional ByVal strWhere As String = "") As eRetCode

        pODPOraGetGrantsTableList = eRetCode.failed

        Dim strSql As String = ""
        Dim Count As Integer = -1
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing
        Dim strFields As String = ""

        ReDim rOwner(0)
        ReDim rTable(0)
        rOwner(0) = ""
        rTable(0) = ""

        strSql = "Select p.owner,p.table_name"
        strSql = strSql & " from DBA_TAB_PRIVS p   "

        strSql = strSql & " INNER JOIN DBA_TABLES t  "
        strSql = strSql & "  ON p.table_name = t.table_name "

        strSql = strSql & " Where   p.GRANTEE = :pGrantee "
        objCmd.BindByName = True
        objCmd.Parameters.Add("pGrantee", If(strOwner, ""))

        If Not IsNull(strWhere, True) Then strSql = strSql & " And p.TABLE_NAME " & strWhere

        ' DBA_TAB_PRIVS holds one row per privilege, so grouping collapses, say, SELECT and UPDATE
        ' grants on the same table into a single entry.
        strSql = strSql & " Group by p.owner,p.table_name "
        strSql = strSql & " Order by 1,2"

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            While objRecd.Read()

                Count += 1
                ReDim Preserve rOwner(Count)
                ReDim Preserve rTable(Count)

                ' rLen tracks the widest OWNER.TABLE text, e.g. HR.EMP, although the arrays store
                ' owner and table separately.
                strFields = objRecd("owner").ToString() & "." & objRecd("table_name").ToString()
                If rLen < LenB(strFields) Then
                    rLen = LenB(strFields)
                End If
                rOwner(Count) = objRecd("owner").ToString()
                rTable(Count) = objRecd("table_name").ToString()

            End While
            objRecd.Close()
            If Count > -1 Then pODPOraGetGrantsTableList = eRetCode.ok
        Catch ex As Exception
            rMsg = "Grantsテーブル一覧の取得に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function

#End Region

#Region "Table.フィールド情報を返す"
    ''' <summary>
    ''' Reads a table's columns in column_id order into rinfFd: upper-cased name, lower-cased type,
    ''' lengths, nullability and a Key flag. With no owner the USER views are read; with an owner
    ''' the DBA views are filtered and joined on that owner.
    ''' </summary>
    Public Function pODPGetTableName2ColumnInfo( _
                   ByVal objConn As OracleConnection, ByVal strOwner As String, ByVal strTbName As String, _
                   ByRef rinfFd() As pinfFd, ByRef rErrMsg As String) As Boolean

        pODPGetTableName2ColumnInfo = eRetCode.failed

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objDRder As OracleDataReader = Nothing
        Dim Count As Integer = -1
        Dim strNullIs As String = ""

        ReDim rinfFd(0)
        rErrMsg = ""

        objCmd.BindByName = True

        strSql = "Select "
        strSql = strSql & " c.COLUMN_NAME "
        strSql = strSql & ",c.DATA_TYPE "
        strSql = strSql & ",c.DATA_LENGTH "
        strSql = strSql & ",c.DATA_PRECISION "
        strSql = strSql & ",c.DATA_SCALE "
        strSql = strSql & ",c.NULLABLE "
        strSql = strSql & ",i.INDEX_NAME "

        If IsNull(strOwner, True) Then
            strSql = strSql & " From USER_TAB_COLUMNS  c"
        Else
            strSql = strSql & " From ("
            strSql = strSql & "   Select * "
            strSql = strSql & "   FROM DBA_TAB_COLUMNS"
            strSql = strSql & "   Where Owner = :pOwner "
            strSql = strSql & ") c "
            objCmd.Parameters.Add("pOwner", strOwner)
        End If

        ' Another owner's keys come from the DBA views, matched on that owner.
        strSql = strSql & "   LEFT OUTER JOIN ("
        strSql = strSql & "       Select"
        strSql = strSql & "       	i.*"
        strSql = strSql & "        FROM " & If(IsNull(strOwner, True), "USER", "DBA") & "_IND_COLUMNS  i "

        strSql = strSql & "           INNER JOIN " & If(IsNull(strOwner, True), "USER", "DBA") & "_CONSTRAINTS con"
        strSql = strSql & "	ON i.TABLE_NAME = con.TABLE_NAME"
        If Not IsNull(strOwner, True) Then strSql = strSql & "	AND i.TABLE_OWNER = con.OWNER"
        ' An index counts as a key only when a constraint of the same name exists on the table,
        ' which is how primary key and unique constraints name their backing indexes by default. A
        ' column covered by more than one such index yields one row per index.
        strSql = strSql & "	AND i.INDEX_NAME = CONSTRAINT_NAME"
        strSql = strSql & ") i"
        strSql = strSql & " ON c.TABLE_NAME = i.TABLE_NAME    "
        If Not IsNull(strOwner, True) Then strSql = strSql & " AND c.OWNER = i.TABLE_OWNER "
        strSql = strSql & " AND c.COLUMN_NAME = i.COLUMN_NAME "

        strSql = strSql & " Where c.TABLE_NAME = :pTbName "
        strSql = strSql & " Order by c.column_id"
        objCmd.Parameters.Add("pTbName", If(strTbName, ""))

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objDRder = objCmd.ExecuteReader
            While objDRder.Read()


                Count += 1
                ReDim Preserve rinfFd(Count)

                With rinfFd(Count)
                    .FieldName = UCase(objDRder("COLUMN_NAME").ToString)

                    .Type = LCase(objDRder("DATA_TYPE").ToString)
                    ' Ordinal 6 is INDEX_NAME from the outer join; it is DBNull when no constraint
                    ' index covers the column, and Key becomes False.
                    If objDRder.IsDBNull(6) Then
                        .Key = False
                    Else
                        .Key = True
                    End If

                    ' Ordinal 3 is DATA_PRECISION. VARCHAR2(20) has none, so LenAll takes
                    ' DATA_LENGTH 20 and LenDecimal 0; NUMBER(10,2) gives LenAll 10 and LenDecimal
                    ' 2.
                    If objDRder.IsDBNull(3) Then
                        .LenAll = pIn2Number(objDRder("DATA_LENGTH").ToString)
                        .LenDecimal = 0
                    Else
                        .LenAll = pIn2Number(objDRder("DATA_PRECISION").ToString)
                        .LenDecimal = pIn2Number(objDRder("DATA_SCALE").ToString)
                    End If

                    strNullIs = pIn2String(objDRder("NULLABLE").ToString(), False, "", False)
                    ' NULLABLE holds 'Y' or 'N'; anything other than an exact 'Y' is treated as
                    ' not nullable.
                    If strNullIs = "Y" Then
                        .NullIs = True
                    Else
                        .NullIs = False
                    End If

                End With

            End While
            objDRder.Close()
            If Count >= 0 Then
                pODPGetTableName2ColumnInfo = eRetCode.ok
            End If

        Catch ex As Exception
            rErrMsg = "テーブルフィールド情報の取得に失敗しました."
            rErrMsg = rErrMsg & vbCrLf & " " & ex.Message
            rErrMsg = rErrMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function

#End Region


    ''' <summary>
    ''' Runs the same column query as pODPGetTableName2ColumnInfo but fills a DataTable through an
    ''' OracleDataAdapter and binds it to robjGrid, so the grid shows the raw dictionary columns,
    ''' INDEX_NAME included, instead of derived fields.
    ''' </summary>
    Public Function pGetTableName2ColumnInfoGrid( _
                 ByVal objConn As OracleConnection, _
                 ByVal strOwner As String, _
                 ByVal strTbName As String, _
                 ByRef robjGrid As DataGridView, _
                 ByRef rErrMsg As String) As Boolean

        pGetTableName2ColumnInfoGrid = eRetCode.failed

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim Count As Integer = -1
        Dim objTable As New DataTable
        Dim objAdapter As OracleDataAdapter = Nothing


        rErrMsg = ""
        ' The grid is emptied before the query so a failure leaves it blank rather than still
        ' showing the previous table's columns.
        robjGrid.DataSource = ""
        If robjGrid.Rows.Count > 0 Then robjGrid.Rows.Clear()

        If robjGrid.Columns.Count > 0 Then robjGrid.Columns.Clear()

        strSql = "Select "
        strSql = strSql & " c.COLUMN_NAME "
        strSql = strSql & ",c.DATA_TYPE "
        strSql = strSql & ",c.DATA_LENGTH "
        strSql = strSql & ",c.DATA_PRECISION "
        strSql = strSql & ",c.DATA_SCALE "
        strSql = strSql & ",c.NULLABLE "
        strSql = strSql & ",i.INDEX_NAME "

        If IsNull(strOwner, True) Then
            strSql = strSql & " From USER_TAB_COLUMNS  c"
        Else
            strSql = strSql & " From ("
            strSql = strSql & "   Select * "
            strSql = strSql & "   FROM DBA_TAB_COLUMNS"
            strSql = strSql & "   Where Owner = :pOwner "
            strSql = strSql & ") c "
        End If

        ' Another owner's keys come from the DBA views, matched on that owner.
        strSql = strSql & "   LEFT OUTER JOIN ("
        strSql = strSql & "       Select"
        strSql = strSql & "       	i.*"
        strSql = strSql & "        FROM " & If(IsNull(strOwner, True), "USER", "DBA") & "_IND_COLUMNS  i "

        strSql = strSql & "           INNER JOIN " & If(IsNull(strOwner, True), "USER", "DBA") & "_CONSTRAINTS con"
        strSql = strSql & "	ON i.TABLE_NAME = con.TABLE_NAME"
        If Not IsNull(strOwner, True) Then strSql = strSql & "	AND i.TABLE_OWNER = con.OWNER"
        strSql = strSql & "	AND i.INDEX_NAME = CONSTRAINT_NAME"
        strSql = strSql & ") i"
        strSql = strSql & " ON c.TABLE_NAME = i.TABLE_NAME    "
        If Not IsNull(strOwner, True) Then strSql = strSql & " AND c.OWNER = i.TABLE_OWNER "
        strSql = strSql & " AND c.COLUMN_NAME = i.COLUMN_NAME "

        strSql = strSql & " Where c.TABLE_NAME = :pTbName "
        strSql = strSql & " Order by c.column_id"

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            ' The adapter builds its own SelectCommand from strSql, and that command is what runs,
            ' so the bind parameters are added to it and BindByName is set on it.
            objAdapter = New OracleDataAdapter(strSql, objConn)
            objAdapter.SelectCommand.BindByName = True
            If Not IsNull(strOwner, True) Then objAdapter.SelectCommand.Parameters.Add("pOwner", strOwner)
            objAdapter.SelectCommand.Parameters.Add("pTbName", If(strTbName, ""))
            ' Fill returns the number of rows added, so Count becomes the last row index, or -1
            ' when the table is not found.
            Count = objAdapter.Fill(objTable) - 1

            robjGrid.DataSource = objTable

            If Count >= 0 Then
                pGetTableName2ColumnInfoGrid = eRetCode.ok
            End If

        Catch ex As Exception
            rErrMsg = "テーブルフィールド情報の取得に失敗しました."
            rErrMsg = rErrMsg & vbCrLf & " " & ex.Message
            rErrMsg = rErrMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function

#Region "Table.トリガー情報を返す"
    ''' <summary>
    ''' Reads the name and triggering event of each trigger on the table, from USER_TRIGGERS or,
    ''' with an owner, from DBA_TRIGGERS filtered by that owner; the event is Oracle's text such as
    ''' "INSERT OR UPDATE".
    ''' </summary>
    Public Function pGetTableName2TriggerInfo(ByVal objConn As OracleConnection, ByVal strOwner As String, ByVal strTbName As String, ByRef rinfTrg() As pinfTrg, ByRef rErrMsg As String) As Boolean
        pGetTableName2TriggerInfo = eRetCode.failed

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objDRder As OracleDataReader = Nothing
        Dim Count As Integer = -1

        ReDim rinfTrg(0)
        rErrMsg = ""

        objCmd.BindByName = True
        If IsNull(strOwner, True) Then
            strSql = "Select * "
            strSql = strSql & " From USER_TRIGGERS "
            strSql = strSql & " Where TABLE_NAME = :pTbName "
            objCmd.Parameters.Add("pTbName", If(strTbName, ""))
        Else
            strSql = "Select * "
            strSql = strSql & " From DBA_TRIGGERS "
            strSql = strSql & " Where TABLE_NAME = :pTbName "
            strSql = strSql & " And Owner = :pOwner "
            objCmd.Parameters.Add("pTbName", If(strTbName, ""))
            objCmd.Parameters.Add("pOwner", strOwner)
        End If

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objDRder = objCmd.ExecuteReader
            While objDRder.Read()

                Count += 1
                ReDim Preserve rinfTrg(Count)

                With rinfTrg(Count)
                    .TriggerName = objDRder("TRIGGER_NAME").ToString

                    .TriggerEvent = objDRder("TRIGGERING_EVENT").ToString

                End With

            End While
            objDRder.Close()
            If Count > -1 Then
                pGetTableName2TriggerInfo = eRetCode.ok
            End If

        Catch ex As Exception
            rErrMsg = "テーブルトリガー情報の取得に失敗しました."
            rErrMsg = rErrMsg & vbCrLf & " " & ex.Message
            rErrMsg = rErrMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function

#End Region

#Region "ログ用フィールドを作成"

    ''' <summary>
    ''' Adds any missing audit columns to a table: CREATE_RECORD_MODE, six creation columns and six
    ''' update columns, each with a DEFAULT expression so inserts fill them without any trigger.
    ''' Columns already present are left unchanged. Each missing column gets its own ALTER TABLE; a
    ''' failure is appended to rErrMsg and sets the result to failed, but the remaining columns are
    ''' still tried.
    ''' </summary>
    Public Function pODPCreateTableName2LogField( _
                                  ByVal objConn As OracleConnection, _
                                  ByVal strOwner As String, ByVal strTbName As String, _
                                  ByRef rErrMsg As String) As eRetCode

        ' The result starts ok and is only ever lowered, so it reports failed if any single column
        ' could not be added.
        pODPCreateTableName2LogField = eRetCode.ok
        Dim Count As Integer = 0
        Dim strMsg As String = ""
        Dim infFd() As pinfFd = Nothing
        Dim infAdd As minfAddFd
        Dim infAddFd As pinfFd

        ReDim infFd(0)
        SetinfAddField(infAdd)

        pRetVal = pODPGetTableName2ColumnInfo(objConn, strOwner, strTbName, infFd, strMsg)
        If pRetVal = eRetCode.ok Then

            For Count = 0 To UBound(infFd)

                ' Names are compared upper-cased; each audit column found sets its flag and adds
                ' one to intFindCount, and every other column is ignored.
                Select Case UCase(infFd(Count).FieldName)
                    Case "CREATE_RECORD_MODE"
                        infAdd.bolCreateMode = True
                        infAdd.intFindCount += 1
                    Case "TRG_MKYMD"
                        infAdd.MkYmd = True
                        infAdd.intFindCount += 1
                    Case "TRG_MKCOMPUTER"
                        infAdd.bolMKComputer = True
                        infAdd.intFindCount += 1
                    Case "TRG_MKIP"
                        infAdd.MkIp = True
                        infAdd.intFindCount += 1
                    Case "TRG_MKOSUSER"
                        infAdd.bolMKOsUser = True
                        infAdd.intFindCount += 1
                    Case "TRG_MKORAUSER"
                        infAdd.bolMKOraUser = True
                        infAdd.intFindCount += 1
                    Case "TRG_MKMODULE"
                        infAdd.bolMKModule = True
                        infAdd.intFindCount += 1

                    Case "TRG_UPYMD"
                        infAdd.UpdYmd = True
                        infAdd.intFindCount += 1
                    Case "TRG_UPCOMPUTER"
                        infAdd.bolUPDComputer = True
                        infAdd.intFindCount += 1
                    Case "TRG_UPIP"
                        infAdd.UpdIp = True
                        infAdd.intFindCount += 1
                    Case "TRG_UPOSUSER"
                        infAdd.bolUPDOsUser = True
                        infAdd.intFindCount += 1
                    Case "TRG_UPORAUSER"
                        infAdd.bolUPDOraUser = True
                        infAdd.intFindCount += 1
                    Case "TRG_UPMODULE"
                        infAdd.bolUPDModule = True
                        infAdd.intFindCount += 1

                    Case Else

                End Select
            Next

            ' pFD_ADD_COUNT is the number of audit column names checked above. When all exist, there
            ' is nothing to add.
            If infAdd.intFindCount = pFD_ADD_COUNT Then
                'Fieldがすでにある.
            Else


                If infAdd.bolCreateMode = False Then
                    ' infAddFd is reused by every block, so each block sets FieldName, Type,
                    ' LenAll and strDefault itself; a field it left out would carry the previous
                    ' block's value.
                    With infAddFd
                        .FieldName = "CREATE_RECORD_MODE"
                        .Type = "varchar2"
                        .LenAll = 10
                        ' This default is a quoted string literal, unlike the expression defaults
                        ' of the other columns, so a row inserted without the column stores that
                        ' text.
                        .strDefault = "'<default>'"
                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If

                If infAdd.MkYmd = False Then

                    With infAddFd
                        .FieldName = "TRG_MKYMD"
                        .Type = "date"
                        ' LenAll 0 makes CreateTableField write the bare type, since DATE takes no
                        ' length.
                        .LenAll = 0

                        .strDefault = mMSG_ORA_SYSDATE

                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.bolMKComputer = False Then
                    With infAddFd
                        .FieldName = "TRG_MKCOMPUTER"
                        .Type = "varchar2"
                        .LenAll = 50

                        .strDefault = mMSG_ORA_HOST

                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.MkIp = False Then
                    With infAddFd
                        .FieldName = "TRG_MKIP"
                        .Type = "varchar2"
                        .LenAll = 50

                        .strDefault = mMSG_ORA_IP


                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.bolMKOsUser = False Then
                    With infAddFd
                        .FieldName = "TRG_MKOSUSER"
                        .Type = "varchar2"

                        .strDefault = mMSG_ORA_OSUSER


                        .LenAll = 50
                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.bolMKOraUser = False Then
                    With infAddFd
                        .FieldName = "TRG_MKORAUSER"
                        .Type = "varchar2"
                        .LenAll = 50

                        .strDefault = mMSG_ORA_SESSIONUSER

                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If

                    End With
                End If
                If infAdd.bolMKModule = False Then
                    With infAddFd
                        .FieldName = "TRG_MKMODULE"
                        .Type = "varchar2"
                        ' Module names get 100 characters, twice the width of the other text audit
                        ' columns.
                        .LenAll = 100
                        .strDefault = mMSG_ORA_MODULE

                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If

                    End With
                End If

                If infAdd.UpdYmd = False Then
                    With infAddFd
                        .FieldName = "TRG_UPYMD"
                        .Type = "date"
                        .LenAll = 0

                        .strDefault = mMSG_ORA_SYSDATE

                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.bolUPDComputer = False Then
                    With infAddFd
                        .FieldName = "TRG_UPCOMPUTER"
                        .Type = "varchar2"
                        .LenAll = 50

                        .strDefault = mMSG_ORA_HOST

                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.UpdIp = False Then
                    With infAddFd
                        .FieldName = "TRG_UPIP"
                        .Type = "varchar2"
                        .LenAll = 50

                        .strDefault = mMSG_ORA_IP

                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.bolUPDOsUser = False Then
                    With infAddFd
                        .FieldName = "TRG_UPOSUSER"
                        .Type = "varchar2"
                        .LenAll = 50
                        .strDefault = mMSG_ORA_OSUSER

                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.bolUPDOraUser = False Then
                    With infAddFd
                        .FieldName = "TRG_UPORAUSER"
                        .Type = "varchar2"
                        .LenAll = 50

                        .strDefault = mMSG_ORA_SESSIONUSER

                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.bolUPDModule = False Then
                    With infAddFd
                        .FieldName = "TRG_UPMODULE"
                        .Type = "varchar2"
                        .LenAll = 100

                        .strDefault = mMSG_ORA_MODULE

                        pRetVal = CreateTableField(objConn, strOwner, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":作成エラー" & strMsg, rErrMsg, True, False)
                            pODPCreateTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
            End If

        End If

    End Function
#End Region

#Region "ログ用フィールドを削除"


    ''' <summary>
    ''' Drops whichever of the twelve TRG_ audit columns exist on a table in the connected user's
    ''' schema, each by its own ALTER TABLE ... DROP COLUMN, gathering errors into rErrMsg like the
    ''' add routine. CREATE_RECORD_MODE is not among the names scanned, so this routine never drops
    ''' it.
    ''' </summary>
    Public Function pODPDeleteTableName2LogField(ByVal objConn As OracleConnection, ByVal strTbName As String, ByRef rErrMsg As String) As eRetCode

        pODPDeleteTableName2LogField = eRetCode.ok
        Dim Count As Integer = 0
        Dim strMsg As String = ""
        Dim infFd() As pinfFd = Nothing
        Dim infAdd As minfAddFd
        Dim infAddFd As pinfFd

        ReDim infFd(0)
        SetinfAddField(infAdd)

        ' An empty owner makes the column lookup read USER_TAB_COLUMNS, matching the unqualified
        ' table name that DropTableField uses.
        pRetVal = pODPGetTableName2ColumnInfo(objConn, "", strTbName, infFd, strMsg)
        If pRetVal = eRetCode.ok Then

            For Count = 0 To UBound(infFd)

                Select Case UCase(infFd(Count).FieldName)

                    Case "TRG_MKYMD"
                        infAdd.MkYmd = True
                        infAdd.intFindCount += 1
                    Case "TRG_MKCOMPUTER"
                        infAdd.bolMKComputer = True
                        infAdd.intFindCount += 1
                    Case "TRG_MKIP"
                        infAdd.MkIp = True
                        infAdd.intFindCount += 1
                    Case "TRG_MKOSUSER"
                        infAdd.bolMKOsUser = True
                        infAdd.intFindCount += 1
                    Case "TRG_MKORAUSER"
                        infAdd.bolMKOraUser = True
                        infAdd.intFindCount += 1
                    Case "TRG_MKMODULE"
                        infAdd.bolMKModule = True
                        infAdd.intFindCount += 1
                    Case "TRG_UPYMD"
                        infAdd.UpdYmd = True
                        infAdd.intFindCount += 1
                    Case "TRG_UPCOMPUTER"
                        infAdd.bolUPDComputer = True
                        infAdd.intFindCount += 1
                    Case "TRG_UPIP"
                        infAdd.UpdIp = True
                        infAdd.intFindCount += 1
                    Case "TRG_UPOSUSER"
                        infAdd.bolUPDOsUser = True
                        infAdd.intFindCount += 1
                    Case "TRG_UPORAUSER"
                        infAdd.bolUPDOraUser = True
                        infAdd.intFindCount += 1
                    Case "TRG_UPMODULE"
                        infAdd.bolUPDModule = True
                        infAdd.intFindCount += 1

                    Case Else

                End Select
            Next

            ' With no audit column present there is nothing to drop, and the result stays ok.
            If infAdd.intFindCount = 0 Then
            Else


                If infAdd.MkYmd = True Then


                    ' Only FieldName matters for a drop; DropTableField reads no other field of
                    ' infAddFd.
                    With infAddFd
                        .FieldName = "TRG_MKYMD"

                        pRetVal = DropTableField(objConn, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":削除エラー" & strMsg, rErrMsg, True, False)
                            pODPDeleteTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.bolMKComputer = True Then
                    With infAddFd
                        .FieldName = "TRG_MKCOMPUTER"

                        pRetVal = DropTableField(objConn, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":削除エラー" & strMsg, rErrMsg, True, False)
                            pODPDeleteTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.MkIp = True Then
                    With infAddFd
                        .FieldName = "TRG_MKIP"

                        pRetVal = DropTableField(objConn, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":削除エラー" & strMsg, rErrMsg, True, False)
                            pODPDeleteTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.bolMKOsUser = True Then
                    With infAddFd
                        .FieldName = "TRG_MKOSUSER"

                        pRetVal = DropTableField(objConn, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":削除エラー" & strMsg, rErrMsg, True, False)
                            pODPDeleteTableName2LogField = eRetCode.failed
                        End If

                    End With
                End If
                If infAdd.bolMKOraUser = True Then
                    With infAddFd
                        .FieldName = "TRG_MKORAUSER"

                        pRetVal = DropTableField(objConn, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":削除エラー" & strMsg, rErrMsg, True, False)
                            pODPDeleteTableName2LogField = eRetCode.failed
                        End If
                    End With
                End If
                If infAdd.bolMKModule = True Then
                    With infAddFd
                        .FieldName = "TRG_MKMODULE"

                        pRetVal = DropTableField(objConn, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":削除エラー" & strMsg, rErrMsg, True, False)
                            pODPDeleteTableName2LogField = eRetCode.failed
                        End If

                    End With
                End If

                If infAdd.UpdYmd = True Then
                    With infAddFd
                        .FieldName = "TRG_UPYMD"


                        pRetVal = DropTableField(objConn, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":削除エラー" & strMsg, rErrMsg, True, False)
                            pODPDeleteTableName2LogField = eRetCode.failed
                        End If

                    End With
                End If
                If infAdd.bolUPDComputer = True Then
                    With infAddFd
                        .FieldName = "TRG_UPCOMPUTER"


                        pRetVal = DropTableField(objConn, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":削除エラー" & strMsg, rErrMsg, True, False)
                            pODPDeleteTableName2LogField = eRetCode.failed
                        End If

                    End With
                End If
                If infAdd.UpdIp = True Then
                    With infAddFd
                        .FieldName = "TRG_UPIP"


                        pRetVal = DropTableField(objConn, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":削除エラー" & strMsg, rErrMsg, True, False)
                            pODPDeleteTableName2LogField = eRetCode.failed
                        End If


                    End With
                End If
                If infAdd.bolUPDOsUser = True Then
                    With infAddFd
                        .FieldName = "TRG_UPOSUSER"


                        pRetVal = DropTableField(objConn, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":削除エラー" & strMsg, rErrMsg, True, False)
                            pODPDeleteTableName2LogField = eRetCode.failed
                        End If


                    End With
                End If
                If infAdd.bolUPDOraUser = True Then
                    With infAddFd
                        .FieldName = "TRG_UPORAUSER"


                        pRetVal = DropTableField(objConn, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":削除エラー" & strMsg, rErrMsg, True, False)
                            pODPDeleteTableName2LogField = eRetCode.failed
                        End If


                    End With
                End If
                If infAdd.bolUPDModule = True Then
                    With infAddFd
                        .FieldName = "TRG_UPMODULE"


                        pRetVal = DropTableField(objConn, strTbName, infAddFd, strMsg)
                        If pRetVal = eRetCode.failed Then
                            pAddString(.FieldName & ":削除エラー" & strMsg, rErrMsg, True, False)
                            pODPDeleteTableName2LogField = eRetCode.failed
                        End If


                    End With
                End If
            End If

        End If

    End Function
#End Region

    ''' <summary>
    ''' Builds and runs one ALTER TABLE ... ADD for a single column. A non-empty owner gets a
    ''' trailing dot unless it already has one, so "HR" and "HR." both give HR.EMP. For TRG_MKIP the
    ''' text becomes roughly ALTER TABLE HR.EMP ADD ( TRG_MKIP varchar2(50) DEFAULT
    ''' SYS_CONTEXT('USERENV', 'IP_ADDRESS') NULL ); a date column omits the length.
    ''' </summary>
    Private Function CreateTableField(ByVal objConn As OracleConnection, ByVal strOwner As String, ByVal strTbName As String, ByVal infFd As pinfFd, ByRef rMsg As String) As eRetCode

        CreateTableField = eRetCode.failed

        Dim Sql As String = ""
        Dim Cmd As New OracleCommand

        If Not IsNull(strOwner, True) Then
            If InStr(strOwner, ".") = 0 Then
                strOwner &= "."
            End If
        End If


        Sql = "ALTER TABLE " & strOwner & strTbName & " ADD "
        Sql = Sql & " ( "
        If infFd.LenAll = 0 Then
            Sql = Sql & "    " & infFd.FieldName & " " & infFd.Type
        Else
            Sql = Sql & "    " & infFd.FieldName & " " & infFd.Type & "(" & infFd.LenAll.ToString & ") "
        End If

        If Not IsNull(infFd.strDefault, True) Then

            Sql = Sql & " DEFAULT " & infFd.strDefault

        End If
        ' Every added column is declared NULL, so no insert is rejected for leaving one of them
        ' out.
        Sql = Sql & " NULL "
        Sql = Sql & ") "

        Cmd.Connection = objConn
        Cmd.CommandText = Sql
        ' The 60 second timeout ends an ALTER that waits too long, for example on a lock held by
        ' another session.
        Cmd.CommandTimeout = 60
        Try

            Cmd.ExecuteNonQuery()

            CreateTableField = eRetCode.ok

        Catch ex As Exception

            rMsg = vbCrLf & "SQL実行に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."

        Finally


        End Try
        ' Dispose runs in its own Try so an error while disposing cannot disturb the result
        ' already set by the ALTER.
        Try
            Cmd.Dispose()
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Drops one column by name from an unqualified table, so the table is resolved in the
    ''' connected user's schema.
    ''' </summary>
    Private Function DropTableField(ByVal objConn As OracleConnection, ByVal strTbName As String, ByVal infFd As pinfFd, ByRef rMsg As String) As eRetCode

        DropTableField = eRetCode.failed

        Dim Sql As String = ""
        Dim Cmd As New OracleCommand


        Sql = "ALTER TABLE " & strTbName & " Drop Column " & infFd.FieldName

        Cmd.Connection = objConn
        Cmd.CommandText = Sql
        Cmd.CommandTimeout = 60
        Try

            Cmd.ExecuteNonQuery()

            DropTableField = eRetCode.ok

        Catch ex As Exception

            rMsg = vbCrLf & "SQL実行に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."

        Finally


        End Try
        Try
            Cmd.Dispose()
        Catch ex As Exception
        End Try
    End Function

#Region "ログ連動用トリガーを作成"
    ''' <summary>
    ''' Creates the update audit trigger unless pGetTableName2TriggerInfo already lists one of that
    ''' name. Existing names are upper-cased before being compared with the built name, so the table
    ''' name must be given in upper case for an existing trigger to be recognised; otherwise CREATE
    ''' OR REPLACE rewrites it.
    ''' </summary>
    Public Function pCreateTableName2LogTrigger(ByVal objConn As OracleConnection, ByVal strOwner As String, ByVal strTbName As String, ByRef rErrMsg As String) As eRetCode

        pCreateTableName2LogTrigger = eRetCode.ok
        Dim Count As Integer = 0
        Dim strMsg As String = ""
        Dim infFd() As pinfTrg = Nothing
        Dim strTriggerName As String = ""
        Dim bolUpdate As Boolean = False

        ReDim infFd(0)

        ' This name matches the one pDeleteTableName2LogTrigger drops, so the two routines stay
        ' paired.
        strTriggerName = "TRG_" & strTbName & "_UPD"

        ' A failed lookup, including a table with no triggers at all, leaves bolUpdate False and
        ' leads to creation.
        pRetVal = pGetTableName2TriggerInfo(objConn, strOwner, strTbName, infFd, strMsg)
        If pRetVal = eRetCode.ok Then

            For Count = 0 To UBound(infFd)
                Select Case UCase(infFd(Count).TriggerName)
                    Case strTriggerName
                        bolUpdate = True
                    Case Else
                End Select
            Next

        End If

        If bolUpdate Then

        Else
            ' Only the UPDATE form is created here; the creation columns get their values from the
            ' DEFAULT clauses added by pODPCreateTableName2LogField.
            pRetVal = CreateTableLogTrigger(objConn, strOwner, strTbName, strTriggerName, "UPDATE", rErrMsg)
            pCreateTableName2LogTrigger = pRetVal

        End If

    End Function

    ''' <summary>
    ''' Writes a BEFORE ... FOR EACH ROW trigger that stamps audit columns in :NEW with SYSDATE and
    ''' SYS_CONTEXT values of the writing session. strMode "INSERT" stamps the TRG_MK columns; any
    ''' other mode stamps the TRG_UP columns, with strMode placed as the triggering event, e.g.
    ''' "UPDATE".
    ''' </summary>
    Private Function CreateTableLogTrigger(ByVal objConn As OracleConnection, ByVal strOwner As String, ByVal strTbName As String, ByVal strTriggerName As String, ByVal strMode As String, ByRef rMsg As String) As eRetCode

        CreateTableLogTrigger = eRetCode.failed

        Dim Sql As String = ""
        Dim Cmd As New OracleCommand

        If Not IsNull(strOwner, True) Then
            If InStr(strOwner, ".") = 0 Then
                strOwner &= "."
            End If
        End If

        ' The columns assigned in the body must exist on the table for the trigger to compile, so
        ' the audit columns are added before this runs.
        If strMode = "INSERT" Then
            Sql = "CREATE OR REPLACE TRIGGER " & strTriggerName
            Sql = Sql & "        BEFORE " & strMode
            Sql = Sql & "   ON " & strOwner & strTbName
            Sql = Sql & "   REFERENCING OLD AS OLD NEW AS NEW"
            Sql = Sql & "   FOR EACH ROW "
            Sql = Sql & "   DECLARE"
            Sql = Sql & " BEGIN" & vbCrLf
            Sql = Sql & "	:NEW.TRG_MKYMD := sysdate;" & vbCrLf
            Sql = Sql & "	:NEW.TRG_MKCOMPUTER := SYS_CONTEXT('USERENV', 'HOST');" & vbCrLf
            Sql = Sql & "	:NEW.TRG_MKIP := SYS_CONTEXT('USERENV', 'IP_ADDRESS');" & vbCrLf
            Sql = Sql & "	:NEW.TRG_MKOSUSER := SYS_CONTEXT('USERENV', 'OS_USER');" & vbCrLf
            Sql = Sql & "	:NEW.TRG_MKORAUSER := SYS_CONTEXT('USERENV', 'SESSION_USER');" & vbCrLf
            Sql = Sql & "	:NEW.TRG_MKMODULE := SYS_CONTEXT('USERENV', 'MODULE');" & vbCrLf
            Sql = Sql & "END;"
        Else
            Sql = "CREATE OR REPLACE TRIGGER " & strTriggerName
            Sql = Sql & "        BEFORE " & strMode
            Sql = Sql & "   ON " & strOwner & strTbName
            Sql = Sql & "   REFERENCING OLD AS OLD NEW AS NEW"
            Sql = Sql & "   FOR EACH ROW "
            Sql = Sql & "   DECLARE"
            Sql = Sql & " BEGIN" & vbCrLf
            Sql = Sql & "	:NEW.TRG_UPYMD := sysdate;" & vbCrLf
            Sql = Sql & "	:NEW.TRG_UPCOMPUTER := SYS_CONTEXT('USERENV', 'HOST');" & vbCrLf
            Sql = Sql & "	:NEW.TRG_UPIP := SYS_CONTEXT('USERENV', 'IP_ADDRESS');" & vbCrLf
            Sql = Sql & "	:NEW.TRG_UPOSUSER := SYS_CONTEXT('USERENV', 'OS_USER');" & vbCrLf
            Sql = Sql & "	:NEW.TRG_UPORAUSER := SYS_CONTEXT('USERENV', 'SESSION_USER');" & vbCrLf
            Sql = Sql & "	:NEW.TRG_UPMODULE := SYS_CONTEXT('USERENV', 'MODULE');" & vbCrLf
            Sql = Sql & "END;"

        End If

        Cmd.Connection = objConn
        Cmd.CommandText = Sql
        Try

            Cmd.ExecuteNonQuery()
            CreateTableLogTrigger = eRetCode.ok

        Catch ex As Exception

            rMsg = vbCrLf & "SQL実行に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."

        Finally
            Cmd.Dispose()

        End Try

    End Function

#End Region

#Region "ログ連動用トリガーを削除"


    ''' <summary>
    ''' Drops the update audit trigger, named as in pCreateTableName2LogTrigger, by its unqualified
    ''' name; an Oracle error is reported through rErrMsg.
    ''' </summary>
    Public Function pDeleteTableName2LogTrigger( _
                   ByVal objConn As OracleConnection, ByVal strOwner As String, _
                   ByVal strTbName As String, ByRef rErrMsg As String) As eRetCode

        pDeleteTableName2LogTrigger = eRetCode.ok
        Dim strTriggerName As String = ""
        Dim strSql As String = ""
        Dim Cmd As New OracleCommand

        strTriggerName = "TRG_" & strTbName & "_UPD"

        strSql = "DROP TRIGGER " & strTriggerName

        Cmd.Connection = objConn
        Cmd.CommandText = strSql

        Try

            Cmd.ExecuteNonQuery()
            pDeleteTableName2LogTrigger = eRetCode.ok

        Catch ex As Exception

            rErrMsg = vbCrLf & "SQL実行に失敗しました."
            rErrMsg = rErrMsg & vbCrLf & " " & ex.Message
            rErrMsg = rErrMsg & vbCrLf & "のエラーがありました."

        Finally
            Cmd.Dispose()

        End Try

    End Function
#End Region


#Region "テーブル情報を返す"
    ''' <summary>
    ''' Reads storage statistics for one table into rInf. "HR.EMP" is split at the first dot, giving
    ''' PosOwner 3, owner HR and table EMP, and is read from DBA_TABLES; a bare name is read from
    ''' USER_TABLES. No matching row returns failed with rInf untouched.
    ''' </summary>
    Public Function pGetTableName2UserTables(ByVal objConn As OracleConnection, ByVal strTbName As String, ByRef rInf As pinfUserTables) As eRetCode

        pGetTableName2UserTables = eRetCode.failed

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objDRder As OracleDataReader = Nothing
        Dim strTem As String = ""
        Dim strOwner As String = ""
        Dim PosOwner As Integer = InStr(strTbName, ".")
        Dim bolDBA As Boolean = False

        If PosOwner > 0 Then
            bolDBA = True
            strOwner = Mid(strTbName, 1, PosOwner - 1)
            strTbName = Mid(strTbName, PosOwner + 1)
        End If

        objCmd.BindByName = True
        strSql = "Select * "
        If Not bolDBA Then
            strSql = strSql & " From USER_TABLES "
            strSql = strSql & " Where TABLE_NAME = :pTbName "
            objCmd.Parameters.Add("pTbName", If(strTbName, ""))
        Else
            strSql = strSql & " From DBA_TABLES "
            strSql = strSql & " Where OWNER = :pOwner "
            strSql = strSql & " AND TABLE_NAME = :pTbName "
            objCmd.Parameters.Add("pOwner", If(strOwner, ""))
            objCmd.Parameters.Add("pTbName", If(strTbName, ""))
        End If

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objDRder = objCmd.ExecuteReader
            If objDRder.Read() Then
                With rInf
                    .TableSpace = pIn2String(objDRder("TABLESPACE_NAME").ToString(), False, "", False)
                    .RowNum = pIn2Number(objDRder("NUM_ROWS"))
                    .Block = pIn2Number(objDRder("BLOCKS"))
                    .AvgRowLen = pIn2Number(objDRder("AVG_ROW_LEN"))
                    .SampleSize = pIn2Number(objDRder("SAMPLE_SIZE"))
                    ' 2097152 becomes 2 after the two divisions; zero or negative values are kept
                    ' as read.
                    If .SampleSize > 0 Then
                        .SampleSize = .SampleSize / 1024 / 1024
                    End If

                    ' CDate throws on DBNull, so a table never analysed gets the 1900/01/01
                    ' sentinel instead of failing the whole read.
                    Try
                        .LastAnaDay = CDate(objDRder("LAST_ANALYZED"))
                    Catch ex As Exception
                        .LastAnaDay = CDate("1900/01/01")
                    End Try


                    strTem = pIn2String(objDRder("TEMPORARY"), False, "", False)

                    If UCase(strTem) = "Y" Then
                        .Temporary = True
                    Else
                        .Temporary = False
                    End If
                End With
                pGetTableName2UserTables = eRetCode.ok

            End If
            objDRder.Close()

        Catch ex As Exception
            rInf.ErrMsg = "USERTABLES情報の取得に失敗しました."
            rInf.ErrMsg = rInf.ErrMsg & vbCrLf & " " & ex.Message
            rInf.ErrMsg = rInf.ErrMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function
#End Region

#Region "レコード件数の取得"

    ''' <summary>
    ''' Counts rows with SELECT COUNT(*); strTbName goes into FROM as given, so it may be
    ''' owner-qualified like HR.EMP. rCount is left unchanged on failure.
    ''' </summary>
    Public Function pGetTableName2RecordCount(ByVal objConn As OracleConnection, ByVal strTbName As String, ByRef rCount As Double, ByRef rMsg As String) As eRetCode

        pGetTableName2RecordCount = eRetCode.failed

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objDRder As OracleDataReader = Nothing


        strSql = "Select COUNT(*) RECCOUNT From " & strTbName

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objDRder = objCmd.ExecuteReader
            If objDRder.Read() Then
                rCount = pIn2Number(objDRder("RECCOUNT"))
                pGetTableName2RecordCount = eRetCode.ok
            End If
            objDRder.Close()

        Catch ex As Exception
            rMsg = "テーブル件数の取得に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try
    End Function

#End Region


#Region "SQL分の実行"

    ''' <summary>
    ''' Runs DDL or DML that returns no rows. With bolChkSeparator the text is split on every ';'
    ''' and the parts run in turn on one command; a failing part is logged and the rest still run,
    ''' and any failure makes the result failed. rCount receives the affected-row count of the last
    ''' part that succeeded.
    ''' </summary>
    Public Function pODPExecSql2DDL( _
                   ByVal Sql As String, ByVal objConn As OracleConnection, _
                   Optional ByVal intRequestTimeOut As Integer = 0, _
                   Optional ByRef rMsg As String = Nothing, _
                   Optional ByVal bolChkSeparator As Boolean = True, _
                   Optional ByVal bolMessage1Line As Boolean = False, _
                   Optional ByRef rCount As Double = 0 _
                   ) As eRetCode

        pODPExecSql2DDL = eRetCode.failed
        Dim objCmd As New OracleCommand()
        Dim strEx As String = ""
        Dim intC As Integer = 0
        Dim TSql() As String
        Dim bolfd As Boolean = False
        Dim intPos As Integer = 0

        ' TRUNCATE needs confirmation when TRUNCATE occurs and the first TABLE comes after it:
        ' "truncate table emp" gives positions 1 and 10 and prompts, while in "select * from
        ' table_a; truncate" TABLE comes first at 15, so there is no prompt.
        intPos = InStr(UCase(Sql), "TRUNCATE")
        If intPos > 0 And InStr(UCase(Sql), "TABLE") > intPos Then
            strEx = "TRUNCATE TABLE　を実行しようとしています。"
            strEx = strEx & vbCrLf & "テーブルの内容が全て消えます."
            strEx = strEx & vbCrLf & "復元できません."
            strEx = strEx & vbCrLf & "実行しますか?"
            ' No is the default button, so pressing Enter cancels the truncate and nothing runs.
            pRetMsgBox = MsgBox(strEx, MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo, "確認")
            If pRetMsgBox = MsgBoxResult.No Then
                Return eRetCode.failed
            End If
        End If

        ReDim TSql(0)
        TSql(0) = Sql


        If bolChkSeparator Then

            If UBound(TSql) = 0 Then
                ' Splitting would cut PL/SQL bodies, whose statements end in ';', so callers
                ' running a trigger or block pass bolChkSeparator False, as
                ' pODPCreateLogHisTrigger does. A trailing ';' leaves an empty last part, which is
                ' skipped below.
                TSql = Split(Sql, ";")
            End If
        End If

        rMsg = "DDL/DMLの実行"
        For intC = 0 To UBound(TSql)

            ' The trimmed, whitespace-stripped copy only decides whether the part is empty; the
            ' untouched part is what runs, so its line breaks reach Oracle.
            Sql = Trim(TSql(intC))

            If InStr(Sql, vbCrLf) > 0 Then
                Sql = Replace(Sql, vbCrLf, "")
            End If
            If InStr(Sql, vbLf) > 0 Then
                Sql = Replace(Sql, vbLf, "")
            End If
            If InStr(Sql, vbCr) > 0 Then
                Sql = Replace(Sql, vbCr, "")
            End If
            If InStr(Sql, vbTab) > 0 Then
                Sql = Replace(Sql, vbTab, "")
            End If

            If Sql = "" Then
            Else

                Sql = TSql(intC)
                rMsg = rMsg & vbCrLf & "------------------------------------------"


                objCmd.Connection = objConn
                ' intRequestTimeOut is in seconds; the default 0 means the command has no time
                ' limit.
                objCmd.CommandTimeout = intRequestTimeOut
                objCmd.CommandText = Sql
                Try

                    rCount = objCmd.ExecuteNonQuery()
                    ' Parts are numbered by their split position, counting skipped empty ones, so
                    ' in "a;;b" the statement b is reported as number 3.
                    rMsg = rMsg & vbCrLf & (intC + 1).ToString & " のSQL文、正常終了しました."
                Catch ex As Exception
                    If bolMessage1Line = False Then
                        rMsg = rMsg & vbCrLf & (intC + 1).ToString & " のSQL文"
                        rMsg = rMsg & vbCrLf & "SQL実行に失敗しました."
                        rMsg = rMsg & vbCrLf & " " & ex.Message
                        rMsg = rMsg & vbCrLf & "のエラーがありました."
                    Else
                        ' In one-line mode rMsg is replaced rather than extended, so only the last
                        ' error's text remains.
                        rMsg = ex.Message
                    End If
                    bolfd = True
                End Try

            End If
        Next
        ' One command serves every part, so it is disposed only after the last one.
        objCmd.Dispose()
        If bolfd Then
        Else
            pODPExecSql2DDL = eRetCode.ok
        End If
    End Function

#End Region


#Region "ユーザーIDのチェック"

    ''' <summary>
    ''' Returns ok when DBA_USERS has a row for the exact user name; unquoted user names are stored
    ''' in upper case, so "hr" does not find HR.
    ''' </summary>
    Public Function pODPChkUserName(ByVal objConn As OracleConnection, ByVal strUserName As String, ByRef rMsg As String) As eRetCode

        pODPChkUserName = eRetCode.failed

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objDRder As OracleDataReader = Nothing


        strSql = "Select * "
        strSql = strSql & " From DBA_USERS "
        strSql = strSql & " Where USERNAME = :pUserName "
        objCmd.BindByName = True
        objCmd.Parameters.Add("pUserName", If(strUserName, ""))

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objDRder = objCmd.ExecuteReader
            If objDRder.Read() = False Then
                rMsg = strUserName & vbCrLf & "ユーザー名は存在しません."
            Else
                pODPChkUserName = eRetCode.ok
            End If
            objDRder.Close()

        Catch ex As Exception
            rMsg = "ユーザー名チェックに失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function

#End Region

#Region "ユーザーIDの取得"

    ''' <summary>
    ''' Lists user names from DBA_USERS, only accounts whose ACCOUNT_STATUS is OPEN unless
    ''' bolAllUser is True. With no rows rUserName keeps one unassigned element and the result is
    ''' failed.
    ''' </summary>
    Public Function pODPGetUserName(ByVal objConn As OracleConnection, ByRef rUserName() As String, ByRef rMsg As String, Optional ByVal bolAllUser As Boolean = False) As eRetCode

        pODPGetUserName = eRetCode.failed

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objDRder As OracleDataReader = Nothing
        Dim Count As Integer = -1

        ReDim rUserName(0)

        strSql = "Select USERNAME "
        strSql = strSql & " From DBA_USERS "
        If bolAllUser = False Then
            strSql = strSql & " where ACCOUNT_STATUS = 'OPEN'"
        End If

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objDRder = objCmd.ExecuteReader
            While objDRder.Read()

                Count += 1
                ReDim Preserve rUserName(Count)
                rUserName(Count) = objDRder("USERNAME").ToString

            End While
            If Count > -1 Then
                pODPGetUserName = eRetCode.ok
            End If
            objDRder.Close()

        Catch ex As Exception
            rMsg = "ユーザー名チェックに失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function


#End Region


#Region "Oracle.パラメータの取得処理"


    ''' <summary>
    ''' Reads every V$PARAMETER row, ordered by name, into rInf with its display value and
    ''' description.
    ''' </summary>
    Public Function pODPOraGetParameters(ByVal objConn As OracleConnection, ByRef rInf() As pinfParam, ByRef rMsg As String) As eRetCode
        pODPOraGetParameters = eRetCode.failed

        Dim strSql As String = ""
        Dim Count As Integer = -1
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        ReDim rInf(0)
        strSql = "Select * from V$PARAMETER "
        strSql = strSql & " Order by NAME"

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            While objRecd.Read()

                Count += 1
                ReDim Preserve rInf(Count)

                rInf(Count).Name = objRecd("NAME").ToString()
                rInf(Count).Value = objRecd("DISPLAY_VALUE").ToString
                rInf(Count).Desc = objRecd("DESCRIPTION").ToString

            End While
            objRecd.Close()
            objRecd.Dispose()
            If Count > -1 Then pODPOraGetParameters = eRetCode.ok
        Catch ex As Exception
            rMsg = "パラメータ一覧の取得に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function

#End Region

#Region "index情報の取得処理"

    ''' <summary>
    ''' Switches index usage monitoring on or off for the current user's indexes.
    ''' pODPGetMonitoringIndexName picks only the indexes whose state differs from the target, then
    ''' each gets ALTER INDEX name MONITORING USAGE or NOMONITORING USAGE through pODPExecSql2DDL.
    ''' The result of each ALTER is not checked, and ok is returned after the loop.
    ''' </summary>
    Public Function pODPIndexMonitoring(ByVal objConn As OracleConnection, ByVal bolOn As Boolean, ByRef rMsg As String) As eRetCode
        pODPIndexMonitoring = eRetCode.failed

        Dim Index() As String
        Dim Sql As String = ""
        Dim Count As Integer = 0
        Dim strOn As String = ""

        ReDim Index(0)

        If bolOn Then
            strOn = "MONITORING"
        Else
            strOn = "NOMONITORING"
        End If
        rMsg = ""
        pRetVal = pODPGetMonitoringIndexName(objConn, bolOn, Index, rMsg)
        If pRetVal = eRetCode.failed Then
            ' A failed query leaves its own message; without one, no index needed changing.
            If rMsg = "" Then rMsg = "すべてのインデックスがモニタリング設定されています."
            Return eRetCode.failed
        End If

        For Count = 0 To UBound(Index)


            Sql = "ALTER INDEX " & Index(Count) & " " & strOn & " USAGE"

            pRetVal = pODPExecSql2DDL(Sql, objConn)

        Next
        pODPIndexMonitoring = eRetCode.ok

    End Function

    ''' <summary>
    ''' Lists the names of all indexes in USER_INDEXES, in the order the view returns them.
    ''' </summary>
    Public Function pODPGetIndexName(ByVal objConn As OracleConnection, ByRef rIndex() As String, ByRef rMsg As String) As eRetCode

        pODPGetIndexName = eRetCode.failed

        Dim strSql As String = ""
        Dim Count As Integer = -1
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        ReDim rIndex(0)


        strSql = " Select * "
        strSql = strSql & " FROM USER_INDEXES "

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            While objRecd.Read()

                Count += 1
                ReDim Preserve rIndex(Count)

                rIndex(Count) = objRecd("INDEX_NAME").ToString()

            End While
            objRecd.Close()
            If Count > -1 Then pODPGetIndexName = eRetCode.ok
        Catch ex As Exception
            rMsg = "パラメータ一覧の取得に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function


#End Region

#Region "index員.フィールド"
    ''' <summary>
    ''' Lists the columns of one index by COLUMN_POSITION, with DESCEND giving ASC or DESC for each
    ''' in the parallel rDescend array.
    ''' </summary>
    Public Function pODPGetIndexName2IndexFields(ByVal objConn As OracleConnection, _
                                                    ByVal strIndexName As String, _
                                                    ByRef rName() As String, ByRef rDescend() As String, ByRef rMsg As String) As eRetCode

        pODPGetIndexName2IndexFields = eRetCode.failed

        Dim strSql As String = ""
        Dim Count As Integer = -1
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing


        ReDim rName(0)
        ReDim rDescend(0)

        rMsg = ""
        strSql = "select"
        strSql = strSql & " COLUMN_NAME,DESCEND"
        strSql = strSql & " from USER_IND_COLUMNS"
        strSql = strSql & " Where INDEX_NAME = :pIndexName"
        strSql = strSql & " order by INDEX_NAME,TABLE_NAME,COLUMN_POSITION"
        objCmd.BindByName = True
        objCmd.Parameters.Add("pIndexName", If(strIndexName, ""))
        Try

            objCmd.Connection = objConn
            objCmd.CommandText = strSql
            objRecd = objCmd.ExecuteReader
            While objRecd.Read()

                Count += 1
                ReDim Preserve rName(Count)
                ReDim Preserve rDescend(Count)
                rName(Count) = objRecd("COLUMN_NAME").ToString()
                rDescend(Count) = objRecd("DESCEND").ToString()
            End While
            objRecd.Close()
            If Count > -1 Then pODPGetIndexName2IndexFields = eRetCode.ok

        Catch ex As Exception
            rMsg = "インデックス.フィールド名の取得に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function

#End Region

#Region "インデックスモニタリング対象Index取得"

    ''' <summary>
    ''' Chooses indexes whose monitoring state must change. For bolOn every USER_INDEXES entry is
    ''' outer-joined to V$OBJECT_USAGE and NVL turns a missing usage row into 'NO'; for off, only
    ''' rows already 'YES' are read. No match returns failed with rMsg unchanged, which
    ''' pODPIndexMonitoring relies on.
    ''' </summary>
    Public Function pODPGetMonitoringIndexName(ByVal objConn As OracleConnection, ByVal bolOn As Boolean, ByRef rIndex() As String, ByRef rMsg As String) As eRetCode

        pODPGetMonitoringIndexName = eRetCode.failed

        Dim strSql As String = ""
        Dim Count As Integer = -1
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        ReDim rIndex(0)

        If bolOn Then

            strSql = " Select i.INDEX_NAME ,NVL(o.monitoring,'NO') monitoring"
            strSql = strSql & " FROM USER_INDEXES i"
            strSql = strSql & "   LEFT OUTER JOIN v$object_usage o "
            strSql = strSql & "   ON  i.INDEX_NAME = o.INDEX_NAME "
        Else
            strSql = "Select INDEX_NAME ,monitoring "
            strSql = strSql & " from v$object_usage "
            strSql = strSql & " Where monitoring = 'YES' "
        End If

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            While objRecd.Read()

                If bolOn Then
                    '逆にして対応 ない場合は設定対象
                    If pIn2String(objRecd("monitoring"), False, "", False) = "NO" Then
                        Count += 1
                        ReDim Preserve rIndex(Count)
                        rIndex(Count) = objRecd("INDEX_NAME").ToString()
                    End If
                Else
                    If pIn2String(objRecd("monitoring"), False, "", False) = "YES" Then
                        Count += 1
                        ReDim Preserve rIndex(Count)
                        rIndex(Count) = objRecd("INDEX_NAME").ToString()
                    End If
                End If

            End While
            objRecd.Close()
            If Count > -1 Then pODPGetMonitoringIndexName = eRetCode.ok

        Catch ex As Exception
            rMsg = "パラメータ一覧の取得に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function

#End Region

#Region "Logファイル取得用トリガーがある/ない"

    ''' <summary>
    ''' Returns ok when the history insert trigger exists, in USER_TRIGGERS or, with an owner, in
    ''' DBA_TRIGGERS for that owner; only the insert trigger's name is checked, not its _UPD
    ''' partner.
    ''' </summary>
    Public Function pODPChkHisLogTrigger(ByVal objConn As OracleConnection, ByVal strOwner As String, ByVal strTbName As String, ByRef rMsg As String) As eRetCode

        pODPChkHisLogTrigger = eRetCode.failed

        Dim strSql As String = ""
        Dim strTriggerName As String = CreateTableName2HisLogTriggerName(strTbName)
        Dim objCmd As New OracleCommand
        Dim objDRder As OracleDataReader = Nothing

        objCmd.BindByName = True
        If IsNull(strOwner, True) Then
            strSql = " select * from USER_TRIGGERS "
            strSql = strSql & " where trigger_name = :pTriggerName "
            objCmd.Parameters.Add("pTriggerName", strTriggerName)
        Else
            strSql = " select * from DBA_TRIGGERS "
            strSql = strSql & " where trigger_name = :pTriggerName "
            strSql = strSql & " And owner = :pOwner "
            objCmd.Parameters.Add("pTriggerName", strTriggerName)
            objCmd.Parameters.Add("pOwner", strOwner)
        End If

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objDRder = objCmd.ExecuteReader
            If objDRder.Read() = False Then
            Else
                pODPChkHisLogTrigger = eRetCode.ok
            End If
            objDRder.Close()

        Catch ex As Exception
            rMsg = "ユーザー名チェックに失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function
#End Region


#Region "Trigger名の作成"

    ''' <summary>
    ''' Derives the history trigger name; pODPCreateLogHisTrigger appends _UPD for its second
    ''' trigger.
    ''' </summary>
    Private Function CreateTableName2HisLogTriggerName(ByVal strName As String) As String
        CreateTableName2HisLogTriggerName = "TRG_HIS_" & strName
    End Function

#End Region

#Region "Logファイル取得用トリガーを作成"


    ''' <summary>
    ''' Creates two row triggers that copy each change into LOG_&lt;table&gt;: TRG_HIS_&lt;table&gt;
    ''' before INSERT copies :NEW values, and TRG_HIS_&lt;table&gt;_UPD before UPDATE OR DELETE
    ''' copies :OLD values. The log table must hold every column of the source plus
    ''' CREATE_RECORD_MODE, which receives the action word held in varMODE.
    ''' </summary>
    Public Function pODPCreateLogHisTrigger( _
                    ByVal objConn As OracleConnection, _
                    ByVal strOwner As String, ByVal strTbName As String, _
                    ByRef rMsg As String) As eRetCode

        pODPCreateLogHisTrigger = eRetCode.failed

        Dim infFd() As pinfFd
        Dim Count As Integer = 0
        Dim Pos As Integer = 0
        Dim Sql As String = ""
        Dim strTriggerName As String = CreateTableName2HisLogTriggerName(strTbName)
        ' The log table is qualified with strOwner in the INSERT, while the trigger itself is
        ' placed on the unqualified table.
        Dim strLogName As String = "LOG_" & strTbName
        Dim strWork As String = ""
        Dim strField As String = ""
        Dim strLF As String = vbLf


        ReDim infFd(0)

        ' Columns are read from the current user's schema, so the INSERT lists the columns of the
        ' unqualified table whatever strOwner is.
        pRetVal = pODPGetTableName2ColumnInfo(objConn, "", strTbName, infFd, rMsg)
        If pRetVal = eRetCode.failed Then
            Return eRetCode.failed
        End If

        If Not IsNull(strOwner, True) Then
            If InStr(strOwner, ".") = 0 Then
                strOwner &= "."

            End If
        End If

        ' Pass 0 builds the insert trigger and pass 1 the update/delete trigger; each pass assigns
        ' the function result, so the value returned is that of pass 1.
        For Pos = 0 To 1
            If Pos = 0 Then
                Sql = "CREATE OR REPLACE TRIGGER " & strTriggerName & strLF
                Sql = Sql & "        BEFORE INSERT" & strLF
                strWork = " :NEW."
            Else
                Sql = "CREATE OR REPLACE TRIGGER " & strTriggerName & "_UPD" & strLF
                Sql = Sql & "        BEFORE UPDATE OR DELETE " & strLF
                strWork = " :OLD."
            End If


            Sql = Sql & "   ON " & strTbName & strLF
            Sql = Sql & "   REFERENCING OLD AS OLD NEW AS NEW" & strLF
            Sql = Sql & "   FOR EACH ROW " & strLF
            Sql = Sql & "   DECLARE " & strLF
            Sql = Sql & "   varMODE VARCHAR2(10); " & strLF
            Sql = Sql & " BEGIN" & strLF
            ' The insert trigger always takes the INSERTING branch; the update/delete trigger
            ' tells its two cases apart with DELETING.
            Sql = Sql & "   IF INSERTING THEN " & strLF
            Sql = Sql & "       varMODE := 'INSERT';" & strLF
            Sql = Sql & "   ELSIF DELETING THEN " & strLF
            Sql = Sql & "       varMODE := 'DELETE';" & strLF
            Sql = Sql & "   ELSE" & strLF
            Sql = Sql & "       varMODE := 'UPDATE';" & strLF
            Sql = Sql & "   END IF;"
            Sql = Sql & strLF

            Sql = Sql & " INSERT INTO " & strOwner & strLogName & strLF
            Sql = Sql & " (" & vbCrLf
            For Count = 0 To UBound(infFd)

                If Count = 0 Then
                    ' The first column is written without a leading comma and later ones with one,
                    ' keeping the list valid.
                    Sql = Sql & "  " & infFd(Count).FieldName & strLF

                Else
                    ' CREATE_RECORD_MODE is skipped in the loop and written once at the end, where
                    ' varMODE fills it instead of the row's own value.
                    If UCase(infFd(Count).FieldName) = "CREATE_RECORD_MODE" Then
                        Continue For
                    End If
                    Sql = Sql & "," & infFd(Count).FieldName & strLF
                End If
            Next

            Sql = Sql & " , CREATE_RECORD_MODE" & strLF

            Sql = Sql & ") "

            Sql = Sql & " VALUES(" & strLF
            ' The value list walks the same columns with the same skip, so each :NEW or :OLD value
            ' lines up with its column name in the list above.
            For Count = 0 To UBound(infFd)

                strField = strWork & infFd(Count).FieldName

                If Count = 0 Then
                    Sql = Sql & strField & strLF
                Else
                    If UCase(infFd(Count).FieldName) = "CREATE_RECORD_MODE" Then
                        Continue For
                    End If
                    Sql = Sql & "," & strField & strLF
                End If

            Next

            Sql = Sql & ", varMODE "

            Sql = Sql & " );" & strLF
            Sql = Sql & "END;" & strLF

            ' The separator check is off because the trigger body contains ';' and must reach
            ' Oracle as one statement.
            pODPCreateLogHisTrigger = pODPExecSql2DDL(Sql, objConn, 0, rMsg, False, False)
        Next
    End Function

#End Region

#Region "Objectの定義を出力"

    ''' <summary>
    ''' Returns the DDL text of one object of the current user. Triggers, views and materialized
    ''' views are read from USER_SOURCE, USER_VIEWS and USER_MVIEWS; the other listed types go
    ''' through DBMS_METADATA.GET_DDL. An unknown type returns an empty string, and query errors are
    ''' shown in a message box.
    ''' </summary>
    Public Function pODPGetObjectDDL(ByVal objConn As OracleConnection, ByVal strObjectName As String) As String
        pODPGetObjectDDL = ""

        Dim strSql As String = ""
        Dim strTypeName As String = ""
        Dim bolType As Boolean = False
        Dim objCmd As New OracleCommand
        Dim objDRder As OracleDataReader = Nothing
        Dim strDdl As String = ""
        Dim strWork As String = ""
        Dim Count As Integer = 0

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        '名前からタイプを取得-----------------------------------------------
        strTypeName = GetObjectName2ObjectType(objConn, strObjectName)

        If Not IsNull(strTypeName, True) Then
            strTypeName = UCase(strTypeName)
        End If

        ' Some OBJECT_TYPE names are changed to the names DBMS_METADATA takes, e.g. PACKAGE BODY
        ' to PACKAGE_BODY.
        Select Case strTypeName
            Case "TABLE", "INDEX", "SEQUENCE"
                bolType = True
            Case "PROCEDURE", "FUNCTION"
                bolType = True
            Case "JAVA RESOURCE"
                bolType = True
                strTypeName = "JAVA_SOURCE"
            Case "PACKAGE"
                bolType = True
            Case "PACKAGE BODY"
                bolType = True
                strTypeName = "PACKAGE_BODY"
            Case "SYNONYM"
                bolType = True
            Case "TRIGGER"
                bolType = True
                ' USER_SOURCE returns one row per source line; ordering by line lets the rows be
                ' joined back in order.
                strSql = "select text ddlsource from user_source where name = :pObjectName"
                strSql = strSql & " order by line"
            Case "VIEW"
                bolType = True
                strSql = "select text ddlsource from user_views where view_name = :pObjectName"
                ' The maximum view text length is read once per connection and reused by later
                ' calls.
                If mintViewLen = -1 Then
                    mintViewLen = pODPGetVierText2MaxLen(objConn)
                End If
                ' USER_VIEWS.TEXT is a LONG column, fetched only up to this size.
                objCmd.InitialLONGFetchSize = mintViewLen

            Case "MATERIALIZED VIEW"
                bolType = True
                strSql = "select query ddlsource from user_mviews where mview_name = :pObjectName"
                ' USER_MVIEWS.QUERY is a LONG column too, fetched whole.
                objCmd.InitialLONGFetchSize = -1
            Case Else
        End Select

        If bolType Then
            '特定の便宜上name列・view_name列・mview_name列の場合

            objCmd.BindByName = True
            ' Only types without their own query reach here; both the type and the object name
            ' then bind into GET_DDL.
            If strSql = "" Then

                '共通対応
                strSql = "select dbms_metadata.get_ddl(:pTypeName, :pObjectName) ddlsource from dual"
                objCmd.Parameters.Add("pTypeName", If(strTypeName, ""))

            End If
            objCmd.Parameters.Add("pObjectName", If(strObjectName, ""))

            objCmd.Connection = objConn
            objCmd.CommandText = strSql

            Try
                objDRder = objCmd.ExecuteReader
                ' Rows are concatenated in read order without any separator between them.
                While objDRder.Read()
                    Count = Count + 1
                    strWork = pIn2String(objDRder("ddlsource"), False, "", False)

                    If InStr(vbCrLf, strWork) > 0 Then
                        strWork = Replace(strWork, vbCrLf, "")
                    End If
                    If InStr(vbCr, strWork) > 0 Then
                        strWork = Replace(strWork, vbCr, "")
                    End If
                    If InStr(vbLf, strWork) > 0 Then
                        strWork = Replace(strWork, vbLf, "")
                    End If


                    If Not IsNull(strWork, True) Then
                        If Count = 1 Then
                            strDdl = objDRder("ddlsource")
                        Else
                            strDdl = strDdl & objDRder("ddlsource")
                        End If

                    End If
                End While
                objDRder.Close()

            Catch ex As Exception
                MsgBox("pGetObjectDDL" & vbCrLf & " " & ex.Message & vbCrLf & "のエラーがありました.", MsgBoxStyle.Critical, "確認")
            Finally
                objCmd.Dispose()
            End Try

            If Not IsNull(strDdl, True) Then
                strDdl = Replace(strDdl, vbCr, vbCrLf)
                strDdl = Replace(strDdl, vbLf, vbCrLf)


            End If

        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
        pODPGetObjectDDL = strDdl


    End Function

#End Region

#Region "オブジェクト名からタイプを取得"

    ''' <summary>
    ''' Looks up OBJECT_TYPE for a name in USER_OBJECTS. If several objects share the name, such as
    ''' a package and its body, the type of the last row read is kept; a missing name returns an
    ''' empty string.
    ''' </summary>
    Private Function GetObjectName2ObjectType(ByVal objConn As OracleConnection, ByVal strObjectName As String) As String
        GetObjectName2ObjectType = ""

        Dim strWork As String = ""
        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objDRder As OracleDataReader = Nothing

        strSql = "Select OBJECT_TYPE from USER_OBJECTS "
        strSql = strSql & " Where OBJECT_NAME = :pObjectName "
        objCmd.BindByName = True
        objCmd.Parameters.Add("pObjectName", If(strObjectName, ""))

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objDRder = objCmd.ExecuteReader

            While objDRder.Read()
                strWork = objDRder("OBJECT_TYPE")
            End While
            objDRder.Close()

        Catch ex As Exception
            MsgBox("GetObjectName2ObjectType" & vbCrLf & " " & ex.Message & vbCrLf & "のエラーがありました.", MsgBoxStyle.Critical, "確認")

        Finally

            objCmd.Dispose()

        End Try

        GetObjectName2ObjectType = strWork

    End Function

#End Region

#Region "サーバー名・サービス名の取得"
    ''' <summary>
    ''' Returns the instance host name from V$INSTANCE, or an empty string when the query fails,
    ''' since the error is swallowed.
    ''' </summary>
    Public Function pODPGetOraServerName(ByVal objConn As OracleConnection) As String
        pODPGetOraServerName = ""


        Dim strWork As String = ""
        Dim strSql As String = "select host_name from v$instance"
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            If objRecd.Read() Then
                strWork = pIn2String(objRecd("host_name"), False, "", False)
            End If
            objRecd.Close()
        Catch ex As Exception
        Finally
            objCmd.Dispose()
        End Try

        pODPGetOraServerName = strWork

    End Function
    ''' <summary>
    ''' Returns the service_names parameter, which can list several services separated by commas, or
    ''' an empty string on error.
    ''' </summary>
    Public Function pODPGetOraServiceName(ByVal objConn As OracleConnection) As String
        pODPGetOraServiceName = ""


        Dim strWork As String = ""
        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        strSql = "Select value from V$PARAMETER"
        strSql = strSql & " where name = 'service_names'"
        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            If objRecd.Read() Then
                strWork = pIn2String(objRecd("value"), False, "", False)
            End If
            objRecd.Close()
        Catch ex As Exception
        Finally
            objCmd.Dispose()
        End Try

        pODPGetOraServiceName = strWork

    End Function

#End Region


#Region "ARCHIVEモードの取得"

    ''' <summary>
    ''' Returns ok only when V$DATABASE reports LOG_MODE ARCHIVELOG; NOARCHIVELOG and any error give
    ''' failed.
    ''' </summary>
    Public Function pODPGetOraArchiveMode(ByVal objConn As OracleConnection) As eRetCode

        pODPGetOraArchiveMode = eRetCode.failed

        Dim strSql As String = "select name,created,log_mode from v$database"
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            If objRecd.Read() Then
                Dim strWork As String = pIn2String(objRecd("log_mode"), False, "", False)
                If strWork = "ARCHIVELOG" Then
                    pODPGetOraArchiveMode = eRetCode.ok

                End If
            End If
            objRecd.Close()
        Catch ex As Exception
        Finally
            objCmd.Dispose()
        End Try

    End Function

#End Region


#Region "アーカイブログ使用量取得処理"

    ''' <summary>
    ''' Reads the recovery area size limit and the space used by archived logs, both in bytes. One
    ''' UNION query returns two rows tagged 'settingsize' and 'logsize', which the loop routes to
    ''' rSize and rUsedSize; ok needs a limit above zero.
    ''' </summary>
    Public Function pODPGetOraArchiveLogSize(ByVal objConn As OracleConnection, ByRef rSize As Double, ByRef rUsedSize As Double) As eRetCode
        pODPGetOraArchiveLogSize = eRetCode.failed

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        rSize = 0
        rUsedSize = 0

        strSql = "select "
        strSql = strSql & " to_number(value) as value "
        strSql = strSql & " ,'settingsize' as name "
        strSql = strSql & " from v$parameter "
        strSql = strSql & "   where name = 'db_recovery_file_dest_size'"
        strSql = strSql & " union "
        strSql = strSql & "   SELECT "
        strSql = strSql & "	SUM(BLOCKS*BLOCK_SIZE) as value"
        strSql = strSql & " ,'logsize' as name"
        strSql = strSql & " FROM v$archived_log "
        ' Only archived logs not marked deleted count toward the used space.
        strSql = strSql & " WHERE deleted<>'YES'"

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            While objRecd.Read()


                If objRecd("name") = "settingsize" Then

                    rSize = pIn2Numeric(objRecd("value"))
                ElseIf objRecd("name") = "logsize" Then

                    rUsedSize = pIn2Numeric(objRecd("value"))

                End If

            End While

            If rSize > 0 Then
                pODPGetOraArchiveLogSize = eRetCode.ok
            End If
            objRecd.Close()
        Catch ex As Exception
        Finally
            objCmd.Dispose()
        End Try

        ' The conversion to megabytes runs after the Try, so an error still returns zeros;
        ' 4294967296 bytes become 4096.
        rSize = rSize / 1024 / 1024
        rUsedSize = rUsedSize / 1024 / 1024

    End Function


#End Region

#Region "タイプから名前一覧を取得"

    ''' <summary>
    ''' Lists the current user's objects of one OBJECT_TYPE, which must be spelled as USER_OBJECTS
    ''' stores it, e.g. 'TABLE' or 'PACKAGE BODY'.
    ''' </summary>
    Public Function pODPGetObjectType2tList(ByVal objConn As OracleConnection, ByVal strType As String, ByRef rList() As String, Optional ByRef rMsg As String = "") As eRetCode

        pODPGetObjectType2tList = eRetCode.failed

        Dim strSql As String = ""
        Dim Count As Integer = -1
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        ReDim rList(0)
        strSql = "Select OBJECT_NAME From USER_OBJECTS"
        strSql = strSql & " Where OBJECT_TYPE = :pType "
        objCmd.BindByName = True
        objCmd.Parameters.Add("pType", If(strType, ""))

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader

            While objRecd.Read()

                Count += 1
                ReDim Preserve rList(Count)

                rList(Count) = objRecd("OBJECT_NAME").ToString()

            End While
            objRecd.Close()
            If Count > -1 Then pODPGetObjectType2tList = eRetCode.ok
        Catch ex As Exception
            rMsg = "パラメータ一覧の取得に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try

    End Function

#End Region


#Region "テーブルスペース一覧の取得"


    ''' <summary>
    ''' Lists every tablespace name from DBA_TABLESPACES in name order.
    ''' </summary>
    Public Function pODPGetTableSpaceNameList(ByVal objConn As OracleConnection, ByRef rList() As String, Optional ByRef rMsg As String = "") As eRetCode

        pODPGetTableSpaceNameList = eRetCode.failed

        Dim strSql As String = ""
        Dim Count As Integer = -1
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        ReDim rList(0)
        strSql = "Select TABLESPACE_NAME from dba_tablespaces order by 1"

        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader

            While objRecd.Read()

                Count += 1
                ReDim Preserve rList(Count)

                rList(Count) = objRecd("TABLESPACE_NAME").ToString()

            End While
            objRecd.Close()
            If Count > -1 Then pODPGetTableSpaceNameList = eRetCode.ok
        Catch ex As Exception
            rMsg = "テーブルスペース一覧の取得に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
        Finally
            objCmd.Dispose()
        End Try


    End Function


#End Region


#Region "Describe処理"

    ''' <summary>
    ''' Checks that a statement runs by executing it and reading at most one row, which is
    ''' discarded; ok means it executed without an exception.
    ''' </summary>
    Public Function pODPExecuteDESC(ByVal objConn As OracleConnection, ByVal sql As String, ByRef rMsg As String) As eRetCode
        pODPExecuteDESC = eRetCode.failed

        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        Try
            objCmd.Connection = objConn
            objCmd.CommandText = sql

            objRecd = objCmd.ExecuteReader
            If objRecd.Read() Then

            End If
            objRecd.Close()
            objRecd.Dispose()
            pODPExecuteDESC = eRetCode.ok
        Catch ex As Exception
            rMsg = "Describeの処理に失敗しました."
            rMsg = rMsg & vbCrLf & " " & ex.Message
            rMsg = rMsg & vbCrLf & "のエラーがありました."
            pODPExecuteDESC = eRetCode.failed
        Finally
            objCmd.Dispose()
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Returns the comment of one of the current user's tables, an empty string if there is none,
    ''' and shows a message box on error.
    ''' </summary>
    Public Function pODPGetTableComment(ByVal objConn As OracleConnection, ByVal strTableName As String) As String
        pODPGetTableComment = ""

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        strSql = "select COMMENTS from USER_TAB_COMMENTS"
        strSql = strSql & " Where TABLE_NAME = :pTbName "
        objCmd.BindByName = True
        objCmd.Parameters.Add("pTbName", If(strTableName, ""))

        Try
            objCmd.Connection = objConn
            objCmd.CommandText = strSql

            objRecd = objCmd.ExecuteReader
            If objRecd.Read() Then
                pODPGetTableComment = pIn2String(objRecd("COMMENTS"), False, "", False)

            End If
            objRecd.Close()
        Catch ex As Exception
            MsgBox("pGetTableComment" & vbCrLf & " " & ex.Message & vbCrLf & "のエラーがありました.", MsgBoxStyle.Critical, "確認")
        Finally
            objCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the largest TEXT_LENGTH in DBA_VIEWS, or 0 on error; pODPGetObjectDDL uses it as the
    ''' LONG fetch size so a view's full text is read.
    ''' </summary>
    Public Function pODPGetVierText2MaxLen(ByVal objConn As OracleConnection) As Integer
        pODPGetVierText2MaxLen = 0


        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        Try
            objCmd.Connection = objConn
            objCmd.CommandText = "SELECT MAX(TEXT_LENGTH) AS MAXLEN FROM DBA_VIEWS"
            objRecd = objCmd.ExecuteReader
            If objRecd.Read() Then
                pODPGetVierText2MaxLen = pIn2Numeric(objRecd("MAXLEN"))
            End If
            objRecd.Close()
            objRecd.Dispose()
        Catch ex As Exception
            MsgBox("pGetVierText2MaxLen" & vbCrLf & " " & ex.Message & vbCrLf & "のエラーがありました.", MsgBoxStyle.Critical, "確認")
        End Try

    End Function


#Region "Oracleのバージョンを返す"

    ''' <summary>
    ''' Returns the instance version string from V$INSTANCE, or an empty string on error.
    ''' </summary>
    Public Function pODPGetOraVersion(ByVal objConn As OracleConnection) As String
        pODPGetOraVersion = ""

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        strSql = "select VERSION from V$INSTANCE"
        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            If objRecd.Read() Then
                pODPGetOraVersion = pIn2String(objRecd("VERSION"), False, "", False)
            End If
            objRecd.Close()
        Catch ex As Exception
        Finally
            objCmd.Dispose()
        End Try

    End Function
#End Region

#Region "StartUpTimeの取得"

    ''' <summary>
    ''' Returns the instance start time from V$INSTANCE as text, or an empty string on error.
    ''' </summary>
    Public Function pODPGetOraStartUpTime(ByVal objConn As OracleConnection) As String
        pODPGetOraStartUpTime = ""

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objRecd As OracleDataReader = Nothing

        strSql = "select STARTUP_TIME from V$INSTANCE"
        objCmd.Connection = objConn
        objCmd.CommandText = strSql

        Try
            objRecd = objCmd.ExecuteReader
            If objRecd.Read() Then
                pODPGetOraStartUpTime = pIn2String(objRecd("STARTUP_TIME"), False, "", False)
            End If
            objRecd.Close()
        Catch ex As Exception
        Finally
            objCmd.Dispose()
        End Try

    End Function
#End Region


#Region "Tabelコメントの更新"


    ''' <summary>
    ''' Sets a table comment with COMMENT ON TABLE. Single quotes in the text are doubled so it
    ''' stays one literal: it's becomes 'it''s'. Errors go to a message box and the result stays
    ''' failed.
    ''' </summary>
    Public Function pODPOraUpDateTableComment(ByVal objConn As OracleConnection, ByVal strTableName As String, ByVal strComment As String) As eRetCode

        pODPOraUpDateTableComment = eRetCode.failed
        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Try
            strSql = " Comment on table " & strTableName & " is " & " '" & Replace(strComment, "'", "''") & "'"
            objCmd.Connection = objConn
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            pODPOraUpDateTableComment = eRetCode.ok

        Catch ex As OracleException   'Oracleのエラーの場合
            MsgBox("pODPOraUpDateTableComment" & vbCrLf & " " & ex.Message & vbCrLf & "のエラーがありました.", MsgBoxStyle.Critical, "確認")
        Catch ex As Exception
            MsgBox("pODPOraUpDateTableComment" & vbCrLf & " " & ex.Message & vbCrLf & "のエラーがありました.", MsgBoxStyle.Critical, "確認")
        Finally
            objCmd.Dispose()
        End Try
    End Function

#End Region

#Region "Columnコメントの更新"

    ''' <summary>
    ''' Same as the table form but for one column, addressed as table.column.
    ''' </summary>
    Public Function pODPOraUpDateColumComment(ByVal objConn As OracleConnection, ByVal strTableName As String, ByVal strColumName As String, ByVal strComment As String) As eRetCode

        pODPOraUpDateColumComment = eRetCode.failed
        Dim strSql As String = ""
        Dim objCmd As New OracleCommand


        Try

            strSql = " Comment on column " & strTableName & "." & strColumName & " is " & " '" & Replace(strComment, "'", "''") & "'"
            objCmd.Connection = objConn
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            pODPOraUpDateColumComment = eRetCode.ok

        Catch ex As OracleException   'Oracleのエラーの場合
            MsgBox("pODPOraUpDateColumComment" & vbCrLf & " " & ex.Message & vbCrLf & "のエラーがありました.", MsgBoxStyle.Critical, "確認")
        Catch ex As Exception
            MsgBox("pODPOraUpDateColumComment" & vbCrLf & " " & ex.Message & vbCrLf & "のエラーがありました.", MsgBoxStyle.Critical, "確認")
        Finally
            objCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sets a comment on each listed column with one reused command. COMMENT is DDL and commits at
    ''' once, so if a later column fails, the earlier comments are already saved while the result is
    ''' failed.
    ''' </summary>
    Public Function pODPOraUpDateColumnComment(ByVal objConn As OracleConnection, ByVal strTableName As String, ByVal infColumn() As pinfColumn) As eRetCode

        pODPOraUpDateColumnComment = eRetCode.failed
        Dim strSql As String = ""
        Dim objCmd As New OracleCommand

        Try
            objCmd.Connection = objConn
            For Count As Integer = 0 To infColumn.Length - 1
                strSql = "comment on column "
                strSql = strSql & strTableName & "." & infColumn(Count).strColumnName
                strSql = strSql & " is '" & Replace(infColumn(Count).strComment, "'", "''") & "'"

                objCmd.CommandText = strSql
                objCmd.ExecuteNonQuery()
            Next

            pODPOraUpDateColumnComment = eRetCode.ok

        Catch ex As OracleException   'Oracleのエラーの場合
            MsgBox("pODPOraUpDateColumComment" & vbCrLf & " " & ex.Message & vbCrLf & "のエラーがありました.", MsgBoxStyle.Critical, "確認")
        Catch ex As Exception
            MsgBox("pOPPOraUpDateColumnComment" & vbCrLf & " " & ex.Message & vbCrLf & "のエラーがありました.", MsgBoxStyle.Critical, "確認")
        Finally
            objCmd.Dispose()
        End Try
    End Function

#End Region

#Region "SQL文の実行処理"

    ''' <summary>
    ''' Runs one query and binds the result to objSpread as a DataTable. With bolPutExplainPlan, the
    ''' query is prefixed with EXPLAIN PLAN FOR, and five rows describing that step and the
    ''' statement are added below the result. An Oracle error is handed back in rMsg.
    ''' </summary>
    Public Function pODPExecSql2SelectDataSet( _
                    ByVal Sql As String, _
                    ByVal objConn As OracleConnection, _
                    ByRef objSpread As DataGridView, _
                    Optional ByVal intNum As Integer = 0, _
                    Optional ByVal bolPutExplainPlan As Boolean = False, _
                    Optional ByRef rMsg As String = Nothing _
                    ) As eRetCode

        pODPExecSql2SelectDataSet = eRetCode.failed


        Dim objCmd As New OracleCommand()
        Dim objDRder As OracleDataReader = Nothing
        Dim strMsg As String = ""
        Dim stpw As New Stopwatch
        Dim stpwElapsedTime As New TimeSpan
        Dim intNo As Integer = 0
        Dim intViewLen As Integer = 0
        Dim strWork As String = ""
        Dim tmpTable As New DataTable
        Dim objAdapter As OracleDataAdapter = Nothing

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If InStr(UCase(Sql), "_VIEWS") > 0 Then
            'view定義の全文がはいるため長さを取得

            Try

                objCmd.Connection = objConn
                objCmd.CommandText = "SELECT MAX(TEXT_LENGTH) AS MAXLEN FROM DBA_VIEWS"
                objDRder = objCmd.ExecuteReader

                If objDRder.Read() Then
                    intViewLen = pIn2Numeric(objDRder("MAXLEN"))
                End If
                objDRder.Close()
                objDRder.Dispose()

            Catch ex As Exception

            End Try

        End If
        ' An existing EXPLAIN PLAN FOR prefix is not added twice.
        If bolPutExplainPlan Then
            If InStr(UCase(Sql), "EXPLAIN PLAN FOR") = 0 Then
                Sql = "EXPLAIN PLAN FOR" & vbCrLf & Sql
            End If
        End If

        ' Oracle rejects a trailing ';' sent through the driver, so every ';' is removed from the
        ' text.
        If InStr(Sql, ";") > 0 Then
            Sql = Replace(Sql, ";", "")
        End If

        '実行時間の計測を開始する
        stpw.Start()

        Try
            strMsg = ""

            objSpread.DataSource = ""
            If objSpread.Rows.Count > 0 Then
                objSpread.Rows.Clear()
            End If


            If objSpread.Columns.Count > 0 Then
                objSpread.Columns.Clear()

            End If

            ' The adapter creates its own command on objConn; Fill adds one DataTable column per
            ' result column and one row per result row.
            objAdapter = New OracleDataAdapter(Sql, objConn)
            objAdapter.Fill(tmpTable)

            objSpread.DataSource = tmpTable

            '実行時間の計測を停止する
            stpw.Stop()
            '実行時間を取得する
            stpwElapsedTime = stpw.Elapsed

            pODPExecSql2SelectDataSet = eRetCode.ok


            If bolPutExplainPlan Then
                ' The five explanation rows go in column 0 at the end of the grid, and only when
                ' the grid has a column; the last one shows the final statement with its prefix.
                If objSpread.ColumnCount > 0 Then
                    objSpread.RowCount = objSpread.RowCount + 5

                    objSpread(0, objSpread.RowCount - 5).Value = "■実行計画は、下記の手順で処理"
                    objSpread(0, objSpread.RowCount - 4).Value = "1.Select文の前方に、EXPLAIN PLAN FOR を付与"
                    objSpread(0, objSpread.RowCount - 3).Value = "2.SQL文を実行"
                    objSpread(0, objSpread.RowCount - 2).Value = "3.下記、SQL文を実行し、内容を出力"
                    objSpread(0, objSpread.RowCount - 1).Value = " " & Sql
                    objSpread.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                End If
            Else
            End If
        Catch exOR As OracleException
            Dim colErr As OracleErrorCollection = Nothing
            Dim Pos1 As Integer = 0
            Dim Pos2 As Integer = 0
            Dim strTim As String = ""

            '------------------------------------------------------------
            'SQL実行エラー
            '------------------------------------------------------------
            colErr = exOR.Errors

            ' Every error in the collection is listed, since one failure can carry several Oracle
            ' messages.
            strMsg = "SQL実行に失敗しました."

            strWork = colErr(0).Message

            For intNo = 0 To colErr.Count - 1

                strMsg = strMsg & vbCrLf & " " & colErr(intNo).Message

            Next
            strMsg = strMsg & vbCrLf & "のエラーがありました."
            rMsg = strMsg

            Pos1 = InStr(strWork, """")
            If Pos1 > 0 Then
                Pos2 = InStr(Pos1 + 1, strWork, """")

                strTim = Mid(strWork, Pos1 + 2, Pos2 - 2 - Pos1)

                Pos1 = InStr(UCase(Sql), UCase(strTim))

            End If

        Finally
            objCmd.Dispose()
        End Try
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Function


#End Region


    ''' <summary>
    ''' Maps a .NET type name to a short Japanese label: "System.Decimal" is lower-cased, stripped
    ''' to "decimal" and labelled as a number. Unlisted types return the stripped lower-case name,
    ''' e.g. "int32".
    ''' </summary>
    Public Function pgetTypeJPN(ByVal strType As String) As String
        pgetTypeJPN = strType.ToLower
        If pgetTypeJPN.IndexOf("system.") > -1 Then
            pgetTypeJPN = pgetTypeJPN.Replace("system.", "")
        End If

        Select Case pgetTypeJPN.ToLower
            Case "decimal"
                pgetTypeJPN = "数値"
            Case "string"
                pgetTypeJPN = "文字"
            Case "datetime"
                pgetTypeJPN = "日付/時間"
            Case Else

        End Select

    End Function

#Region "ZZTableInfoがあるか"

    ''' <summary>
    ''' Returns ok when the current user owns the helper table; the literal in this query must stay
    ''' equal to pTABLE_INFO.
    ''' </summary>
    Public Function pODPOraChkZZTableInfo(ByVal objConn As OracleConnection) As eRetCode

        pODPOraChkZZTableInfo = eRetCode.failed

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objDRder As OracleDataReader = Nothing

        strSql = " Select  "
        strSql = strSql & " TABLE_NAME "
        strSql = strSql & " FROM USER_TABLES "
        strSql = strSql & " WHERE TABLE_NAME = 'ZZ_TABLEINFO_' "

        objCmd.Connection = objConn
        objCmd.CommandText = strSql
        Try
            objDRder = objCmd.ExecuteReader
            If objDRder.Read() Then
                pODPOraChkZZTableInfo = eRetCode.ok
            End If
            objDRder.Close()

        Catch ex As Exception
        Finally
            objCmd.Dispose()
        End Try

    End Function

#End Region

#Region "ZZTableInfoの取得"

    ''' <summary>
    ''' Returns the display name stored for a table in the helper table, or an empty string when
    ''' there is no row or any error.
    ''' </summary>
    Public Function pODPOraGetTableInfotoJPNName(ByVal objConn As OracleConnection, ByVal strTableName As String) As String
        pODPOraGetTableInfotoJPNName = ""

        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Dim objDRder As OracleDataReader = Nothing

        strSql = " Select  "
        strSql = strSql & " jpn_name "
        strSql = strSql & " FROM " & pTABLE_INFO
        strSql = strSql & " WHERE TABLE_NAME = :pTbName "
        objCmd.BindByName = True
        objCmd.Parameters.Add("pTbName", If(strTableName, ""))

        objCmd.Connection = objConn
        objCmd.CommandText = strSql
        Try
            objDRder = objCmd.ExecuteReader
            If objDRder.Read() Then

                pODPOraGetTableInfotoJPNName = pIn2String(objDRder("jpn_name"), False, "", False)

            End If
            objDRder.Close()

        Catch ex As Exception
        Finally
            objCmd.Dispose()
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Sets the display name of a table that already has a row in the helper table. A table without
    ''' a row updates nothing, yet the result is ok since no exception occurs.
    ''' </summary>
    Public Function pODPOraUpDateZZTableInfo(ByVal objConn As OracleConnection, ByVal strTableName As String, ByVal strJPNName As String) As eRetCode

        pODPOraUpDateZZTableInfo = eRetCode.failed
        Dim strSql As String = ""
        Dim objCmd As New OracleCommand
        Try

            strSql = " UPDATE " & pTABLE_INFO
            strSql = strSql & " SET "
            strSql = strSql & " JPN_NAME = :pJpnName "
            strSql = strSql & " WHERE TABLE_NAME = :pTbName "
            objCmd.BindByName = True
            objCmd.Parameters.Add("pJpnName", If(strJPNName, ""))
            objCmd.Parameters.Add("pTbName", If(strTableName, ""))

            objCmd.Connection = objConn
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            pODPOraUpDateZZTableInfo = eRetCode.ok

        Catch ex As OracleException   'Oracleのエラーの場合
            MsgBox("pODPOraUpDateZZTableInfo" & vbCrLf & " " & ex.Message & vbCrLf & "のエラーがありました.", MsgBoxStyle.Critical, "確認")

        Catch ex As Exception
            MsgBox("pODPOraUpDateZZTableInfo" & vbCrLf & " " & ex.Message & vbCrLf & "のエラーがありました.", MsgBoxStyle.Critical, "確認")

        Finally
            objCmd.Dispose()

        End Try
    End Function


End Module
