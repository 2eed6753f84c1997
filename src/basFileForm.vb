' Wraps the Windows Forms file and folder pickers, and manages a shortcut to the running
' executable in the user's SendTo folder. The two dialog functions return the chosen path, or an
' empty string when the user cancels, and dispose the dialog themselves. The three SendTo
' functions build the shortcut path the same way, from the executable name returned by basFile
' plus an optional suffix. So create, delete and check calls given the same suffix act on the same
' .lnk file, and each reports its outcome as a basComm.eRetCode.
Option Explicit On
Imports System.IO

Module basFileForm
	Dim mRetVal As basComm.eRetCode = basComm.eRetCode.failed
    ''' <summary>
    ''' Starts in the desktop folder when strFolder is empty. strFileExtend is a bare extension, so
    ''' "csv" yields the filter pattern "*.csv".
    ''' </summary>
    Public Function pOpenFileDialog(Optional ByVal strFileDefault As String = "", Optional ByVal strFileExtend As String = "", Optional ByVal strFolder As String = "") As String
        Dim FD As New OpenFileDialog()
        pOpenFileDialog = ""
        ' The default file name is applied only when basComm.pIn2String returns something other
        ' than an empty string.
        If basComm.pIn2String(strFileDefault, False, "", False) = "" Then
        Else : FD.FileName = strFileDefault
        End If
        If strFolder.Length = 0 Then
            FD.InitialDirectory = basFile.pGetPath2DeskTop()
        Else : FD.InitialDirectory = strFolder
        End If
        If strFileExtend = "" Then
            FD.Filter = "すべてのファイル(*.*)|*.*"
        Else : FD.Filter = "指定の拡張子(*." & strFileExtend & ")|*." & strFileExtend
        End If
        FD.FilterIndex = 2
        FD.Title = "ファイルを選択してください"
        ' Puts the process's current directory back after the dialog closes, so browsing does not
        ' shift relative paths used elsewhere.
        FD.RestoreDirectory = True
        ' With both checks on, the dialog accepts only an existing file.
        FD.CheckFileExists = True
        FD.CheckPathExists = True
        If FD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            pOpenFileDialog = FD.FileName
        End If
        FD.Dispose()
    End Function
    Public Function pOpenFolderDialog(Optional ByVal strTitle As String = "フォルダを選択して下さい.", Optional ByVal strDefPath As String = "", Optional ByVal bolNewFolder As Boolean = False) As String
        pOpenFolderDialog = ""
        Dim FD As New FolderBrowserDialog()
        FD.Description = strTitle
        If strDefPath = "" Then strDefPath = ""
        FD.SelectedPath = strDefPath
        FD.ShowNewFolderButton = bolNewFolder
        If FD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            pOpenFolderDialog = FD.SelectedPath
        End If
        FD.Dispose()
    End Function

    ''' <summary>
    ''' The shortcut targets this executable and passes strCommand as its arguments when one is
    ''' given. With the suffix "_2", the file is the executable name followed by "_2.lnk".
    ''' </summary>
    Public Function pCreateApp2SendTo(Optional strLinkAdd As String = "", Optional strCommand As String = "") As basComm.eRetCode
        pCreateApp2SendTo = basComm.eRetCode.failed
        Dim strMsg$ = ""
        Dim strDirLink$ = System.Environment.GetFolderPath(Environment.SpecialFolder.SendTo)
        Dim strProgram$ = Application.ExecutablePath
        Dim strExeLink = basFile.pAdd_PathFile(strDirLink, basFile.pGetApp2RouteExecuteName & ".lnk")
        If IsNull(strLinkAdd, True) = False Then strExeLink = basFile.pAdd_PathFile(strDirLink, basFile.pGetApp2RouteExecuteName & strLinkAdd & ".lnk")
        'コマンドのLink用のオブジェクトを作り、リンクファイルのパスを設定する.
        Try
            ' WScript.Shell is created late-bound through COM. Any error from creation through
            ' Save lands in the Catch, which shows it in a message box and leaves the result as
            ' failed.
            Dim objShell = CreateObject("WScript.Shell")
            Dim objLink = objShell.CreateShortcut(strExeLink)
            'リンク先のパスを設定する.
            objLink.Description = basFile.pGetApp2RouteExecuteName()
            objLink.TargetPath = strProgram
            If IsNull(strCommand, True) = False Then objLink.Arguments = strCommand
            'shortcutファイルを作る.
            objLink.Save()
            pCreateApp2SendTo = basComm.eRetCode.ok
        Catch ex As Exception
            strMsg = "スタートアップ登録に失敗しました."
            strMsg &= vbCrLf & " " & ex.Message
            strMsg &= vbCrLf & "のエラーがありました."
            MsgBox(strMsg, MsgBoxStyle.Critical, "確認")
        End Try
    End Function
    ''' <summary>
    ''' A missing shortcut counts as success, so the result is failed only when File.Delete throws.
    ''' </summary>
    Public Function pDelApp2SendTo(Optional strLinkAdd As String = "") As basComm.eRetCode
        Dim strDirLink$ = System.Environment.GetFolderPath(Environment.SpecialFolder.SendTo)
        Dim strExeLink = basFile.pAdd_PathFile(strDirLink, basFile.pGetApp2RouteExecuteName & ".lnk")
        If IsNull(strLinkAdd, True) = False Then strExeLink = basFile.pAdd_PathFile(strDirLink, basFile.pGetApp2RouteExecuteName & strLinkAdd & ".lnk")
        If System.IO.File.Exists(strExeLink) = True Then
            Try
                System.IO.File.Delete(strExeLink)
                pDelApp2SendTo = basComm.eRetCode.ok
            Catch ex As Exception
                pDelApp2SendTo = basComm.eRetCode.failed
            End Try
        Else : pDelApp2SendTo = basComm.eRetCode.ok
        End If
    End Function
    ''' <summary>
    ''' Reports ok only if the shortcut file exists; it does not check where the link points.
    ''' </summary>
    Public Function pChkApp2SendTo(Optional strLinkAdd As String = "") As basComm.eRetCode
        Dim strDirLink$ = System.Environment.GetFolderPath(Environment.SpecialFolder.SendTo)
        Dim strExeLink = basFile.pAdd_PathFile(strDirLink, basFile.pGetApp2RouteExecuteName & ".lnk")
        If IsNull(strLinkAdd, True) = False Then strExeLink = basFile.pAdd_PathFile(strDirLink, basFile.pGetApp2RouteExecuteName & strLinkAdd & ".lnk")
        If System.IO.File.Exists(strExeLink) = True Then
            pChkApp2SendTo = basComm.eRetCode.ok
        Else : pChkApp2SendTo = basComm.eRetCode.failed
        End If
    End Function
End Module
