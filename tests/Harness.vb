Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Mono.Data.Sqlite

''' <summary>
''' What the tests share: the Oracle stand-in's data, the MDB, log and settings beside the program, the
''' mail the receiver got and the paths the Explorer stand-in was given (stubs/run.sh starts them).
''' </summary>
Friend Module Harness
    Public Const DataSource As String = "localhost:5432/orcl"
    Public ReadOnly AppFolder As String = Path.GetDirectoryName(GetType(braviNex.frmUserTablesInfo).Assembly.Location)
    Public ReadOnly MdbFile As String = Path.Combine(AppFolder, "OraUserTablesInfo.mdb")
    Public ReadOnly LogFolder As String = Path.Combine(AppFolder, "log")
    Public ReadOnly SettingFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "braviNex")
    Public ReadOnly MailFolder As String = Path.Combine(Path.GetTempPath(), "braviNex-test-mail")
    Public ReadOnly ExplorerRecord As String = Path.Combine(Path.GetTempPath(), "braviNex-test-explorer.txt")
    Private mReceiver As SmtpReceiver.SmtpReceiver

    ''' <summary>A fresh MDB from the schema shipped with the program; no log, settings, mail or Explorer record.</summary>
    Public Sub Reset()
        File.Delete(MdbFile)
        Using conn As New SqliteConnection("Data Source=" & MdbFile)
            conn.Open()
            Call New SqliteCommand(File.ReadAllText(Path.Combine(AppFolder, "OraUserTablesInfo.sql")), conn).ExecuteNonQuery()
        End Using
        For Each strFolder As String In {LogFolder, SettingFolder, MailFolder}
            If Directory.Exists(strFolder) Then Directory.Delete(strFolder, True)
        Next
        File.Delete(ExplorerRecord)
        Environment.SetEnvironmentVariable("EXPLORER_RECORD", ExplorerRecord)
        If mReceiver Is Nothing Then mReceiver = New SmtpReceiver.SmtpReceiver(MailFolder)
        Directory.CreateDirectory(MailFolder)
    End Sub

    ''' <summary>A server-list entry as the connection test writes it.</summary>
    Public Function Entry(strServer As String, Optional strUser As String = "scott", Optional strPassword As String = "tiger") As String
        Return strServer.PadRight(30) & vbTab & strUser.PadRight(100) & vbTab & Convert.ToBase64String(Encoding.UTF8.GetBytes(strPassword))
    End Function

    ''' <summary>Runs SQL on the Oracle stand-in's database as its superuser, who plays the DBA.</summary>
    Public Sub Pg(strSql As String)
        Dim objProcess As Process = Process.Start(New ProcessStartInfo("runuser", "-u postgres -- psql -X -q -v ON_ERROR_STOP=1 -d orcl") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardError = True})
        objProcess.StandardInput.Write(strSql)
        objProcess.StandardInput.Close()
        Dim strError As String = objProcess.StandardError.ReadToEnd()
        objProcess.WaitForExit()
        If objProcess.ExitCode <> 0 Then Throw New InvalidOperationException(strError)
    End Sub

    ''' <summary>scott's schema anew, holding what strSql (run as scott) makes; the DBA's tables empty.</summary>
    Public Sub NewOracleData(strSql As String)
        Pg("DROP SCHEMA IF EXISTS scott CASCADE; CREATE SCHEMA scott AUTHORIZATION scott;" &
           "TRUNCATE v$archived_log, sys.dba_data_files, sys.dba_tablespaces, sys.dba_free_space;" &
           "SET ROLE scott;" & strSql)
    End Sub

    ''' <summary>A day before today, as PostgreSQL text and as the program's yyyyMMdd number.</summary>
    Public Function DaysAgo(intDays As Integer) As String
        Return Today.AddDays(-intDays).ToString("yyyy-MM-dd")
    End Function

    Public Function Ymd(intDays As Integer) As Long
        Return CLng(Today.AddDays(-intDays).ToString("yyyyMMdd"))
    End Function

    ''' <summary>The rows of a query on the MDB.</summary>
    Public Function Rows(strSql As String) As List(Of Object())
        Dim lstRows As New List(Of Object())
        Using conn As New SqliteConnection("Data Source=" & MdbFile)
            conn.Open()
            Using objReader As SqliteDataReader = New SqliteCommand(strSql, conn).ExecuteReader()
                While objReader.Read()
                    Dim objValues(objReader.FieldCount - 1) As Object
                    objReader.GetValues(objValues)
                    lstRows.Add(objValues)
                End While
            End Using
        End Using
        Return lstRows
    End Function

    Public Sub MdbExecute(strSql As String)
        Using conn As New SqliteConnection("Data Source=" & MdbFile)
            conn.Open()
            Call New SqliteCommand(strSql, conn).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The lines of the log files the program saved, oldest file first.</summary>
    Public Function LogFiles() As String()
        If Not Directory.Exists(LogFolder) Then Return {}
        Return Directory.GetFiles(LogFolder).OrderBy(Function(f) f).ToArray()
    End Function

    Public Function LogFileLines(strFile As String) As String()
        Return File.ReadAllLines(strFile, Encoding.GetEncoding("Shift-JIS"))
    End Function

    ''' <summary>The paths the Explorer stand-in recorded, once it has recorded intCount (it runs apart).</summary>
    Public Function ExplorerPaths(intCount As Integer) As String()
        Dim objWatch As Stopwatch = Stopwatch.StartNew()
        Do
            Dim strPaths() As String = If(File.Exists(ExplorerRecord), File.ReadAllLines(ExplorerRecord), {})
            If strPaths.Length >= intCount OrElse objWatch.ElapsedMilliseconds > 10000 Then Return strPaths
            Threading.Thread.Sleep(100)
        Loop
    End Function

    ''' <summary>The messages the receiver got, in order: recipients, subject and body decoded.</summary>
    Public Function Mails() As List(Of Mail)
        Dim lstMails As New List(Of Mail)
        For Each strFile As String In Directory.GetFiles(MailFolder).OrderBy(Function(f) f)
            Dim strParts() As String = File.ReadAllText(strFile, Encoding.GetEncoding("ISO-8859-1")).Split({vbCrLf & vbCrLf}, 2, StringSplitOptions.None)
            Dim strHeaders As String = strParts(0).Replace(vbCrLf & " ", " ")
            Dim strBody As String = strParts(1).Trim()
            If Regex.IsMatch(strHeaders, "^Content-Transfer-Encoding: base64", RegexOptions.Multiline) Then
                strBody = Encoding.UTF8.GetString(Convert.FromBase64String(strBody))
            End If
            lstMails.Add(New Mail With {
                .Recipients = Header(strHeaders, "To"),
                .Subject = Regex.Replace(Header(strHeaders, "Subject"), "=\?([^?]+)\?([BbQq])\?([^?]*)\?=\s*", AddressOf DecodeWord),
                .Body = strBody})
        Next
        Return lstMails
    End Function

    Private Function Header(strHeaders As String, strName As String) As String
        Return Regex.Match(strHeaders, "^" & strName & ": (.*)$", RegexOptions.Multiline).Groups(1).Value.TrimEnd()
    End Function

    ''' <summary>An RFC 2047 encoded word, as the mail client writes a subject that is not ASCII.</summary>
    Private Function DecodeWord(objWord As Match) As String
        Dim strText As String = objWord.Groups(3).Value
        Dim lstBytes As New List(Of Byte)
        If objWord.Groups(2).Value.ToUpper() = "B" Then
            lstBytes.AddRange(Convert.FromBase64String(strText))
        Else
            Dim intPos As Integer = 0
            While intPos < strText.Length
                If strText(intPos) = "="c Then
                    lstBytes.Add(Convert.ToByte(strText.Substring(intPos + 1, 2), 16))
                    intPos += 3
                Else
                    lstBytes.Add(CByte(AscW(If(strText(intPos) = "_"c, " "c, strText(intPos)))))
                    intPos += 1
                End If
            End While
        End If
        Return Encoding.GetEncoding(objWord.Groups(1).Value).GetString(lstBytes.ToArray())
    End Function

    ''' <summary>Starts braviNex.exe as a user does, with the switches given.</summary>
    Public Function StartProgram(strArguments As String) As Process
        Return Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppFolder, "braviNex.exe") & """ " & strArguments) With {.UseShellExecute = False})
    End Function

    ''' <summary>
    ''' Waits for the started program's window titled "braviNex ver.1.0.0.0", then clicks its 閉じる
    ''' (cmdClose at 428,6) with xdotool, as a user does, until the program ends; false, and the program ended, when it does not.
    ''' </summary>
    Public Function CloseByClick(objProgram As Process) As Boolean
        Dim strWindow As String = XDoTool("search --sync --name ""^braviNex ver\.1\.0\.0\.0$""")
        ' A user clicks once the window has settled: under Mono, a close while the window is still
        ' in its Shown handler ends the window but leaves the program running.
        Threading.Thread.Sleep(2000)
        For intTry As Integer = 1 To 20
            XDoTool("mousemove --window " & strWindow & " 450 20 click 1")
            If objProgram.WaitForExit(1000) Then Return True
        Next
        objProgram.Kill()
        Return False
    End Function

    ''' <summary>Runs xdotool, the user's hand on the X display, and gives what it printed.</summary>
    Private Function XDoTool(strArguments As String) As String
        Dim objProcess As Process = Process.Start(New ProcessStartInfo("xdotool", strArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' A search that finds no window waits for one: it is given 30 seconds.
        If Not objProcess.WaitForExit(30000) Then objProcess.Kill()
        Return objProcess.StandardOutput.ReadToEnd().Trim()
    End Function
End Module

Friend Class Mail
    Public Recipients As String
    Public Subject As String
    Public Body As String
End Class

''' <summary>
''' The form shown as the program shows it, each dialog it opens answered with Answer and its text
''' kept in Dialogs; DuringRun is called while the form works, as a user would act then.
''' </summary>
Friend Class ShownForm
    Implements IDisposable

    Public ReadOnly Window As New braviNex.frmUserTablesInfo()
    Public ReadOnly Dialogs As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    Public DuringRun As Action = Nothing
    Private WithEvents mTimer As New Timer With {.Interval = 50}

    Public Sub New(ParamArray strEntries() As String)
        mTimer.Start()
        Window.Show()
        Application.DoEvents()
        Window.LstDb.Items.AddRange(strEntries)
    End Sub

    Private Sub Answering() Handles mTimer.Tick
        For Each objDialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.DialogResult = DialogResult.None).ToList()
            Dialogs.Add(CStr(objDialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objDialog)))
            objDialog.DialogResult = Answer
        Next
        If DuringRun IsNot Nothing Then DuringRun()
    End Sub

    Public Function Log() As List(Of String)
        Return Window.LstLog.Items.Cast(Of String)().ToList()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Stop()
        If Not Window.IsDisposed Then Window.Close()
        ' The closed window leaves the display once its messages are handled.
        Application.DoEvents()
    End Sub
End Class
