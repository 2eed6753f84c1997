' Provides Oracle-related string helpers: parsing a user/password@connection string, classifying
' SQL text by statement kind, and shared structures and name constants for fields, parameters and
' triggers. The public fields at the top are module-wide state that any part of the program can
' read or set. Both functions work on strings alone and open no connection.
Option Explicit On

Imports Oracle.ManagedDataAccess.Client

Module basOracle

	''' <summary>
	''' Module-wide connection settings. They start empty, and pSysDba starts False.
	''' </summary>
	Public pDataSource As String = ""
	Public pUser As String = ""
	Public pPass As String = ""
    Public pSysDba As Boolean = False
    ''' <summary>
    ''' Splits at "@" first, then splits the part before it at "/", so "usr/pw@db" gives rUser
    ''' "usr", rPass "pw" and rConn "db". A missing or repeated separator returns failed with a
    ''' message in rMsg.
    ''' </summary>
    Public Function pInCommand2UserPassConn(ByVal strIn As String, ByRef rUser As String, ByRef rPass As String, ByRef rConn As String, ByRef rMsg As String) As basComm.eRetCode
        pInCommand2UserPassConn = basComm.eRetCode.failed
        Dim strAry$(0)
        ' All outputs are cleared first, so callers see empty strings for any part the parse did
        ' not reach.
        rUser = "" : rPass = "" : rConn = "" : rMsg = ""
        strAry = Split(strIn, "@")
        If UBound(strAry) = 0 Then
            rMsg = "接続先が未設定です."
        ElseIf UBound(strAry) > 1 Then
            rMsg = "入力文字列が不正です." & strIn
        Else
            ' rConn is set before the password check, so input like "usr@db" fails yet still
            ' returns "db" in rConn.
            rConn = strAry(1)
            strAry = Split(strAry(0), "/")
            If UBound(strAry) = 0 Then
                rMsg = "パスワードが未設定です."
            ElseIf UBound(strAry) > 1 Then
                rMsg = "入力文字列が不正です." & strIn
            Else
                rUser = strAry(0) : rPass = strAry(1)
                pInCommand2UserPassConn = basComm.eRetCode.ok
            End If
        End If
	End Function
    Public Enum eSQLMode
        eSelect = 0
        eInSert = 1
        eDelete = 2
        eUpDate = 3
        eTruncate = 4
        eFunc = 5
        eDesc = 6
        eAnalyze = 7
        eOther = -1
    End Enum
    ''' <summary>
    ''' Keyword tests on the whole text take priority over the token scan, so a select whose text
    ''' contains " update " anywhere is reported as eUpDate. Text that matches nothing, including an
    ''' empty string, returns eOther.
    ''' </summary>
    Public Function pChkSQLtoSelect(ByVal Sql As String) As eSQLMode
        Dim SqlA$()
        Dim ii% = 0
        pChkSQLtoSelect = eSQLMode.eOther
        ReDim SqlA(0)
        ' Lowercasing and turning tabs and line breaks into spaces lets the space-bounded keyword
        ' searches below match across lines.
        Sql = Replace(Sql.ToLower, vbTab, " ")
        Sql = Replace(Sql.ToLower, vbCrLf, " ")
        Sql = Replace(Sql.ToLower, vbCr, " ")
        Sql = Replace(Sql.ToLower, vbLf, " ")
        ' Appending a second copy after a space gives the statement's first word a leading space.
        ' For example, "insert into t" becomes "insert into t insert into t ", which contains "
        ' insert ".
        Sql = Sql & " " & Sql & " "
        If Sql.IndexOf(" insert ") > -1 Then
            Return eSQLMode.eInSert
        ElseIf Sql.IndexOf(" update ") > -1 Then
            Return eSQLMode.eUpDate
        ElseIf Sql.IndexOf(" delete ") > -1 Then
            Return eSQLMode.eDelete
        ElseIf Sql.IndexOf(" truncate ") > -1 Then
            Return eSQLMode.eTruncate
        ElseIf Sql.IndexOf(" analyze ") > -1 Then
            Return eSQLMode.eAnalyze
        ElseIf Sql.IndexOf(" trigger ") > -1 Then
            Return eSQLMode.eOther
        ElseIf Sql.IndexOf(" view ") > -1 Then
            Return eSQLMode.eOther
        Else
            ' Tokens are scanned in order and the first recognised one decides the result. Empty
            ' tokens from repeated spaces match nothing and are passed over.
            SqlA = Split(Sql, " ", -1, CompareMethod.Text)
            For ii = 0 To UBound(SqlA)
                SqlA(ii) = SqlA(ii).Trim.ToLower
                ' InStr is 1-based, so a token starting with "--" is skipped as a comment even if
                ' it also contains select.
                If InStr(SqlA(ii), "--") = 1 Then
                    'コメント
                ElseIf SqlA(ii) = "select" Then
                    Return eSQLMode.eSelect
                ElseIf InStr((SqlA(ii)), "select") > 0 And (InStr(SqlA(ii), "grant") > InStr(SqlA(ii), "select") Or InStr(SqlA(ii), "revoke ") > InStr(SqlA(ii), "select")) Then 'select <> grant or revoke のときは継続
                    Return eSQLMode.eSelect
                ElseIf InStr((SqlA(ii)), "select") > 0 And InStr(SqlA(ii), "grant") = 0 And InStr(SqlA(ii), "revoke") = 0 Then 'select <> grant or revoke のときは継続
                    Return eSQLMode.eSelect
                ElseIf InStr((SqlA(ii)), "select--") > 0 Then
                    pChkSQLtoSelect = eSQLMode.eSelect
                ElseIf UCase(SqlA(ii)) = "show" Then
                    Return eSQLMode.eSelect
                ElseIf InStr(SqlA(ii), "show--") > 0 Then
                    Return eSQLMode.eSelect
                ElseIf SqlA(ii) = "sho" Then
                    Return eSQLMode.eSelect
                ElseIf InStr(SqlA(ii), "sho--") > 0 Then
                    Return eSQLMode.eSelect

                ElseIf InStr((SqlA(ii)), "desc") > 0 Then
                    ' Any token merely containing desc returns eDesc when no earlier branch
                    ' matched.
                    Return eSQLMode.eDesc
                ElseIf InStr((SqlA(ii)), "describe") > 0 Then
                    Return eSQLMode.eDesc
                End If
            Next
        End If
	End Function

	'ﾌｨｰｽﾞ構造体
	Public Structure pinfFd
		''' <summary>
		''' Describes one column by name, key flag, type name, total and decimal lengths, null
		''' allowance and default text.
		''' </summary>
		Public FieldName As String
		Public Key As Boolean
		Public Type As String
		Public LenAll As Integer
		Public LenDecimal As Integer
		Public NullIs As Boolean
		Public strDefault As String
	End Structure
	'ﾊﾟﾗﾒｰﾀ構造体：パラメータ項目と値のみ
	Public Structure pinfParam
		Public Name As String
		Public Value As String
		Public Desc As String
    End Structure
    ''' <summary>
    ''' Equals the count of pFD_ name constants that follow, thirteen in all, so the two must change
    ''' together.
    ''' </summary>
    Public Const pFD_ADD_COUNT% = 13
    Public Const pFD_CREATE_RECORD_MODE As String = "CREATE_RECORD_MODE"
    Public Const pFD_TRG_MKYMD As String = "TRG_MKYMD"
    Public Const pFD_TRG_MKCOMPUTER As String = "TRG_MKCOMPUTER"
    Public Const pFD_TRG_MKIP As String = "TRG_MKIP"
    Public Const pFD_TRG_MKOSUSER As String = "TRG_MKOSUSER"
    Public Const pFD_TRG_MKORAUSER As String = "TRG_MKORAUSER"
    Public Const pFD_TRG_MKMODULE As String = "TRG_MKMODULE"
    Public Const pFD_TRG_UPYMD As String = "TRG_UPYMD"
    Public Const pFD_TRG_UPCOMPUTER As String = "TRG_UPCOMPUTER"
    Public Const pFD_TRG_UPIP As String = "TRG_UPIP"
    Public Const pFD_TRG_UPOSUSER As String = "TRG_UPOSUSER"
    Public Const pFD_TRG_UPORAUSER As String = "TRG_UPORAUSER"
    Public Const pFD_TRG_UPMODULE As String = "TRG_UPMODULE"

    Public Const pLOG_HEADER As String = "LOG_"
    Public Const pTRG_COUNT% = 1
    ''' <summary>
    ''' pTRG_HISHEADER begins with pTRG_HEADER, so a test for the "TRG_" prefix also matches
    ''' "TRG_HIS_" names.
    ''' </summary>
    Public Const pTRG_HEADER As String = "TRG_"
    Public Const pTRG_UPDATE As String = "_UPD"
    Public Const pTRG_HISHEADER As String = "TRG_HIS_"
    'ﾄﾘｶﾞｰ構造体
    Public Structure pinfTrg
        Public TriggerName As String
        Public TriggerEvent As String
    End Structure
End Module
