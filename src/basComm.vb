Option Explicit On

Module basComm

    Public Enum eRetCode
        failed = 0
        ok = 1
    End Enum

    Public Enum eGetSave
        eGet = 0
        eSave = 1
    End Enum

    'メール送信の構造体
    Public Structure pinfMail
        Public Mailfrom As String
        Public Mailto As String
        Public Smtp As String
        Public SMTPUser As String
        Public SMTPPass As String
        Public intTimeOut As Integer
        Public bolSMTPSSL As Boolean
        Public SMTPPort As Integer
        Public Subject As String
        Public Body As String
        Public ErrMsg As String
    End Structure

    Public pRetVal As eRetCode = eRetCode.failed
    Public pRetMsgBox As MsgBoxResult = MsgBoxResult.No

    ''' <summary>
    ''' Nothing and DBNull count as null; with bolEmpty an empty text does too.
    ''' </summary>
    Public Function IsNull(ByVal objValue As Object, ByVal bolEmpty As Boolean) As Boolean
        If objValue Is Nothing OrElse Convert.IsDBNull(objValue) Then Return True
        Return bolEmpty AndAlso objValue.ToString() = ""
    End Function

    ''' <summary>
    ''' The number in a database value or a text. Nothing, DBNull and text that is no number give 0.
    ''' </summary>
    Public Function pIn2Number(ByVal objValue As Object) As Double
        If IsNull(objValue, True) OrElse Not IsNumeric(objValue) Then Return 0
        Return CDbl(objValue)
    End Function

    ''' <summary>
    ''' As pIn2Number, as a Decimal for NUMBER columns.
    ''' </summary>
    Public Function pIn2Numeric(ByVal objValue As Object) As Decimal
        If IsNull(objValue, True) OrElse Not IsNumeric(objValue) Then Return 0
        Return CDec(objValue)
    End Function

    ''' <summary>
    ''' The text of a database value. Nothing and DBNull give strDefault; with bolEmptyDefault an
    ''' empty text does too. bolTrim trims the text.
    ''' </summary>
    Public Function pIn2String(ByVal objValue As Object, ByVal bolTrim As Boolean, ByVal strDefault As String, ByVal bolEmptyDefault As Boolean) As String
        If IsNull(objValue, bolEmptyDefault) Then Return strDefault
        pIn2String = objValue.ToString()
        If bolTrim Then pIn2String = pIn2String.Trim()
    End Function

    Public Function pBase64Encord(ByVal strIn As String, ByVal strEncoding As String) As String
        Return Convert.ToBase64String(System.Text.Encoding.GetEncoding(strEncoding).GetBytes(strIn))
    End Function

    Public Function pBase64Decord(ByVal strIn As String, ByVal strEncoding As String) As String
        Return System.Text.Encoding.GetEncoding(strEncoding).GetString(Convert.FromBase64String(strIn.Trim()))
    End Function

    ''' <summary>
    ''' The length of the text in Shift-JIS bytes, the encoding the program writes.
    ''' </summary>
    Public Function LenB(ByVal objValue As Object) As Integer
        Return System.Text.Encoding.GetEncoding("Shift-JIS").GetByteCount(pIn2String(objValue, False, "", False))
    End Function

    ''' <summary>
    ''' Pads the text with spaces on the right to intWidth Shift-JIS bytes.
    ''' </summary>
    Public Function pAddRightSpace(ByVal strIn As String, ByVal intWidth As Integer) As String
        Return strIn & Space(Math.Max(0, intWidth - LenB(strIn)))
    End Function

    ''' <summary>
    ''' Appends strIn to rTarget, or puts it first with bolTop; bolNewLine separates the two with a
    ''' line break when rTarget is not empty.
    ''' </summary>
    Public Sub pAddString(ByVal strIn As String, ByRef rTarget As String, ByVal bolNewLine As Boolean, ByVal bolTop As Boolean)
        Dim strSep As String = If(bolNewLine AndAlso rTarget <> "", vbCrLf, "")
        If bolTop Then
            rTarget = strIn & strSep & rTarget
        Else
            rTarget = rTarget & strSep & strIn
        End If
    End Sub

    Public Function pReplaseCRLFtoSpace(ByVal strIn As String) As String
        Return strIn.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

    ''' <summary>
    ''' The program's version: major.minor.build, with bolRevision also the revision.
    ''' </summary>
    Public Function pGetAppVersion(ByVal bolRevision As Boolean) As String
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString(If(bolRevision, 4, 3))
    End Function

    Public Function pGetUserName() As String
        Return Environment.UserName
    End Function

    Public Function pGetComputerName() As String
        Return Environment.MachineName
    End Function

    ''' <summary>
    ''' The elapsed time as hh:mm:ss.fff.
    ''' </summary>
    Public Function pobjStopWatchToTimeString(ByVal objStopWatch As Stopwatch) As String
        Return objStopWatch.Elapsed.ToString("hh\:mm\:ss\.fff")
    End Function

End Module
