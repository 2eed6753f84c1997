' Collects Oracle statistics for every server entry the user keeps in a list, stores them in a
' local Access database through OleDb, and writes the on-screen log to a dated text file. Buttons
' or a single command-line switch set collection flags, and StartGetOraInfo runs the chosen
' collectors in a fixed order, then prunes old log files and saves the log. The collectors cover
' per-table statistics with optional ANALYZE and exact row counts, daily archive log volume, and
' tablespace usage, which is then checked against a free-space limit in GB that can trigger
' e-mail. The collectors share one Oracle connection field and one OleDb connection field, and
' each one opens and closes them itself. Because long loops call DoEvents, the mbolEvents flag
' blocks a second job from starting and the mbolStop flag lets the Stop button end the table
' collection. Settings and the server list are loaded when the form opens and saved when it
' closes.
Imports System.IO
Imports System.Data.OleDb
Imports System.Text
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Mail
Imports System.Environment
Imports Oracle.ManagedDataAccess.Client

Public Class frmUserTablesInfo
    ''' <summary>
    ''' Access database file name. GetMDBFileFull joins it to the application folder, and all
    ''' collectors and the tablespace check open that same file.
    ''' </summary>
    Const mFILE_MDB As String = "OraUserTablesInfo.mdb"
    ''' <summary>
    ''' Shared OleDb connection. MDBConnect opens it at the start of each collector or check, and
    ''' that routine closes and disposes it before returning, so it is valid only inside one
    ''' routine's run.
    ''' </summary>
    Private mMDBConn As OleDbConnection
    ''' <summary>
    ''' Set only when a recognised command-line switch starts an unattended run. It suppresses
    ''' message boxes in the collectors and in PutLog, changes the start line written to the log,
    ''' and makes FormClosing skip saving settings.
    ''' </summary>
    Private mbolAutoRun As Boolean = False
    ''' <summary>
    ''' Makes the Shown handler's start-up work run a single time.
    ''' </summary>
    Private mbolShown As Boolean = False
    ''' <summary>
    ''' Selects the user-table collection for the next StartGetOraInfo call. A button or the /S:AUTO
    ''' switch sets it, and StartGetOraInfo clears it after the run.
    ''' </summary>
    Private mbolTableCount As Boolean = False
    ''' <summary>
    ''' Selects the archive log collection for the next StartGetOraInfo call. It is set by
    ''' cmdArchiveLog or the /S:ARCHIVE switch and cleared by StartGetOraInfo.
    ''' </summary>
    Private mbolArchiveLog As Boolean = False
    ''' <summary>
    ''' Selects the tablespace collection and the threshold check that follows it. While this flag
    ''' is set, MDBChkTableSpce keeps the existing log lines instead of clearing them.
    ''' </summary>
    Private mbolTableSpace As Boolean = False
    ''' <summary>
    ''' Stop request from cmdStop_Click. The handler can only run while a job is inside
    ''' Application.DoEvents. Only the user-table collector tests this flag inside its loops.
    ''' Handlers clear it before and after each job so that a stop request does not carry over to
    ''' the next job.
    ''' </summary>
    Private mbolStop As Boolean = False
    ''' <summary>
    ''' Re-entrancy guard. DoEvents lets clicks run while a job is still working, so each handler
    ''' that tests this flag returns at once while another job holds it. cmdStop, CmdConnect,
    ''' CmdOpenLog and the delete menu do not test it.
    ''' </summary>
    Private mbolEvents As Boolean = False

    ''' <summary>
    ''' Single Oracle connection object. basOracleODP.pODPOraConnect uses it for each server, and
    ''' the collectors close and dispose it after each server.
    ''' </summary>
    Private mOraConn As OracleConnection = New OracleConnection
    ''' <summary>
    ''' When true, the user-table collector builds, times and logs each ANALYZE statement without
    ''' executing it against Oracle. FrmUserTablesInfo_Load sets it from the current user name.
    ''' </summary>
    Private mbolDebug As Boolean = False

    ''' <summary>
    ''' Prefix for error lines in LstLog. It lets failures be spotted in the saved log file.
    ''' </summary>
    Const mMSG_ERROR As String = "ERROR:"

    ''' <summary>
    ''' Saves the shared form settings, this form's fields and the server list, in that order.
    ''' Unattended runs skip the save, so the files written by the last interactive session stay as
    ''' they were.
    ''' </summary>
    Private Sub frmUserTablesInfo_FormClosing(
                sender As Object,
                e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.mbolAutoRun = True Then Exit Sub
        ' The shared helper receives the same argument pattern as the matching eGet call in Load,
        ' so one set of form-level values is written and later read back.
        basCommForm.pGetSaveFormSetting(basComm.eGetSave.eSave, Me, False, False, True, False, False, False, False, False)
        Call GetSaveFormSetting(basComm.eGetSave.eSave)
        Call GetSaveDbList(basComm.eGetSave.eSave)
    End Sub

    ''' <summary>
    ''' Restores settings in the same order FormClosing saves them. GetSaveFormSetting sets its
    ''' default values before it reads the file, so a missing file still leaves usable intervals. It
    ''' then hides the progress widgets, the log panel and the Stop button until a job needs them.
    ''' </summary>
    Private Sub FrmUserTablesInfo_Load(
                    sender As Object,
                    e As System.EventArgs) Handles MyBase.Load
        basCommForm.pGetSaveFormSetting(basComm.eGetSave.eGet, Me, False, False, True, False, False, False, False, False)
        Call GetSaveFormSetting(basComm.eGetSave.eGet)
        Call GetSaveDbList(basComm.eGetSave.eGet)
        ' Appends the application version to the caption. The same helper supplies the version
        ' line in the mail footer.
        Me.Text = Me.Text & " ver." & basComm.pGetAppVersion(True)

        Me.lblMessage.Visible = False
        Me.objProgressBar.Visible = False
        Me.lblMessageStatus.Visible = False
        Me.lblMessageStatus.Text = ""

        ' Fixes the form width and places the log panel at fixed coordinates. The panel stays
        ' hidden until a collector makes it visible and brings it to the front.
        Me.Width = 518
        Me.PanLog.Left = 16
        Me.PanLog.Top = 81
        Me.PanLog.Visible = False
        Me.cmdStop.Visible = False

        ' The comparison is case-insensitive because of ToLower. For this user name mbolDebug is
        ' set, so ANALYZE TABLE is logged but not executed.
        If (basComm.pGetUserName().ToLower() = "devuser") Then mbolDebug = True

    End Sub

    ''' <summary>
    ''' Runs the unattended mode and the start-up DLL check once the form is visible. With exactly
    ''' one argument and a passing DLL check, a recognised switch runs one collection and the
    ''' application exits. An unknown switch leaves the form interactive. With a switch and a
    ''' failing DLL check nothing happens. With no argument, a failing check shows a message and
    ''' exits.
    ''' </summary>
    Private Sub frmUserTablesInfo_Shown(
            sender As Object,
            e As System.EventArgs) Handles Me.Shown
        Dim strMsg As String = ""
        Dim bolChk As Boolean = False

        ' The mbolShown flag keeps the start-up work from running twice.
        If Me.mbolShown = True Then Exit Sub
        Me.mbolShown = True
        Application.DoEvents()
        Me.Activate()
        Me.Focus()

        ' Checks for the managed Oracle client DLL before any connection is tried. Its result
        ' decides both the exit path and whether a switch is honoured.
        Dim retODP As basComm.eRetCode = basOracleODP.pChkODPFileDLL()
        ' Element 0 of GetCommandLineArgs is the program path, so a length of 2 means exactly one
        ' user argument. For example, "app.exe /s:archive" gives strArgs(1) = "/s:archive".
        Dim strArgs() As String = Environment.GetCommandLineArgs()

        If strArgs.Length = 2 Then
            If retODP = basComm.eRetCode.failed Then
                ''none
            Else
                ' Matching uses the upper-case form, so switches are case-insensitive. Each switch
                ' sets exactly one flag: "/s:archive" becomes "/S:ARCHIVE" and runs only the
                ' archive collection. /S:AUTO selects the table statistics.
                Select Case strArgs(1).ToUpper()
                    Case "/S:AUTO"
                        Me.mbolTableCount = True
                        bolChk = True
                    Case "/S:ARCHIVE"
                        Me.mbolArchiveLog = True
                        bolChk = True
                    Case "/S:TABLESPACE"
                        Me.mbolTableSpace = True
                        bolChk = True
                    Case Else
                        bolChk = False
                End Select
                ' An unrecognised switch returns here before any flag or guard is set, so the form
                ' behaves as if it had been started without arguments.
                If bolChk = False Then Exit Sub

                ' Setting the guard first makes button clicks that arrive during the run's
                ' DoEvents calls return without effect.
                Me.mbolEvents = True
                Me.mbolAutoRun = True

                Application.DoEvents()
                ' Unlike the button handlers, this path does not show the Stop button, so an
                ' unattended run cannot be stopped from the form.
                Call basCommForm.pEnabledCommandBoutton(Me, False, False, True)
                Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "取得中です...", 3)
                Call Me.TextBoxReadOnly(True)

                Application.DoEvents()

                ' Runs the single selected collection, then the log pruning and PutLog. After
                ' that, Application.Exit ends the process. FormClosing sees mbolAutoRun and saves
                ' nothing.
                Call Me.StartGetOraInfo()
                Me.mbolEvents = False
                Application.Exit()
            End If
        ElseIf retODP = basComm.eRetCode.failed Then
            strMsg = "Oracle.ManagedDataAccess.dllが存在しません." & vbCrLf
            strMsg = strMsg & "アプリフォルダに必要です."
            Call MessageBox.Show(Me, strMsg, "確認",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Application.Exit()
        End If

    End Sub

    ''' <summary>
    ''' Starts the user-table collection. The same pattern is used by the archive, tablespace and
    ''' check buttons: take the guard, disable buttons, show the busy label, lock the connection
    ''' text boxes, show Stop, run, then undo each step in reverse and release the guard.
    ''' </summary>
    Private Sub CmdStart_Click(
                    sender As Object,
                    e As System.EventArgs) Handles cmdStart.Click
        ' A second click while any guarded job runs does nothing.
        If Me.mbolEvents = True Then Exit Sub
        Me.mbolEvents = True
        Call basCommForm.pEnabledCommandBoutton(Me, False, False, True)
        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "取得中です...", 3)
        Call Me.TextBoxReadOnly(True)
        Me.cmdStop.Visible = True
        Me.cmdStop.Enabled = True
        Application.DoEvents()

        ' Only this collection's flag is set. StartGetOraInfo clears all three flags afterwards,
        ' so the next click starts from a clean selection.
        Me.mbolTableCount = True
        ' Clears any earlier stop request before the run. The flag is cleared again at the end for
        ' the same reason.
        Me.mbolStop = False
        Call Me.StartGetOraInfo()

        ' Hides the busy label with the same helper that showed it, passing False, so the label
        ' state is restored before the buttons are enabled again.
        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, False, "取得中です...", 3)
        Call basCommForm.pEnabledCommandBoutton(Me, True, False, True)
        Call Me.TextBoxReadOnly(False)
        cmdStop.Visible = False
        Application.DoEvents()
        Me.mbolEvents = False
        Me.mbolStop = False

    End Sub

    ''' <summary>
    ''' Starts the archive log collection with the same guard and UI pattern as CmdStart_Click. The
    ''' archive collector does not test mbolStop, so the Stop button here only affects the final
    ''' stop line written by StartGetOraInfo.
    ''' </summary>
    Private Sub cmdArchiveLog_Click(
                    sender As Object,
                    e As System.EventArgs) Handles cmdArchiveLog.Click
        If Me.mbolEvents = True Then Exit Sub
        Me.mbolEvents = True
        Call basCommForm.pEnabledCommandBoutton(Me, False, False, True)
        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "取得中です...", 3)
        Call Me.TextBoxReadOnly(True)
        Me.cmdStop.Visible = True
        Me.cmdStop.Enabled = True
        Application.DoEvents()

        ' Selects only the archive collection for StartGetOraInfo.
        Me.mbolArchiveLog = True
        Me.mbolStop = False
        Call Me.StartGetOraInfo()

        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, False, "取得中です...", 3)
        Call basCommForm.pEnabledCommandBoutton(Me, True, False, True)
        Call Me.TextBoxReadOnly(False)
        cmdStop.Visible = False
        Application.DoEvents()
        Me.mbolEvents = False
        Me.mbolStop = False

    End Sub

    ''' <summary>
    ''' Starts the tablespace collection. StartGetOraInfo follows it with MDBChkTableSpce, so the
    ''' check reads the rows just written for today.
    ''' </summary>
    Private Sub cmdTableSpace_Click(
                   sender As Object,
                   e As System.EventArgs) Handles cmdTableSpace.Click

        If Me.mbolEvents = True Then Exit Sub
        Me.mbolEvents = True
        Call basCommForm.pEnabledCommandBoutton(Me, False, False, True)
        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "取得中です...", 3)
        Call Me.TextBoxReadOnly(True)
        Me.cmdStop.Visible = True
        Me.cmdStop.Enabled = True
        Application.DoEvents()

        ' Selects the tablespace collection together with its threshold check.
        Me.mbolTableSpace = True
        Me.mbolStop = False
        Call Me.StartGetOraInfo()

        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, False, "取得中です...", 3)
        Call basCommForm.pEnabledCommandBoutton(Me, True, False, True)
        Call Me.TextBoxReadOnly(False)
        cmdStop.Visible = False
        Application.DoEvents()
        Me.mbolEvents = False
        Me.mbolStop = False

    End Sub

    ''' <summary>
    ''' Runs only the threshold check against data already stored in the Access file, with no Oracle
    ''' connection. Because it bypasses StartGetOraInfo, no log file is written and no old logs are
    ''' pruned. Because mbolTableSpace is False here, the check clears LstLog first.
    ''' </summary>
    Private Sub cmdCheckTableSpace_Click(
                    sender As Object,
                    e As System.EventArgs) Handles cmdCheckTableSpace.Click

        ' Uses the same guard as the other job buttons, so the check cannot start while a
        ' collection is running.
        If Me.mbolEvents = True Then Exit Sub
        Me.mbolEvents = True
        Call basCommForm.pEnabledCommandBoutton(Me, False, False, True)
        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "取得中です...", 3)
        Call Me.TextBoxReadOnly(True)
        Me.cmdStop.Visible = True
        Me.cmdStop.Enabled = True
        Application.DoEvents()

        ' mbolTableSpace is not set on this path, which is what makes MDBChkTableSpce start with
        ' an empty log.
        Me.mbolStop = False

        ''TableSpce閾値チェック
        Call Me.MDBChkTableSpce()

        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, False, "取得中です...", 3)
        Call basCommForm.pEnabledCommandBoutton(Me, True, False, True)
        Call Me.TextBoxReadOnly(False)
        cmdStop.Visible = False
        Application.DoEvents()
        Me.mbolEvents = False
        Me.mbolStop = False

    End Sub

    ''' <summary>
    ''' Records a stop request for the running job to find at its next check. The job keeps running
    ''' until it reaches that point.
    ''' </summary>
    Private Sub cmdStop_Click(
                    sender As Object,
                    e As System.EventArgs) Handles cmdStop.Click
        ' Of the collectors, only the user-table collector reads this flag. Archive and tablespace
        ' runs complete regardless, though StartGetOraInfo still logs the stop line.
        Me.mbolStop = True
        Me.LstLog.Focus()
        ' Disabling the button shows that the request was taken. The job handlers hide the button
        ' again when they finish.
        Me.cmdStop.Enabled = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sends a test message through SendMail, using the recipient currently typed in txtMailAddr.
    ''' The return code is not examined, so this handler shows no result.
    ''' </summary>
    Private Sub cmdTest_Click(
                    sender As Object,
                    e As System.EventArgs) Handles cmdTest.Click

        If Me.mbolEvents = True Then Exit Sub
        Me.mbolEvents = True
        Call basCommForm.pEnabledCommandBoutton(Me, False, False, True)
        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "送信テスト中です...", 3)
        ' SendMail appends its standard footer to the body, so the test mail shows the same footer
        ' as a real alert.
        Call SendMail("テスト", "テスト")
        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, False, "取得中です...", 3)
        Call basCommForm.pEnabledCommandBoutton(Me, True, False, True)
        Call Me.TextBoxReadOnly(False)
        Me.cmdStop.Visible = False
        Application.DoEvents()
        Me.mbolEvents = False
        Me.mbolStop = False

    End Sub

    ''' <summary>
    ''' Test-connects with the typed server, user and password, then disconnects at once. If the
    ''' user confirms, it adds the entry to LstDb in the tab-separated three-field form that every
    ''' collector splits and trims.
    ''' </summary>
    Private Sub CmdConnect_Click(
                    sender As Object,
                    e As System.EventArgs) Handles cmdConnect.Click
        Dim strDB As String = Me.TxtDataBase.Text
        Dim strUser As String = Me.TxtUser.Text
        Dim strPassword As String = Me.TxtPassword.Text
        Dim strMsg As String = ""
        Dim strDBInf As String = ""
        Dim retAnswer As DialogResult = DialogResult.No

        ' A failed login shows the driver's message and adds nothing to the list.
        pRetVal = basOracleODP.pODPOraConnect(strUser, strPassword, strDB, False, Me.mOraConn, strMsg)
        If pRetVal = basComm.eRetCode.failed Then
            Call MessageBox.Show(Me, strMsg, "確認",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The connection is only a test, so it is closed before the question is asked.
        Call basOracleODP.pODPOraDisConnect(Me.mOraConn, strMsg)

        ' The prompt reports that the connection succeeded and asks whether to add it to the
        ' server list.
        strMsg = "接続できました." & vbCrLf & "サーバーリストに追加しますか"
        retAnswer = MessageBox.Show(Me, strMsg, "確認",
                MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)

        If retAnswer = DialogResult.No Then Exit Sub

        ' Pads the server name to 30 characters and the user to 100, then joins them with tabs.
        ' For example, server ORCL becomes "ORCL" followed by 26 spaces, a tab, the padded user, a
        ' tab and the encoded password. The collectors call Trim on each field, so the padding
        ' only lines up the visible list.
        strDBInf = basComm.pAddRightSpace(strDB, 30)
        strDBInf = strDBInf & vbTab & basComm.pAddRightSpace(strUser, 100)
        ' The password is stored as Base64 of its UTF-8 bytes. The collectors and
        ' GetSaveFormSetting decode it with the matching pBase64Decord call.
        strDBInf = strDBInf & vbTab & basComm.pBase64Encord(strPassword, "UTF-8")
        ' Adds the line through the shared helper. GetSaveDbList writes it to the list file when
        ' the form closes.
        Call basCommForm.pAddListBoxItem(strDBInf, Me.LstDb, True, False, True, False, False, False, True)

    End Sub

    ''' <summary>
    ''' Opens the Access file's full path with basFile.pOpenExplorer. The guard keeps this from
    ''' overlapping a running job.
    ''' </summary>
    Private Sub cmdAccess_Click(
            sender As Object,
            e As System.EventArgs) Handles cmdAccess.Click
        Dim strFilePath As String

        If Me.mbolEvents = True Then Exit Sub
        Me.mbolEvents = True

        ' Uses the same path that MDBConnect opens, so the user sees the file the collectors write
        ' to.
        strFilePath = Me.GetMDBFileFull()
        Call basFile.pOpenExplorer(strFilePath)

        Me.mbolEvents = False
    End Sub

    Private Sub cmdCloseLog_Click(
                    sender As Object,
                    e As System.EventArgs) Handles cmdCloseLog.Click
        Me.PanLog.Visible = False
    End Sub

    Private Sub cmdClose_Click(
                    sender As Object,
                    e As System.EventArgs) Handles cmdClose.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Opens the log folder. GetFolderLog creates the folder first, so the call succeeds even
    ''' before any log has been written.
    ''' </summary>
    Private Sub CmdOpenLog_Click(
                    sender As Object,
                    e As System.EventArgs) Handles cmdOpenLog.Click
        Dim fullLogPath As String

        ' This is the folder where PutLog writes its files and LogFileDelete prunes them.
        fullLogPath = Me.GetFolderLog()
        Call basFile.pOpenExplorer(fullLogPath)
    End Sub

    ''' <summary>
    ''' Removes the selected server entry from LstDb. The change reaches the saved list file only
    ''' when the form closes.
    ''' </summary>
    Private Sub ObjMenuPopUpDel1_Click(
                    sender As Object,
                    e As System.EventArgs) Handles objMenuPopUpDel1.Click
        If Me.LstDb.Items.Count = 0 Then
            Exit Sub
        End If

        ' Returns when nothing is selected, so a right-click on an empty area removes nothing.
        If Me.LstDb.SelectedIndex = -1 Then Exit Sub

        ' Items.Remove takes the first item equal to the selected text. Duplicate lines are
        ' identical, so removing any one of them has the same effect.
        Me.LstDb.Items.Remove(Me.LstDb.Text)
        Me.LstDb.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Locks or unlocks the connection and interval fields while a job runs, greying them so the
    ''' locked state is visible. The log-days, tablespace, limit and mail fields stay editable.
    ''' </summary>
    Private Sub TextBoxReadOnly(
            bolON As Boolean)

        ''対象テキストボックス制御
        ''===============================================

        Me.TxtDataBase.ReadOnly = bolON
        ' The password box is locked together with the database and user boxes, since the three
        ' are edited as one connection.
        Me.TxtUser.ReadOnly = bolON
        Me.TxtPassword.ReadOnly = bolON
        Me.txtIntervalDay.ReadOnly = bolON

        ' True gives grey backgrounds with white text. False restores white backgrounds with black
        ' text.
        If bolON = True Then
            Me.TxtDataBase.BackColor = Color.Gray
            Me.TxtUser.BackColor = Color.Gray
            Me.TxtPassword.BackColor = Color.Gray
            Me.txtIntervalDay.BackColor = Color.Gray
            Me.TxtDataBase.ForeColor = Color.White
            Me.TxtUser.ForeColor = Color.White
            Me.TxtPassword.ForeColor = Color.White
            Me.txtIntervalDay.ForeColor = Color.White
        Else
            Me.TxtDataBase.BackColor = Color.White
            Me.TxtUser.BackColor = Color.White
            Me.TxtPassword.BackColor = Color.White
            Me.txtIntervalDay.BackColor = Color.White
            Me.TxtDataBase.ForeColor = Color.Black
            Me.TxtUser.ForeColor = Color.Black
            Me.TxtPassword.ForeColor = Color.Black
            Me.txtIntervalDay.ForeColor = Color.Black
        End If

        ''LAST
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs the flagged collections in a fixed order: table statistics, archive logs, then
    ''' tablespaces followed by the threshold check. It then clears the flags, notes a stop, prunes
    ''' old log files and saves the log. Pruning runs before PutLog, so its result lines are part of
    ''' the file that is saved.
    ''' </summary>
    Private Sub StartGetOraInfo()

        Dim intLogDayNum As Integer

        ' Each collector writes its own header, start and end lines, so with several flags set
        ' their sections follow each other in LstLog.
        If Me.mbolTableCount = False Then
            ''none
        Else
            Call Me.ORAGetUserTableInfoToMDB()
        End If

        ' The archive collection runs even if the table collection was stopped, because the stop
        ' flag is only reported after all collectors.
        If Me.mbolArchiveLog = False Then
            ''none
        Else
            Call Me.ORAGetArchiveLogSizeToMDB()
        End If

        ' The tablespace collection is followed by the check, which reads today's rows as soon as
        ' they are stored.
        If Me.mbolTableSpace = False Then
            ''none
        Else
            ' mbolTableSpace is still True during this call, so MDBChkTableSpce keeps the
            ' collection lines in the log.
            Call Me.ORAGetTableSpaceToMDB()
            Call Me.MDBChkTableSpce()
        End If

        ' Each click asks for its own collection only, so the flags are cleared for the next one.
        Me.mbolTableCount = False
        Me.mbolArchiveLog = False
        Me.mbolTableSpace = False

        ' Any collection that ended early because of Stop is marked with a single stop line.
        If Me.mbolStop = True Then
            Call basCommForm.pAddListBoxItem("中止しました.", Me.LstLog, True, False, True, False, False, False, True)
        Else
            ''none
        End If

        ''Logファイルを削除する
        intLogDayNum = basComm.pIn2Number(Me.txtLogDayNum.Text)
        ' A value of 0 disables pruning. GetSaveFormSetting sets 999 as the default and maps
        ' negative saved values back to 999.
        If intLogDayNum = 0 Then
            ''none
        Else
            Call Me.LogFileDelete(intLogDayNum)
        End If

        ''ログの保存する
        Call Me.PutLog()

        Exit Sub
    End Sub

    ''' <summary>
    ''' Loads or saves the form's fields in a Shift-JIS KEY:value file in the shared app-setting
    ''' folder. The file is named from the executable name, the form name and "SQLServer.ini".
    ''' Loading first sets defaults, then overrides each known key. Saving deletes the file and
    ''' rewrites every key.
    ''' </summary>
    Private Sub GetSaveFormSetting(
            bolGet As basComm.eGetSave)
        Dim pathAppSettingFolder As String
        Dim pathAppSettingFile As String
        Dim strMemo As String
        Dim intColonPos As Integer = 0
        Dim strKey As String
        Dim strVal As String = ""
        Dim dblVal As Double = 0.0
        Dim bolVal As Boolean = False


        ''AppSettingファイルの名前
        pathAppSettingFolder = basFile.pGetPath2GalratecAppSettingExeRoute()
        ' The name combines the executable name and the form name, so other forms using the same
        ' helpers keep separate files.
        pathAppSettingFile = basFile.pAdd_PathFile(
                pathAppSettingFolder,
                basFile.pGetApp2RouteExecuteName() & "_" & Me.Name _
                    & "SQLServer.ini")

        ' The eGet branch reads the file and the other branch writes it. Load and FormClosing call
        ' both with the same enum.
        If bolGet = basComm.eGetSave.eGet Then

            ''デフォルト設定
            Me.txtIntervalDay.Text = "28"
            ' These two defaults apply even when no settings file exists yet. Other controls keep
            ' their designer values in that case.
            Me.txtLogDayNum.Text = "999"

            ' A missing file leaves the defaults above in place.
            If File.Exists(pathAppSettingFile) = False Then Exit Sub
            Dim sr As StreamReader = New StreamReader(pathAppSettingFile, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                ' ReadLine returns Nothing at the end of the file. VB compares Nothing as equal to
                ' "", so the last pass skips the body, and the loop condition then stops.
                Do
                    strMemo = sr.ReadLine
                    ' Blank lines and lines without a colon are ignored.
                    If strMemo <> "" Then

                        ' Splits at the first colon and keeps the colon in the key. For example,
                        ' "DATABASE:orcl" gives key "DATABASE:" and value "orcl". A value
                        ' containing a further colon keeps it. The "# File Make Date:" header
                        ' produces a key that no case matches.
                        intColonPos = InStr(strMemo, ":")
                        If intColonPos > 0 Then
                            strKey = Mid(strMemo, 1, intColonPos)
                            strVal = Mid(strMemo, intColonPos + 1)
                            ' Every value is converted both to a number and to a Boolean, whatever
                            ' its key. Each case uses only the form it needs.
                            dblVal = basComm.pIn2Number(strVal)
                            ' Only the text TRUE, in any case, counts as true. This matches the
                            ' "True" that Boolean.ToString writes on save.
                            If UCase(strVal) = "TRUE" Then
                                bolVal = True
                            Else
                                bolVal = False
                            End If


                            Select Case strKey
                                Case "DATABASE:"
                                    Me.TxtDataBase.Text = strVal

                                Case "USER:"
                                    Me.TxtUser.Text = strVal

                                Case "PASSWORD:"
                                    ' Reverses the Base64 UTF-8 encoding used on save.
                                    Me.TxtPassword.Text = basComm.pBase64Decord(strVal, "UTF-8")

                                Case "ANALYZE:"
                                    Me.ChkAnalyze.Checked = bolVal

                                Case "INTERVAL_DAY:"
                                    ' A saved interval of zero falls back to 28 days, the same
                                    ' default ORAGetUserTableInfoToMDB applies.
                                    If dblVal = 0 Then
                                        Me.txtIntervalDay.Text = "28"
                                    Else
                                        Me.txtIntervalDay.Text = dblVal.ToString()
                                    End If

                                Case "LOG_DAY_NUM:"
                                    ' Negative values become 999. Zero is kept and later means no
                                    ' pruning.
                                    If dblVal < 0 Then
                                        Me.txtLogDayNum.Text = "999"
                                    Else
                                        Me.txtLogDayNum.Text = dblVal.ToString()
                                    End If

                                Case "TABLESPACE:"
                                    Me.txtTableSpace.Text = strVal

                                Case "LIMIT_NUM:"
                                    ' Zero falls back to a 10 GB limit, matching the default
                                    ' MDBChkTableSpce uses.
                                    If dblVal = 0 Then
                                        Me.txtLimitNum.Text = "10"
                                    Else
                                        Me.txtLimitNum.Text = dblVal.ToString()
                                    End If

                                Case "TABLESPACE_SENDMAIL:"
                                    Me.chkTableSpaceSendMail.Checked = bolVal

                                Case "MAIL_ADDR:"
                                    Me.txtMailAddr.Text = strVal

                            End Select

                        End If

                    End If

                Loop While (Not strMemo Is Nothing)
                ' Read errors are swallowed, so fields keep whatever the file supplied before the
                ' error.
                sr.Close()
            Catch ex As System.Exception
                ''メッセージはなしで無視
            End Try

        Else
            ' Saving deletes the file and then writes it again in full.
            If File.Exists(pathAppSettingFile) = True Then
                Try
                    File.Delete(pathAppSettingFile)
                Catch ex As System.Exception
                    ''メッセージはなしで無視
                End Try
                ' If the delete failed, the old file stays and nothing is written.
                If File.Exists(pathAppSettingFile) = True Then Exit Sub
            End If

            ' Overwrites with Shift-JIS, the same encoding the reader uses.
            Dim sw As StreamWriter = New StreamWriter(pathAppSettingFile, False, System.Text.Encoding.GetEncoding("Shift-JIS"))

            Try
                sw.WriteLine("------------------------------------------------------")
                ' The header lines are for people reading the file. Their colons produce keys that
                ' the reader ignores.
                sw.WriteLine("# File Make Date:" & Format(Now, "yyyy/MM/dd HH:mm:ss"))
                sw.WriteLine("------------------------------------------------------")

                sw.WriteLine("DATABASE:" & Me.TxtDataBase.Text)
                sw.WriteLine("USER:" & Me.TxtUser.Text)
                sw.WriteLine("PASSWORD:" & basComm.pBase64Encord(Me.TxtPassword.Text, "UTF-8"))
                sw.WriteLine("ANALYZE:" & Me.ChkAnalyze.Checked.ToString())
                sw.WriteLine("INTERVAL_DAY:" & Me.txtIntervalDay.Text)
                sw.WriteLine("LOG_DAY_NUM:" & Me.txtLogDayNum.Text)
                sw.WriteLine("TABLESPACE:" & Me.txtTableSpace.Text)
                sw.WriteLine("LIMIT_NUM:" & Me.txtLimitNum.Text)
                sw.WriteLine("TABLESPACE_SENDMAIL:" & Me.chkTableSpaceSendMail.Checked.ToString())
                sw.WriteLine("MAIL_ADDR:" & Me.txtMailAddr.Text)

                sw.Close()

            Catch ex As System.Exception
                ''メッセージはなしで無視
            End Try


        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' Loads or saves LstDb as one line per entry in a Shift-JIS file named from the form name plus
    ''' "_ExclusionFolder.lst". Read and write errors are shown in a message box, unlike the silent
    ''' settings file.
    ''' </summary>
    Private Sub GetSaveDbList(
            bolGet As basComm.eGetSave)
        Dim pathAppSettingFolder As String
        Dim pathAppSettingFile As String
        Dim strLine As String
        Dim intCnt As Integer
        Dim strMsg As String = ""

        ''AppSettingファイルの名前
        pathAppSettingFolder = basFile.pGetPath2GalratecAppSettingExeRoute()
        ' The file name uses only the form name, unlike the settings file, which also includes the
        ' executable name.
        pathAppSettingFile = basFile.pAdd_PathFile(pathAppSettingFolder, Me.Name _
                & "_ExclusionFolder.lst")

        If bolGet = basComm.eGetSave.eGet Then
            ' Clears the list before loading, so loading twice does not duplicate entries.
            Me.LstDb.Items.Clear()
            ' Sorting is off while items are added and switched on at the end, which sorts the
            ' list once.
            Me.LstDb.Sorted = False

            ' Without a file the list stays empty.
            If File.Exists(pathAppSettingFile) = False Then Exit Sub

            Dim sr As StreamReader = New StreamReader(pathAppSettingFile, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                Do
                    strLine = sr.ReadLine
                    ' Blank lines are skipped, so an empty line in the file adds no entry.
                    If strLine <> "" Then
                        Call basCommForm.pAddListBoxItem(strLine, Me.LstDb, True, False, False, False, False, False, True)
                    End If

                Loop While (Not strLine Is Nothing)
                sr.Close()

            Catch ex As Exception
                strMsg = "GetSaveDbList.Read.でエラーがありました."
                strMsg = strMsg & vbCrLf & " " & ex.Message
                strMsg = strMsg & vbCrLf & "のエラーがありました."
                Call MessageBox.Show(Me, strMsg, "確認",
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            ' A sorted list places entries for the same server next to each other. The archive,
            ' tablespace and check routines depend on this to handle each server once.
            Me.LstDb.Sorted = True
            Application.DoEvents()

        Else
            ' Uses the same delete-then-rewrite rule as the settings file. If the delete fails,
            ' the old list is kept.
            If File.Exists(pathAppSettingFile) = True Then
                Try
                    File.Delete(pathAppSettingFile)
                Catch ex As System.Exception
                    ''メッセージはなしで無視
                End Try
                If File.Exists(pathAppSettingFile) = True Then Exit Sub
            End If

            Dim sw As StreamWriter = New StreamWriter(pathAppSettingFile, False, System.Text.Encoding.GetEncoding("Shift-JIS"))

            Try
                ' Writes each entry as displayed, tabs and padding included, so reading it back
                ' gives identical items.
                For intCnt = 0 To Me.LstDb.Items.Count - 1
                    strLine = Me.LstDb.Items.Item(intCnt).ToString()
                    sw.WriteLine(strLine)
                Next
                sw.Close()

            Catch ex As Exception
                strMsg = "GetSaveDbList.Save.でエラーがありました."
                strMsg = strMsg & vbCrLf & " " & ex.Message
                strMsg = strMsg & vbCrLf & "のエラーがありました."
                Call MessageBox.Show(Me, strMsg, "確認",
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns the application folder joined with the Access file name. MDBConnect and
    ''' cmdAccess_Click both use this path.
    ''' </summary>
    Public Function GetMDBFileFull() As String
        ''MDB名を返す

        Return basFile.pAdd_PathFileNet(basFile.pGetAppPath(), mFILE_MDB)

    End Function

    ''' <summary>
    ''' Returns the "log" subfolder of the application folder and creates it on each call, so
    ''' callers can write files or list files without checking first.
    ''' </summary>
    Private Function GetFolderLog() As String
        Dim strLogPath As String

        ''LogPathを返す
        strLogPath = basFile.pAdd_PathFileNet(basFile.pGetAppPath(), "log")
        ' Called every time, so a deleted log folder is recreated before PutLog writes to it.
        Call basFile.pCreateFolder(strLogPath)

        Return strLogPath
    End Function

    ''' <summary>
    ''' Opens mMDBConn on the Access file and returns ok or failed, with a message in rMsg. The
    ''' collectors check only the return code.
    ''' </summary>
    Private Function MDBConnect(
            Optional ByRef rMsg As String = "") As basComm.eRetCode

        Dim rtnCode As basComm.eRetCode = basComm.eRetCode.failed
        Dim strMDBFile As String

        ' Uses the same path that cmdAccess_Click opens in the explorer.
        strMDBFile = Me.GetMDBFileFull()

        ''事前チェック
        pRetVal = basFile.pChk_File(strMDBFile)
        ' If the file is missing, pRetVal stays failed and no open is tried.
        If pRetVal = basComm.eRetCode.failed Then
            rMsg = "指定のファイルが存在していません."
            rMsg = rMsg & vbCrLf & "管理者に連絡してください."
        Else
            ''MDBコネクション設定
            pRetVal = basAccessDB.pOLEDBConnectDB(strMDBFile, Me.mMDBConn, "", "", False)
        End If

        ''MDBコネクション設定
        If pRetVal = basComm.eRetCode.failed Then
            rMsg = "データベースに接続できませんでした."
            rMsg = rMsg & vbCrLf & "管理者に連絡してください."
        Else
            ' Either failure sets the connection message in rMsg, since this check also sees a
            ' failed file check.
            rtnCode = basComm.eRetCode.ok
        End If
        Return rtnCode

    End Function

    ''' <summary>
    ''' For each server entry: logs in, optionally runs ANALYZE on tables whose last recorded
    ''' analysis is older than the interval, replaces today's R_USER_TABLES rows for that server and
    ''' schema, then fills COUNT_ROWS from exact counts. Afterwards it appends the servers found in
    ''' R_USER_TABLES to M_SYSTEM.
    ''' </summary>
    Private Sub ORAGetUserTableInfoToMDB()
        ''テーブルカウント数
        Dim strSQL As String = ""
        Dim strSQLSub As String = ""
        Dim intListCnt As Integer = 0
        Dim intListIdx As Integer = 0
        Dim strSelectList As String = ""
        Dim strLstValue() As String = Nothing
        Dim strMsg As String = ""
        Dim strServer As String = ""
        Dim ora_cmd As New OracleCommand
        Dim ora_dr As OracleDataReader = Nothing
        ' Today's date as an eight-digit yyyyMMdd number, used as the day key in R_USER_TABLES.
        Dim lngYYYYMMDD As Long = basComm.pIn2Number(Now.ToString("yyyyMMdd"))
        Dim mdb_cmd As New OleDbCommand
        Dim mdb_dr As OleDbDataReader = Nothing
        Dim intTableCount As Integer = 0
        ' Run start time. It appears in the start line and is the fallback LAST_ANALYZED date.
        Dim dtmLogDate As DateTime = Now()
        Dim dblTableSize As Double = 0
        ' The checkbox is read once, so changing it during the run has no effect.
        Dim bolAnalyze As Boolean = Me.ChkAnalyze.Checked
        Dim bolAnalyzeRead As Boolean = False
        Dim strAnalyzeTable() As String = Nothing
        Dim strAnalyzeSchema As String = ""
        Dim dtmAnalyzeDate As DateTime = Now()
        Dim intAnalyzeDayInterval As Integer = 0
        ' The number of days after which a table is analyzed again. A value of 0 becomes 28 below.
        Dim intTargetDayInterval As Integer = basComm.pIn2Number(Me.txtIntervalDay.Text)
        Dim bolAnalyzeExec As Boolean = False
        ' Highest filled index of strAnalyzeTable. A value of -1 means no tables, and it makes the
        ' later For loops run zero times.
        Dim intAnalyzeTableCount As Integer = -1
        Dim bolAnalyzeInsert As Boolean = False
        Dim strResult As String = ""
        ' One stopwatch is used for every table and is reset after each ANALYZE, so each recorded
        ' time covers one table.
        Dim stw As System.Diagnostics.Stopwatch = _
            New Stopwatch()

        ''set
        If intTargetDayInterval = 0 Then intTargetDayInterval = 28

        ''最初にメッセージを表示してポップアップさせる
        Me.PanLog.Visible = True
        Me.PanLog.BringToFront()
        Application.DoEvents()

        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "準備中です...", 3)

        Call basCommForm.pAddListBoxItem(
                    "- User Table Info -", Me.LstLog,
                    False, False, True, False, False, False, True)

        ' Auto runs are marked in the start line, so the saved log shows how the run was started.
        If Me.mbolAutoRun = True Then
            strMsg = "自動実行で開始:" & dtmLogDate.ToString("yyyy/MM/dd HH:mm:ss")
        Else
            strMsg = "処理開始:" & dtmLogDate.ToString("yyyy/MM/dd HH:mm:ss")
        End If

        Call basCommForm.pAddListBoxItem(
                strMsg, Me.LstLog,
                False, False, True, False, False, False, True)

        ''MDBコネクション成可否
        Dim strRtnMSG As String = ""
        ' If the Access file cannot be opened, nothing is collected and no end-time line is
        ' written.
        pRetVal = MDBConnect(strRtnMSG)
        If pRetVal = basComm.eRetCode.failed Then
            strMsg = "保存先のMDBに接続できませんでした."
            Call basCommForm.pAddListBoxItem(
                    " " & mMSG_ERROR & strMsg, Me.LstLog,
                    False, False, True, False, False, False, True)
        Else

            Try
                mdb_cmd.Connection = Me.mMDBConn

                ' Each entry is processed, including several users on the same server, because
                ' each schema has its own tables.
                For intListCnt = 0 To Me.LstDb.Items.Count - 1
                    intTableCount = 0
                    ' No tables to count until this server's login succeeds and its tables are read.
                    intAnalyzeTableCount = -1
                    ' Selecting the entry highlights the server being worked on.
                    Me.LstDb.SelectedIndex = intListCnt
                    strSelectList = Me.LstDb.Items.Item(intListCnt).ToString()
                    ' The entry is split on tabs. Only entries with exactly server, user and
                    ' Base64 password are processed.
                    strLstValue = strSelectList.Split(Chr(9))

                    ' Other entries skip the Oracle work but still reach the count loop, which
                    ' runs no times, and the table-count line, which reports 0.
                    If strLstValue.Length = 3 Then

                        strServer = strLstValue(0).Trim
                        strAnalyzeSchema = strLstValue(1).Trim
                        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True,
                                strServer & " : " & strAnalyzeSchema & " を処理中です...", 3)
                        ' strMsg still holds the previous text at this point. Only the server line
                        ' that follows is logged.
                        strMsg = strMsg.Replace(vbCrLf, "")
                        Call basCommForm.pAddListBoxItem(
                                " サーバー : " & strServer & " : " & strAnalyzeSchema, Me.LstLog,
                                False, False, True, False, False, False, True)

                        ' The user field doubles as the schema name stored with every row, and the
                        ' password is decoded from Base64.
                        pRetVal = basOracleODP.pODPOraConnect(strAnalyzeSchema, basComm.pBase64Decord(strLstValue(2), "UTF-8"), strServer, False, Me.mOraConn, strMsg)
                        If pRetVal = basComm.eRetCode.failed Then
                            strMsg = strMsg.Replace(vbCrLf, "")
                            Call basCommForm.pAddListBoxItem(
                                    " " & mMSG_ERROR & strMsg, Me.LstLog,
                                    False, False, True, False, False, False, True)
                        Else

                            ''ANALYZE Get TableName
                            intAnalyzeTableCount = -1
                            ' Empties the table-name list for this server.
                            ReDim strAnalyzeTable(0)
                            ora_cmd = New OracleCommand
                            ora_cmd.Connection = Me.mOraConn

                            ' When ANALYZE is off, table names are collected later from the
                            ' USER_TABLES statistics query instead.
                            If bolAnalyze = False Then
                                ''none
                            Else
                                strMsg = " ANALYZE TABLE を実行する."
                                Call basCommForm.pAddListBoxItem(
                                        strMsg, Me.LstLog,
                                        False, False, True, False, False, False, True)

                                ' Names come in name order, which is also the order of ANALYZE and
                                ' of the progress display.
                                strSQLSub = "Select TABLE_NAME From USER_TABLES"
                                strSQLSub = strSQLSub & " Order By TABLE_NAME"
                                ora_cmd.CommandText = strSQLSub
                                ' Each name is appended by growing the array with ReDim Preserve.
                                ora_dr = ora_cmd.ExecuteReader()
                                Do While ora_dr.Read() = True
                                    intAnalyzeTableCount = intAnalyzeTableCount + 1
                                    ReDim Preserve strAnalyzeTable(intAnalyzeTableCount)
                                    strAnalyzeTable(intAnalyzeTableCount) = basComm.pIn2String(ora_dr("TABLE_NAME"), False, "", False)
                                Loop
                                ora_dr.Close()

                                ' With no tables, bolAnalyzeRead stays False, so the statistics
                                ' loop collects the (empty) name list itself.
                                If intAnalyzeTableCount = -1 Then
                                    ''none
                                Else
                                    ' Marks the names as already collected, so the statistics loop
                                    ' below does not append them a second time.
                                    bolAnalyzeRead = True

                                    Me.objProgressBar.Visible = True
                                    Me.objProgressBar.Minimum = 0
                                    ' The maximum is one past the last index, so the bar stops
                                    ' just short of full at the last table.
                                    Me.objProgressBar.Maximum = intAnalyzeTableCount + 1
                                    Me.objProgressBar.Value = 0
                                    Me.lblMessageStatus.Visible = True
                                    Me.lblMessageStatus.Text = ""
                                    Application.DoEvents()


                                    ' Visits each table once. DoEvents in the loop keeps the form
                                    ' responsive and lets Stop be clicked.
                                    For intListIdx = 0 To intAnalyzeTableCount
                                        bolAnalyzeExec = False
                                        bolAnalyzeInsert = False
                                        ' The bar shows the zero-based table index.
                                        Me.objProgressBar.Value = intListIdx
                                        Me.lblMessageStatus.Text = " " & strAnalyzeTable(intListIdx)
                                        Application.DoEvents()

                                        ' The stop flag is set by cmdStop during DoEvents.
                                        ' Returning here closes the Oracle and MDB connections but
                                        ' skips the end-time line. StartGetOraInfo still logs the
                                        ' stop and saves the log.
                                        If Me.mbolStop = True Then
                                            mOraConn.Close()
                                            mMDBConn.Close()
                                            Exit Sub
                                        End If

                                        ''T_ANALYZE_TABLE Read check
                                        strSQL = "Select * From T_ANALYZE_TABLE"
                                        ' Looks up the last recorded analysis of this server,
                                        ' schema and table. Quotes in names are doubled by
                                        ' EscapeSqlText.
                                        strSQL = strSQL & " WHERE サーバー   = '" & EscapeSqlText(strServer) & "' "
                                        strSQL = strSQL & " AND   スキーマ名 = '" & EscapeSqlText(strAnalyzeSchema) & "' "
                                        strSQL = strSQL & " AND   TABLE_NAME = '" & EscapeSqlText(strAnalyzeTable(intListIdx)) & "' "
                                        mdb_cmd.CommandText = strSQL
                                        mdb_dr = mdb_cmd.ExecuteReader()

                                        ' A table with no record is analyzed and then inserted. A
                                        ' table with a record is analyzed only when too old, and
                                        ' then updated.
                                        If mdb_dr.HasRows = False Then
                                            bolAnalyzeExec = True
                                            bolAnalyzeInsert = True
                                        Else
                                            mdb_dr.Read()
                                            ' Whole days from the stored 調査日 to the run start.
                                            ' With an interval of 28, a record 30 days old gives
                                            ' 30 > 28 and is analyzed again. One exactly 28 days
                                            ' old is skipped.
                                            intAnalyzeDayInterval = CInt(DateDiff(DateInterval.Day,
                                                        CDate(mdb_dr("調査日")),
                                                        dtmAnalyzeDate,
                                                        vbSunday, vbFirstJan1))

                                            ' The comparison is strict, so a table becomes due on
                                            ' the day after the interval has passed.
                                            If intAnalyzeDayInterval > intTargetDayInterval Then
                                                bolAnalyzeExec = True
                                            Else
                                                bolAnalyzeExec = False
                                            End If
                                        End If
                                        mdb_dr.Close()

                                        ' For skipped tables the log shows the computed day count.
                                        If bolAnalyzeExec = False Then
                                            strMsg = " 調査不要." & strAnalyzeTable(intListIdx) & " : " & intAnalyzeDayInterval.ToString & " 日経過"
                                            Call basCommForm.pAddListBoxItem(
                                                    strMsg, Me.LstLog,
                                                    False, False, True, False, False, False, True)
                                        Else
                                            ' Starts timing just before the statement runs.
                                            stw.Start()
                                            ' ANALYZE ... COMPUTE STATISTICS with the table name
                                            ' in double quotes. Names from USER_TABLES are exact,
                                            ' so quoting keeps mixed-case or special names valid.
                                            strSQLSub = "ANALYZE TABLE "
                                            strSQLSub = strSQLSub & " " & QuoteOraName(strAnalyzeTable(intListIdx))
                                            strSQLSub = strSQLSub & " COMPUTE STATISTICS"

                                            Try
                                                ora_cmd.CommandText = strSQLSub
                                                ' In debug mode the statement is not sent, but it is
                                                ' still timed, logged and recorded in
                                                ' T_ANALYZE_TABLE.
                                                If mbolDebug = False Then ora_cmd.ExecuteNonQuery()
                                                Application.DoEvents()
                                                ' Stops timing after the statement and DoEvents. The
                                                ' elapsed text becomes 調査時間.
                                                stw.Stop()

                                                ' The elapsed time is turned into text for both the
                                                ' log line and the table row.
                                                strResult = basComm.pobjStopWatchToTimeString(stw)
                                                strMsg = strSQLSub & " 処理時間:(" & strResult & ") "


                                                Call basCommForm.pAddListBoxItem(
                                                    strMsg, Me.LstLog,
                                                    False, False, True, False, False, False, True)

                                                ' Inserts or updates according to bolAnalyzeInsert,
                                                ' storing the run-start date as yyyy/MM/dd. If
                                                ' ANALYZE throws, the Catch skips this write, so the
                                                ' table stays due and is tried again next run.
                                                If bolAnalyzeInsert = True Then
                                                    strSQL = " InSert Into T_ANALYZE_TABLE ( "
                                                    strSQL = strSQL & "  サーバー"
                                                    strSQL = strSQL & " ,スキーマ名"
                                                    strSQL = strSQL & " ,TABLE_NAME"
                                                    strSQL = strSQL & " ,調査日"
                                                    strSQL = strSQL & " ,調査時間 "
                                                    strSQL = strSQL & " ) Values ("
                                                    strSQL = strSQL & "  '" & EscapeSqlText(strServer) & "'"
                                                    strSQL = strSQL & " ,'" & EscapeSqlText(strAnalyzeSchema) & "'"
                                                    strSQL = strSQL & " ,'" & EscapeSqlText(strAnalyzeTable(intListIdx)) & "'"
                                                    strSQL = strSQL & " ,'" & dtmAnalyzeDate.ToString("yyyy/MM/dd") & "'"
                                                    strSQL = strSQL & " ,'" & strResult & "'"
                                                    strSQL = strSQL & " ) "
                                                Else
                                                    ' The update is keyed on server, schema and table,
                                                    ' the same columns the lookup used.
                                                    strSQL = " UpDate T_ANALYZE_TABLE"
                                                    strSQL = strSQL & " Set "
                                                    strSQL = strSQL & "   調査日   = '" & dtmAnalyzeDate.ToString("yyyy/MM/dd") & "' "
                                                    strSQL = strSQL & " , 調査時間 = '" & strResult & "' "
                                                    strSQL = strSQL & " Where サーバー = '" & EscapeSqlText(strServer) & "' "
                                                    strSQL = strSQL & " And スキーマ名 = '" & EscapeSqlText(strAnalyzeSchema) & "' "
                                                    strSQL = strSQL & " And TABLE_NAME = '" & EscapeSqlText(strAnalyzeTable(intListIdx)) & "' "
                                                End If

                                                mdb_cmd.CommandText = strSQL
                                                mdb_cmd.ExecuteNonQuery()

                                            Catch ex As Exception
                                                ' An ANALYZE failure is logged with the driver
                                                ' message, and the loop moves to the next table.
                                                Application.DoEvents()
                                                stw.Stop()

                                                strMsg = " ERROR: ANALYZE TABLE. & " & strAnalyzeTable(intListIdx) & " の取得に失敗しました."
                                                strMsg = strMsg & ex.Message
                                                Call basCommForm.pAddListBoxItem(
                                                        strMsg, Me.LstLog,
                                                        False, False, True, False, False, False, True)
                                            End Try

                                            ' The reset keeps the next table's time from including
                                            ' this one.
                                            stw.Reset()
                                        End If

                                    Next
                                End If
                            End If

                            ''先に削除
                            Try
                                ' Removes today's rows for this server and schema before
                                ' inserting, so a second run on the same day replaces the data
                                ' instead of duplicating it. Errors are ignored.
                                strSQL = "Delete From R_USER_TABLES"
                                strSQL = strSQL & " Where 処理年月日 =  " & lngYYYYMMDD.ToString()
                                strSQL = strSQL & " And   サーバー   = '" & EscapeSqlText(strServer) & "' "
                                strSQL = strSQL & " And   スキーマ名 = '" & EscapeSqlText(strAnalyzeSchema) & "' "
                                mdb_cmd.CommandText = strSQL
                                mdb_cmd.ExecuteNonQuery()
                            Catch ex As Exception

                            End Try

                            Me.objProgressBar.Visible = False
                            Me.lblMessageStatus.Visible = False
                            Me.lblMessageStatus.Text = ""
                            Application.DoEvents()

                            ''Get TableInfo
                            strSQLSub = "Select "
                            ' Selects the full USER_TABLES column set with a left join to
                            ' comments, so tables without a comment still appear. Only part of
                            ' these columns is inserted.
                            strSQLSub = strSQLSub & "   t.TABLE_NAME, t.TABLESPACE_NAME, t.CLUSTER_NAME, t.IOT_NAME, t.STATUS"
                            strSQLSub = strSQLSub & " , t.PCT_FREE, t.PCT_USED, t.INI_TRANS, t.MAX_TRANS, t.INITIAL_EXTENT"
                            strSQLSub = strSQLSub & " , t.NEXT_EXTENT, t.MIN_EXTENTS, t.MAX_EXTENTS, t.PCT_INCREASE, t.FREELISTS"
                            strSQLSub = strSQLSub & " , t.FREELIST_GROUPS, t.LOGGING, t.BACKED_UP, t.NUM_ROWS, t.BLOCKS"
                            strSQLSub = strSQLSub & " , t.EMPTY_BLOCKS, t.AVG_SPACE, t.CHAIN_CNT, t.AVG_ROW_LEN, t.AVG_SPACE_FREELIST_BLOCKS"
                            strSQLSub = strSQLSub & " , t.NUM_FREELIST_BLOCKS, t.DEGREE, t.INSTANCES, t.CACHE, t.TABLE_LOCK"
                            strSQLSub = strSQLSub & " , t.SAMPLE_SIZE, t.LAST_ANALYZED, t.PARTITIONED, t.IOT_TYPE, t.TEMPORARY"
                            strSQLSub = strSQLSub & " , t.SECONDARY, t.NESTED, t.BUFFER_POOL, t.FLASH_CACHE, t.CELL_FLASH_CACHE"
                            strSQLSub = strSQLSub & " , t.ROW_MOVEMENT, t.GLOBAL_STATS, t.USER_STATS, t.DURATION, t.SKIP_CORRUPT"
                            strSQLSub = strSQLSub & " , t.MONITORING, t.CLUSTER_OWNER, t.DEPENDENCIES, t.COMPRESSION, t.COMPRESS_FOR"
                            strSQLSub = strSQLSub & " , t.DROPPED, t.READ_ONLY, t.SEGMENT_CREATED, t.RESULT_CACHE, t.CLUSTERING"
                            strSQLSub = strSQLSub & " , t.ACTIVITY_TRACKING, t.DML_TIMESTAMP, t.HAS_IDENTITY, t.CONTAINER_DATA, t.INMEMORY"
                            strSQLSub = strSQLSub & " , t.INMEMORY_PRIORITY, t.INMEMORY_DISTRIBUTE, t.INMEMORY_COMPRESSION, t.INMEMORY_DUPLICATE, c.COMMENTS"
                            strSQLSub = strSQLSub & " From USER_TABLES t "
                            strSQLSub = strSQLSub & "     LEFT OUTER JOIN USER_TAB_COMMENTS c "
                            strSQLSub = strSQLSub & "         ON t.TABLE_NAME = c.TABLE_NAME"
                            strSQLSub = strSQLSub & " Order By t.TABLE_NAME"

                            ora_cmd.CommandText = strSQLSub

                            Try
                                ' Reads one row per table and inserts a matching R_USER_TABLES row
                                ' for each.
                                ora_dr = ora_cmd.ExecuteReader()
                                Do While ora_dr.Read() = True
                                    ' This stop check works like the one in the ANALYZE loop, and
                                    ' closes the reader too.
                                    If Me.mbolStop = True Then
                                        ora_dr.Close()
                                        mOraConn.Close()
                                        mMDBConn.Close()
                                        Exit Sub
                                    End If

                                    ' Counts the tables for the table-count line at the end of
                                    ' this entry.
                                    intTableCount = intTableCount + 1
                                    ' BLOCKS times 8192 bytes, divided by 1048576 bytes per MB.
                                    ' For example, 1280 blocks gives 10485760 bytes, which is 10
                                    ' MB.
                                    dblTableSize = (basComm.pIn2Number(ora_dr("BLOCKS")) * 8192) / 1048576
                                    strSQL = " InSert Into R_USER_TABLES ( "
                                    strSQL = strSQL & "  処理年月日"
                                    strSQL = strSQL & " ,サーバー"
                                    strSQL = strSQL & " ,スキーマ名"
                                    strSQL = strSQL & " ,TABLE_NAME"
                                    strSQL = strSQL & " ,TABLESPACE_NAME"
                                    strSQL = strSQL & " ,INI_TRANS"
                                    strSQL = strSQL & " ,MAX_TRANS"
                                    strSQL = strSQL & " ,INITIAL_EXTENT"
                                    strSQL = strSQL & " ,NEXT_EXTENT"
                                    strSQL = strSQL & " ,MIN_EXTENTS"
                                    strSQL = strSQL & " ,MAX_EXTENTS"
                                    strSQL = strSQL & " ,NUM_ROWS"
                                    strSQL = strSQL & " ,BLOCKS"
                                    strSQL = strSQL & " ,EMPTY_BLOCKS"
                                    strSQL = strSQL & " ,AVG_SPACE"
                                    strSQL = strSQL & " ,CHAIN_CNT"
                                    strSQL = strSQL & " ,AVG_ROW_LEN"
                                    strSQL = strSQL & " ,SAMPLE_SIZE"
                                    strSQL = strSQL & " ,LAST_ANALYZED"
                                    strSQL = strSQL & " ,TABLE_SIZE_MB"

                                    strSQL = strSQL & " ,COMMENTS"
                                    strSQL = strSQL & " ) Values ("
                                    strSQL = strSQL & "   " & lngYYYYMMDD.ToString()
                                    strSQL = strSQL & " ,'" & EscapeSqlText(strServer) & "'"
                                    strSQL = strSQL & " ,'" & EscapeSqlText(strAnalyzeSchema) & "'"
                                    strSQL = strSQL & " ,'" & EscapeSqlText(basComm.pIn2String(ora_dr("TABLE_NAME"), False, "", False)) & "'"
                                    strSQL = strSQL & " ,'" & EscapeSqlText(basComm.pIn2String(ora_dr("TABLESPACE_NAME"), False, "", False)) & "'"
                                    strSQL = strSQL & " ,'" & EscapeSqlText(basComm.pIn2String(ora_dr("INI_TRANS"), False, "", False)) & "'"
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("MAX_TRANS"))
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("INITIAL_EXTENT"))
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("NEXT_EXTENT"))
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("MIN_EXTENTS"))
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("MAX_EXTENTS"))
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("NUM_ROWS"))
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("BLOCKS"))
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("EMPTY_BLOCKS"))
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("AVG_SPACE"))
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("CHAIN_CNT"))
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("AVG_ROW_LEN"))
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("SAMPLE_SIZE"))

                                    ' A LAST_ANALYZED value that is not a date, such as empty for
                                    ' a table that was never analyzed, is stored as the run date.
                                    If IsDate(basComm.pIn2String(ora_dr("LAST_ANALYZED"), False, "", False)) = False Then
                                        strSQL = strSQL & " ,'" & dtmLogDate.ToString("yyyy/MM/dd") & "'"
                                    Else
                                        strSQL = strSQL & " ,'" & EscapeSqlText(basComm.pIn2String(ora_dr("LAST_ANALYZED"), False, "", False)) & "'"
                                    End If

                                    ' The size is concatenated as an unquoted number into the
                                    ' statement.
                                    strSQL = strSQL & " , " & dblTableSize

                                    strSQL = strSQL & " ,'" & EscapeSqlText(basComm.pIn2String(ora_dr("COMMENTS"), False, "", False)) & "'"

                                    strSQL = strSQL & " ) "
                                    mdb_cmd.CommandText = strSQL
                                    mdb_cmd.ExecuteNonQuery()

                                    ' When ANALYZE was off, this loop builds the table-name list
                                    ' that the row-count loop below uses.
                                    If bolAnalyzeRead = True Then
                                        ''none
                                    Else
                                        ''ANALYZE.自動的に得る
                                        intAnalyzeTableCount = intAnalyzeTableCount + 1
                                        ' The list is grown by one per row, as in the ANALYZE name
                                        ' query.
                                        ReDim Preserve strAnalyzeTable(intAnalyzeTableCount)
                                        strAnalyzeTable(intAnalyzeTableCount) = basComm.pIn2String(ora_dr("TABLE_NAME"), False, "", False)
                                    End If
                                Loop
                                ora_dr.Close()

                            Catch ex As Exception
                                ' A failure here ends the insert loop for this server. Rows
                                ' inserted before it remain.
                                strMsg = " ERROR: USER_TABLES.の取得に失敗しました."
                                strMsg = strMsg & ex.Message
                                Call basCommForm.pAddListBoxItem(
                                        strMsg, Me.LstLog,
                                        False, False, True, False, False, False, True)

                            Finally
                            End Try

                        End If

                    End If

                    ''間で record が無い時
                    Me.objProgressBar.Visible = True
                    ' Sets up the progress bar for the exact row-count pass.
                    Me.objProgressBar.Minimum = 0
                    Me.objProgressBar.Maximum = intAnalyzeTableCount + 1
                    Me.lblMessageStatus.Visible = True
                    Me.lblMessageStatus.Text = ""

                    ' Runs SELECT COUNT(*) for each collected name. NUM_ROWS only reflects the
                    ' last statistics gathering, so COUNT_ROWS records the actual count.
                    For intListIdx = 0 To intAnalyzeTableCount
                        ' This stop check also closes the connections before it returns.
                        If Me.mbolStop = True Then
                            ' Stopping here closes both connections but writes no end-time or
                            ' table-count line.
                            mOraConn.Close()
                            mMDBConn.Close()
                            Exit Sub
                        End If
                        Me.objProgressBar.Value = intListIdx
                        Me.lblMessageStatus.Text = strAnalyzeTable(intListIdx)
                        Application.DoEvents()

                        ' The alias COUNT_ROWS is what the reader is asked for below.
                        strSQL = "Select Count(*) COUNT_ROWS"
                        strSQL = strSQL & " From " & QuoteOraName(strAnalyzeTable(intListIdx))

                        ora_cmd.CommandText = strSQL

                        Try
                            ' An aggregate without GROUP BY returns one row, so the update runs
                            ' once per table.
                            ora_dr = ora_cmd.ExecuteReader()
                            Do While ora_dr.Read() = True
                                ' Updates only the row written today for this server, schema and
                                ' table.
                                strSQL = " UpDate R_USER_TABLES"
                                strSQL = strSQL & " SET "
                                strSQL = strSQL & "   COUNT_ROWS = " & basComm.pIn2Number(ora_dr("COUNT_ROWS"))
                                strSQL = strSQL & " Where  処理年月日 =  " & lngYYYYMMDD.ToString()
                                strSQL = strSQL & " And    サーバー   = '" & EscapeSqlText(strServer) & "' "
                                strSQL = strSQL & " And    TABLE_NAME = '" & EscapeSqlText(strAnalyzeTable(intListIdx)) & "' "
                                strSQL = strSQL & " And   スキーマ名 = '" & EscapeSqlText(strAnalyzeSchema) & "' "
                                mdb_cmd.CommandText = strSQL
                                mdb_cmd.ExecuteNonQuery()
                            Loop
                            ora_dr.Close()

                        Catch ex As Exception
                            ' A failed count is logged with the driver message, and the row keeps
                            ' its previous COUNT_ROWS value.
                            strMsg = " ERROR: Select COUNT()." & strAnalyzeTable(intListIdx) & "の取得に失敗しました."
                            strMsg = strMsg & ex.Message
                            Call basCommForm.pAddListBoxItem(
                                    strMsg, Me.LstLog,
                                    False, False, True, False, False, False, True)
                        End Try
                    Next

                    Me.objProgressBar.Visible = False
                    Me.lblMessageStatus.Visible = False
                    Application.DoEvents()


                    ' Releases the command and connection after each entry, so the next
                    ' pODPOraConnect starts with a fresh session.
                    Try
                        ora_cmd.Dispose()
                    Catch ex As Exception

                    End Try

                    ' The Oracle connection is closed and disposed once per server entry.
                    mOraConn.Close()
                    mOraConn.Dispose()

                    strMsg = strMsg.Replace(vbCrLf, "")
                    ' Reports how many tables were read for this entry. The count is 0 when the
                    ' login failed or the entry was skipped.
                    Call basCommForm.pAddListBoxItem(
                            " テーブル数 : " & intTableCount.ToString("#,##0"), Me.LstLog,
                            False, False, True, False, False, False, True)

                Next

                ' After all entries, inserts one row into M_SYSTEM for each server found in all of
                ' R_USER_TABLES. Any failure of this insert is ignored.
                Try
                    ''使っているサーバー数を確定する
                    strSQL = "INSERT INTO M_SYSTEM ( サーバー )"
                    ' Grouping on サーバー yields each server once per insert.
                    strSQL = strSQL & " SELECT r.[サーバー]"
                    strSQL = strSQL & " FROM R_USER_TABLES AS r"
                    strSQL = strSQL & " GROUP BY r.[サーバー]"
                    mdb_cmd.CommandText = strSQL
                    mdb_cmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
            Catch ex As Exception
                ' Errors not caught inside the loop end the remaining entries. They are shown only
                ' in interactive runs but are always logged.
                strMsg = "GetUserTable.でエラーがありました."
                strMsg = strMsg & " " & ex.Message
                strMsg = strMsg & "のエラーがありました."

                ' In auto runs the message box is suppressed, so the error appears only in the
                ' log.
                If mbolAutoRun = False Then
                    Call MessageBox.Show(Me, strMsg, "確認",
                         MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

                strMsg = strMsg.Replace(vbCrLf, "")
                Call basCommForm.pAddListBoxItem(
                        " " & mMSG_ERROR & strMsg, Me.LstLog,
                        False, False, True, False, False, False, True)
            End Try

            ' Closes the Access connection opened by MDBConnect at the start of this routine.
            Try
                mMDBConn.Close()
                mMDBConn.Dispose()
            Catch ex As Exception

            End Try

            ' Marks the end of this collection in the log. PutLog later saves it with the rest.
            strMsg = "終了時間:" & Now().ToString("yyyy/MM/dd HH:mm:ss")
            Call basCommForm.pAddListBoxItem(
                    strMsg, Me.LstLog,
                    False, False, True, False, False, False, True)

            ' Clears the highlight left by the per-entry selection.
            Me.LstDb.SelectedIndex = -1

        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' Checks free space against the limit for each distinct server in LstDb, using only the rows
    ''' stored in R_TABLE_SPACE for that server's latest log day. It uses the tablespace typed in
    ''' txtTableSpace, or otherwise the one with the largest TOTAL. Free space below the limit is
    ''' logged and mailed; otherwise a notice is mailed only when the checkbox is set.
    ''' </summary>
    Private Sub MDBChkTableSpce()
        Dim mdb_cmd As New OleDbCommand
        Dim mdb_dr As OleDbDataReader = Nothing
        Dim strSQL As String = ""
        Dim strDB As String = ""
        Dim strDBPrev As String = ""
        Dim strLogDAY As String = ""
        Dim dblTotal As Double = 0
        Dim dblFree As Double = 0
        Dim dblRate As Double = 0
        ' The limit is in whole GB and is compared against free MB divided by 1024. A value of 0
        ' becomes 10 below.
        Dim intLimitNum As Integer = basComm.pIn2Number(Me.txtLimitNum.Text)
        Dim strValue() As String = Nothing
        Dim strMsg As String = ""
        Dim strMailTitle As String = "※通知※"
        Dim strMailMsg As String = ""
        Dim strResult As String = ""
        ' Read again at the start of each server, because the automatic pick below replaces it.
        Dim strTableSpec As String = Me.txtTableSpace.Text.Trim()

        ' Only the ChkSpace button starts a fresh log. After a TableSpace collection the log keeps
        ' that collection's lines, so the saved log file holds both.
        If Me.mbolTableSpace = False Then Me.LstLog.Items.Clear()
        ' Sorting makes entries for the same server adjacent, so the previous-server test skips
        ' repeats.
        Me.LstDb.Sorted = True
        Application.DoEvents()

        ''MDBコネクション設定
        Dim strRtnMSG As String = ""
        ' If the file cannot be opened, the check is logged as failed and stops before reading
        ' anything.
        pRetVal = MDBConnect(strRtnMSG)
        If pRetVal = basComm.eRetCode.failed Then
            strResult = "保存先のMDBに接続できませんでした."
            Call basCommForm.pAddListBoxItem(
                                " " & mMSG_ERROR & strResult, Me.LstLog,
                                False, False, True, False, False, False, True)
            Exit Sub
        End If

        ' Zero or unparsable input falls back to a 10 GB limit.
        If intLimitNum = 0 Then
            intLimitNum = 10
        End If

        Try
            mdb_cmd.Connection = Me.mMDBConn

            ' Walks the server list in sorted order.
            For intCnt As Integer = 0 To Me.LstDb.Items.Count - 1
                dblFree = -1
                dblRate = -1
                ' Starts each server from the typed name, so a name picked automatically for one
                ' server is not reused for the next.
                strTableSpec = Me.txtTableSpace.Text.Trim()
                ' The item is taken as text and split on tabs. Only the server field is used here.
                strDB = Me.LstDb.Items.Item(intCnt)
                strValue = strDB.Split(Chr(9))

                ' The server name is trimmed and lower-cased before the repeat test and the
                ' lookups.
                strDB = strValue(0).Trim().ToLower

                ' A server listed under several users is checked once, since the tablespace rows
                ' are stored per server.
                If strDB = strDBPrev Then
                    Continue For
                End If

                ''Get LastDate
                strSQL = "SELECT"
                ' The newest day stored for this server. Only that day's rows are checked.
                strSQL = strSQL & " MAX(ログ日付) as ログ日付"
                strSQL = strSQL & " FROM R_TABLE_SPACE"
                strSQL = strSQL & " WHERE サーバー = '" & EscapeSqlText(strDB) & "' "
                mdb_cmd.CommandText = strSQL
                mdb_dr = mdb_cmd.ExecuteReader()

                ' With no rows for the server, strLogDAY is not changed here.
                If mdb_dr.HasRows = False Then
                    ''none
                Else
                    mdb_dr.Read()
                    strLogDAY = basComm.pIn2String(mdb_dr("ログ日付"), False, "", False)
                End If
                mdb_dr.Close()
                ' A server with no R_TABLE_SPACE rows, as after a failed login, has nothing to check.
                If strLogDAY = "" Then Continue For

                ''TableSpec指定する時
                If strTableSpec.Length > 0 Then
                Else
                    ''Get 最大TotalTableSpace
                    strSQL = "SELECT"
                    ' Finds the largest TOTAL for the day when no tablespace name was typed.
                    strSQL = strSQL & " MAX(TOTAL) as TOTAL"
                    strSQL = strSQL & " FROM R_TABLE_SPACE"
                    strSQL = strSQL & " WHERE サーバー = '" & EscapeSqlText(strDB) & "' "
                    ' ログ日付 holds a yyyyMMdd number, so the day is inserted without quotes.
                    strSQL = strSQL & " AND   ログ日付 =  " & strLogDAY
                    mdb_cmd.CommandText = strSQL
                    mdb_dr = mdb_cmd.ExecuteReader()

                    If mdb_dr.HasRows = False Then
                        ''none
                    Else
                        mdb_dr.Read()
                        dblTotal = basComm.pIn2Number(mdb_dr("TOTAL"))

                    End If
                    mdb_dr.Close()

                    ''Get 最大TotalのTableSpace名
                    strSQL = "SELECT"
                    ' Gets the name of the tablespace whose TOTAL equals that maximum. Several
                    ' datafile rows of one tablespace share the same TOTAL, and the first row read
                    ' supplies the name.
                    strSQL = strSQL & " TABLESPACE_NAME "
                    strSQL = strSQL & " FROM R_TABLE_SPACE"
                    strSQL = strSQL & " WHERE サーバー = '" & EscapeSqlText(strDB) & "' "
                    strSQL = strSQL & " AND   ログ日付 =  " & strLogDAY
                    ' dblTotal is concatenated as read from the maximum query, so the equality
                    ' matches the stored value.
                    strSQL = strSQL & " AND   TOTAL =  " & dblTotal
                    mdb_cmd.CommandText = strSQL
                    mdb_dr = mdb_cmd.ExecuteReader()

                    If mdb_dr.HasRows = False Then
                        ''none
                    Else
                        mdb_dr.Read()
                        ' The picked name is used both for the free-space lookup and in the log
                        ' and mail text.
                        strTableSpec = basComm.pIn2String(mdb_dr("TABLESPACE_NAME"), False, "", False)
                    End If
                    mdb_dr.Close()
                End If

                ''残りTableSpecを求める
                strSQL = "SELECT"
                ' FREE and RATE are the same on every datafile row of a tablespace, so the first
                ' row read is enough.
                strSQL = strSQL & " FREE,RATE "
                strSQL = strSQL & " FROM R_TABLE_SPACE"
                strSQL = strSQL & " WHERE サーバー        = '" & EscapeSqlText(strDB) & "' "
                strSQL = strSQL & " AND   ログ日付        =  " & strLogDAY
                ' Matches the exact tablespace name, as typed or as picked.
                strSQL = strSQL & " AND   TABLESPACE_NAME = '" & EscapeSqlText(strTableSpec) & "' "

                mdb_cmd.CommandText = strSQL
                mdb_dr = mdb_cmd.ExecuteReader()

                If mdb_dr.HasRows = False Then
                    ''none
                Else
                    mdb_dr.Read()
                    ' FREE is stored in MB. For example, FREE 15360 gives 15 GB and RATE 87.5
                    ' gives 87.5 % used.
                    dblFree = basComm.pIn2Number(mdb_dr("FREE")) / 1024 '' MB->GB
                    dblRate = basComm.pIn2Number(mdb_dr("RATE"))

                End If
                mdb_dr.Close()

                ' dblFree still holds its -1 marker when no row matched, and then nothing is
                ' logged or sent.
                If dblFree = -1 Then
                    ''none
                Else
                    ' Free GB above the limit takes the notice branch. For example, a limit of 10
                    ' with 15 GB free takes this branch, while 8 GB free goes to the warning
                    ' branch.
                    If intLimitNum < dblFree Then
                        ''閾値以下
                        If Me.chkTableSpaceSendMail.Checked = False Then
                            ''none
                        Else
                            ' Notice mail with the server, tablespace, free GB, used rate and
                            ' limit. It is sent only when chkTableSpaceSendMail is checked, and
                            ' its result is not logged.
                            strMailTitle = "[通知].TableSpace=" & strTableSpec & " :" & Now().ToString("yyyy/MM/dd")
                            strMailMsg = "管理者様"
                            strMailMsg = strMailMsg & vbCrLf
                            strMailMsg = strMailMsg & vbCrLf & "SERVER     : " & strDB
                            strMailMsg = strMailMsg & vbCrLf & "TableSpace : " & strTableSpec
                            strMailMsg = strMailMsg & vbCrLf & "Free       : " & dblFree.ToString("#,0.000") & "GB."
                            strMailMsg = strMailMsg & vbCrLf & "Rate(USED) : " & dblRate.ToString("0.0") & "% "
                            strMailMsg = strMailMsg & vbCrLf
                            strMailMsg = strMailMsg & vbCrLf & "Limit      : " & intLimitNum.ToString()
                            strMailMsg = strMailMsg & vbCrLf
                            Call SendMail(strMailTitle, strMailMsg)
                        End If

                    Else
                        ''閾値オーバー
                        strResult = " " & strDB & " TableSpce = " & strTableSpec
                        ' The warning branch always logs three error lines: server and tablespace,
                        ' the limit, and the free GB.
                        Call basCommForm.pAddListBoxItem(
                                " " & mMSG_ERROR & strResult, Me.LstLog,
                                False, False, True, False, False, False, True)

                        ' The limit is formatted with three decimals, like the free value, so both
                        ' lines align in the log.
                        strResult = " リミット : " & intLimitNum.ToString("#,0.000") & "GB を下回りました."
                        Call basCommForm.pAddListBoxItem(
                                " " & mMSG_ERROR & strResult, Me.LstLog,
                                False, False, True, False, False, False, True)

                        strResult = " 残り     : " & dblFree.ToString("#,0.000") & "GB を下回りました."
                        Call basCommForm.pAddListBoxItem(
                                " " & mMSG_ERROR & strResult, Me.LstLog,
                                False, False, True, False, False, False, True)

                        ' The warning mail is sent regardless of the checkbox, and its subject
                        ' carries the tablespace name and the day.
                        strMailTitle = "※警告※.TableSpace=" & strTableSpec & " :" & Now().ToString("yyyy/MM/dd")
                        strMailMsg = "管理者様"
                        strMailMsg = strMailMsg & vbCrLf
                        strMailMsg = strMailMsg & vbCrLf & "SERVER     : " & strDB
                        strMailMsg = strMailMsg & vbCrLf & "TableSpace : " & strTableSpec
                        strMailMsg = strMailMsg & vbCrLf & "Free       : " & dblFree.ToString("#,0.000") & "GB 以下になりました."
                        strMailMsg = strMailMsg & vbCrLf & "Rate(USED) : " & dblRate.ToString("0.0") & "% "
                        strMailMsg = strMailMsg & vbCrLf
                        strMailMsg = strMailMsg & vbCrLf & "Limit      : " & intLimitNum.ToString()
                        strMailMsg = strMailMsg & vbCrLf
                        ' Assumes success, then replaces the text with the SMTP error when
                        ' SendMail reports failure.
                        strResult = "メール送信しました."
                        ' SendMail catches send errors itself and returns them through strMsg.
                        If SendMail(strMailTitle, strMailMsg, strMsg) = basComm.eRetCode.failed Then
                            strResult = "メール送信に失敗しました. " & strMsg.Replace(vbCrLf, " ").Trim()
                        End If
                        Call basCommForm.pAddListBoxItem(
                                " " & mMSG_ERROR & strResult, Me.LstLog,
                                False, False, True, False, False, False, True)
                    End If

                End If

                ' Updated only for servers that reach this point, so a server skipped for lack of
                ' data is not recorded as previous.
                strDBPrev = strDB

            Next
        Catch ex As Exception
            ' An error ends the check for all remaining servers. Both the generic line and the
            ' exception message are logged.
            strResult = "ORAChkTableSpce.処理エラーがありました."
            Call basCommForm.pAddListBoxItem(
                    " " & mMSG_ERROR & strResult, Me.LstLog,
                    False, False, True, False, False, False, True)
            strResult = ex.Message
            Call basCommForm.pAddListBoxItem(
                    " " & mMSG_ERROR & strResult, Me.LstLog,
                    False, False, True, False, False, False, True)

        Finally
            ' The Access connection is closed in Finally, so an error partway through still
            ' releases it.
            Try
                mMDBConn.Close()
                mMDBConn.Dispose()
            Catch ex As Exception

            End Try
        End Try

        ' The log panel is shown only when the check, or an earlier collection, has produced
        ' lines.
        If Me.LstLog.Items.Count = 0 Then
            Exit Sub
        Else
            Me.PanLog.BringToFront()
            Me.PanLog.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Sends one plain-text mail through SmtpClient with fixed server settings and the recipient
    ''' from txtMailAddr. It returns ok on success, or failed with the error in rErrMsg. Before
    ''' sending, it appends a footer with the computer name, user name, send time, product name and
    ''' version.
    ''' </summary>
    Private Function SendMail(
            strSubject As String,
            strBody As String,
            Optional ByRef rErrMsg As String = "") As basComm.eRetCode
        ' Configured from the fields of infMail before each send.
        Dim objMail As New SmtpClient
        ' Send failures are caught and handed back in rErrMsg with the failed result, so this method
        ' never throws to its callers.
        Dim pRetVal As basComm.eRetCode = basComm.eRetCode.failed
        ' basComm.pinfMail holds the sender, recipient, server, credentials, timeout, SSL flag,
        ' port, subject and body for this send.
        Dim infMail As basComm.pinfMail = Nothing

        ' The footer separates the caller's text from the sending details.
        strBody = strBody & vbCrLf & "--------------------------------------------------------"
        strBody = strBody & vbCrLf & "送信コンピュータ : " & basComm.pGetComputerName()
        strBody = strBody & vbCrLf & "登録者           : " & basComm.pGetUserName()
        strBody = strBody & vbCrLf & "送信日時         : " & Format(Now, "yyyy/MM/dd HH:mm:ss")
        strBody = strBody & vbCrLf
        strBody = strBody & vbCrLf & "Application      : " & Windows.Forms.Application.ProductName
        strBody = strBody & vbCrLf & "Version          : " & basComm.pGetAppVersion(True)
        strBody = strBody & vbCrLf & "--------------------------------------------------------"

        infMail.Mailfrom = "check@mail-sender.example"
        infMail.Mailto = Me.txtMailAddr.Text.Trim()
        infMail.Smtp = "mail.securemx.jp"
        infMail.SMTPUser = "smtpmail@mail-sender.example"
        infMail.SMTPPass = "<SMTP_PASSWORD>"

        ' SmtpClient.Timeout is in milliseconds, so 120000 allows two minutes per send. Send
        ' blocks the form for that long at most.
        infMail.intTimeOut = 120000
        infMail.bolSMTPSSL = True
        ' The port is used together with EnableSsl as set above.
        infMail.SMTPPort = 587

        infMail.Subject = strSubject
        infMail.Body = strBody

        Try
            ' The host comes from the fixed value set above.
            objMail.Host = infMail.Smtp

            ' Credentials are attached only when a user name is set.
            If basComm.pIn2String(infMail.SMTPUser, False, "", False) = "" Then
            Else
                objMail.Credentials = New NetworkCredential(infMail.SMTPUser, infMail.SMTPPass)
            End If

            ' A zero timeout keeps the SmtpClient default.
            If infMail.intTimeOut = 0 Then
            Else
                objMail.Timeout = infMail.intTimeOut
            End If

            objMail.EnableSsl = infMail.bolSMTPSSL
            ' A zero port keeps the SmtpClient default.
            If infMail.SMTPPort = 0 Then
            Else
                objMail.Port = infMail.SMTPPort
            End If

            ' A synchronous send with the from, to, subject and body strings.
            objMail.Send(infMail.Mailfrom, infMail.Mailto, infMail.Subject, infMail.Body)

            ' ok is set only after Send returns without an exception.
            pRetVal = basComm.eRetCode.ok

        Catch ex As Exception
            ' Includes the inner exception's message when there is one, since the outer message is
            ' often general.
            If ex.InnerException Is Nothing Then
                infMail.ErrMsg = ex.Message & vbCrLf
            Else
                infMail.ErrMsg = ex.Message & vbCrLf & ex.InnerException.Message
            End If
            rErrMsg = infMail.ErrMsg
        End Try

        ' Returns failed for any caught exception, so callers decide whether to log it.
        Return pRetVal
    End Function

    ''' <summary>
    ''' For each distinct server in LstDb, sums archived log size per completion day from
    ''' v$archived_log. Every day except today is stored in R_ARCHIVELOG, replacing any row already
    ''' stored for that server and day.
    ''' </summary>
    Private Sub ORAGetArchiveLogSizeToMDB()
        ''アーカイブログサイズ
        Dim strSQL As String = ""
        Dim intListCnt As Integer = 0
        Dim strSelectList As String = ""
        Dim strLstValue() As String = Nothing
        Dim strMsg As String = ""
        Dim strServer As String = ""
        ' Holds the last server processed. With the list sorted, later entries for the same server
        ' under other users are skipped.
        Dim strServerPrev As String = ""
        Dim ora_cmd As New OracleCommand
        Dim ora_dr As OracleDataReader = Nothing
        ' Today's date as a yyyyMMdd number, used to leave out today's partial total.
        Dim lngYYYYMMDD As Long = basComm.pIn2Number(Now.ToString("yyyyMMdd"))
        Dim mdb_cmd As New OleDbCommand
        Dim dtmLogDate As DateTime = Now()
        Dim lngLogDate As Long = 0

        ''最初にメッセージを表示してポップアップさせる
        Me.PanLog.Visible = True
        ' Shows the log panel at the start so progress lines are visible.
        Me.PanLog.BringToFront()
        ' Status text shown until the collection ends.
        Me.lblMessageStatus.Text = " Get ArciveLog Size..."
        Me.lblMessageStatus.Visible = True
        Application.DoEvents()

        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "準備中です...", 3)

        Call basCommForm.pAddListBoxItem(
                    "- ArciveLog Size -", Me.LstLog,
                    False, False, True, False, False, False, True)

        If Me.mbolAutoRun = True Then
            strMsg = "自動実行で開始:" & dtmLogDate.ToString("yyyy/MM/dd HH:mm:ss")
        Else
            strMsg = "処理開始:" & dtmLogDate.ToString("yyyy/MM/dd HH:mm:ss")
        End If
        Call basCommForm.pAddListBoxItem(
                strMsg, Me.LstLog,
                False, False, True, False, False, False, True)

        ''MDBコネクション成可否
        Dim strRtnMSG As String = ""
        ' If the Access file cannot be opened, the collection logs the error and returns before
        ' any server is contacted.
        pRetVal = MDBConnect(strRtnMSG)
        If pRetVal = basComm.eRetCode.failed Then
            strMsg = "保存先のMDBに接続できませんでした."
            Call basCommForm.pAddListBoxItem(
                    " " & mMSG_ERROR & strMsg, Me.LstLog,
                    False, False, True, False, False, False, True)
            Exit Sub
        End If

        ' Entries with other than three tab-separated fields are skipped without a log line.
        For intListCnt = 0 To Me.LstDb.Items.Count - 1
            strSelectList = Me.LstDb.Items.Item(intListCnt).ToString()
            strLstValue = strSelectList.Split(Chr(9))

            If strLstValue.Length = 3 Then
                mdb_cmd.Connection = Me.mMDBConn

                strServer = strLstValue(0).Trim()
                ' Only the first entry of each server is used to log in.
                If strServer = strServerPrev Then
                    ''none
                Else

                    Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, strServer & "を処理中です...", 3)

                    strMsg = strMsg.Replace(vbCrLf, "")
                    Call basCommForm.pAddListBoxItem(
                            " サーバー : " & strServer, Me.LstLog,
                            False, False, True, False, False, False, True)

                    ' Logs in with the entry's user and the Base64-decoded password.
                    pRetVal = basOracleODP.pODPOraConnect(strLstValue(1).Trim(), basComm.pBase64Decord(strLstValue(2), "UTF-8"), strServer, False, Me.mOraConn, strMsg)
                    If pRetVal = basComm.eRetCode.failed Then
                        strMsg = strMsg.Replace(vbCrLf, "")
                        Call basCommForm.pAddListBoxItem(
                                " " & mMSG_ERROR & strMsg, Me.LstLog,
                                False, False, True, False, False, False, True)
                    Else

                        Try
                            ' A new command per server, bound to the connection just opened.
                            ora_cmd = New OracleCommand
                            ora_cmd.Connection = Me.mOraConn

                            ' Groups archived logs by completion day in yyyyMMdd form and sums
                            ' BLOCKS times BLOCK_SIZE in MB, truncated. For example, two logs of
                            ' 1048576000 bytes each on one day give 2000 MB.
                            strSQL = " select"
                            strSQL = strSQL & " TO_CHAR(a.COMPLETION_TIME,'YYYYMMDD') YMD"
                            strSQL = strSQL & " ,trunc(SUM("
                            strSQL = strSQL & "   (a.BLOCKS * a.BLOCK_SIZE)/1024/1024),0) MB"
                            strSQL = strSQL & " from v$archived_log a"
                            ' Only rows with STATUS 'A' are counted.
                            strSQL = strSQL & " where a.STATUS ='A'"
                            strSQL = strSQL & " group by TO_CHAR(a.COMPLETION_TIME,'YYYYMMDD')"
                            ora_cmd.CommandText = strSQL
                            ora_dr = ora_cmd.ExecuteReader()

                            Do While ora_dr.Read() = True
                                ' The YMD text is read as a number so it compares directly with
                                ' today's key.
                                lngLogDate = basComm.pIn2Number(ora_dr("YMD"))

                                ''本日以外．．．昨日までで
                                If lngLogDate = lngYYYYMMDD Then
                                    ''none
                                Else
                                    ''すでに当該日付であれば削除してから登録
                                    Try
                                        ' Deletes any stored row for the same server and day
                                        ' first, so a day still present in v$archived_log is
                                        ' refreshed on each run.
                                        strSQL = "Delete From R_ARCHIVELOG"
                                        strSQL = strSQL & " Where ログ日付 =  " & lngLogDate.ToString()
                                        strSQL = strSQL & " And   サーバー =  '" & EscapeSqlText(strServer) & "' "
                                        mdb_cmd.CommandText = strSQL
                                        mdb_cmd.ExecuteNonQuery()
                                    Catch ex As Exception

                                    End Try

                                    ' Inserts the day key, server, size in MB and the run start
                                    ' time as 作成日.
                                    strSQL = " InSert Into R_ARCHIVELOG ( "
                                    strSQL = strSQL & "  ログ日付"
                                    strSQL = strSQL & " ,サーバー"
                                    strSQL = strSQL & " ,サイズ"
                                    strSQL = strSQL & " ,作成日"
                                    strSQL = strSQL & " ) Values ("
                                    strSQL = strSQL & "   " & lngLogDate.ToString()
                                    strSQL = strSQL & " ,'" & EscapeSqlText(strServer) & "'"
                                    ' The MB value is inserted as an unquoted number.
                                    strSQL = strSQL & " , " & basComm.pIn2Number(ora_dr("MB"))
                                    ' All rows of one run share the same 作成日.
                                    strSQL = strSQL & " ,'" & dtmLogDate.ToString("yyyy/MM/dd HH:mm:ss") & "'"
                                    strSQL = strSQL & " ) "
                                    mdb_cmd.CommandText = strSQL
                                    mdb_cmd.ExecuteNonQuery()
                                End If
                            Loop

                            ' Disposes the command and closes the connection on success. The Close
                            ' and Dispose after the Try release the connection on the error path
                            ' as well.
                            ora_cmd.Dispose()

                            mOraConn.Close()
                            mOraConn.Dispose()

                        Catch ex As Exception
                            ' The error text names the routine. It is shown only in interactive
                            ' runs.
                            strMsg = "GetArchiveLogSizeToMDB.GetOraArcievLog.でエラーがありました."
                            strMsg = strMsg & vbCrLf & " " & ex.Message
                            strMsg = strMsg & vbCrLf & "のエラーがありました."
                            If Me.mbolAutoRun = False Then
                                Call MessageBox.Show(Me, strMsg, "確認",
                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End Try

                        ' Runs on both paths, so the connection is released even if the query
                        ' failed.
                        mOraConn.Close()
                        mOraConn.Dispose()
                    End If
                End If
                ' Records the server so that further entries for it are skipped.
                strServerPrev = strServer
            End If
        Next

        ' Closes the Access connection opened at the start.
        Try
            mMDBConn.Close()
            mMDBConn.Dispose()
        Catch ex As Exception

        End Try

        ' End-time line for this collection, saved later by PutLog.
        strMsg = "終了時間:" & Now().ToString("yyyy/MM/dd HH:mm:ss")
        Call basCommForm.pAddListBoxItem(
                strMsg, Me.LstLog,
                False, False, True, False, False, False, True)

        Me.lblMessageStatus.Visible = False
        Application.DoEvents()

        Me.LstDb.SelectedIndex = -1
        Exit Sub

    End Sub

    ''' <summary>
    ''' For each distinct server in LstDb, replaces today's R_TABLE_SPACE rows with one row per
    ''' datafile. Each row holds that tablespace's total, used and free MB, the used percentage, the
    ''' file's max size, its name and folder, and its statuses.
    ''' </summary>
    Private Sub ORAGetTableSpaceToMDB()
        ''テーブルスペース情報
        Dim strSQL As String = ""
        Dim intListCnt As Integer = 0
        Dim strSelectList As String = ""
        Dim strLstValue() As String = Nothing
        Dim strMsg As String = ""
        Dim strServer As String = ""
        Dim strServerPrev As String = ""
        Dim ora_cmd As New OracleCommand
        Dim ora_dr As OracleDataReader = Nothing
        Dim lngYYYYMMDD As Long = basComm.pIn2Number(Now.ToString("yyyyMMdd"))
        Dim mdb_cmd As New OleDbCommand
        ' Used as REC_NO and never reset between servers, so the numbering continues across all
        ' servers in one run.
        Dim intTableCount As Integer = 0
        Dim dtmLogDate As DateTime = Now()
        ' Bytes per MB (1024 × 1024), used both inside the SQL and for MAXBYTES.
        Dim dblMB_1MB As Double = 1048576

        ''最初にメッセージを表示してポップアップさせる
        Me.PanLog.Visible = True
        Me.PanLog.BringToFront()
        Application.DoEvents()
        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "準備中です...", 3)
        Me.lblMessageStatus.Text = " Get TableSpace Info..."
        Me.lblMessageStatus.Visible = True
        Application.DoEvents()

        Call basCommForm.pAddListBoxItem(
                    "- TableSpace Info -", Me.LstLog,
                    False, False, True, False, False, False, True)

        If Me.mbolAutoRun = True Then
            strMsg = "自動実行で開始:" & dtmLogDate.ToString("yyyy/MM/dd HH:mm:ss")
        Else
            strMsg = "処理開始:" & dtmLogDate.ToString("yyyy/MM/dd HH:mm:ss")
        End If
        Call basCommForm.pAddListBoxItem(
                strMsg, Me.LstLog,
                False, False, True, False, False, False, True)

        ''MDBコネクション成可否
        Dim strRtnMSG As String = ""

        ' Without the Access file, the collection logs the error and returns before contacting any
        ' server.
        pRetVal = MDBConnect(strRtnMSG)
        If pRetVal = basComm.eRetCode.failed Then
            strMsg = "保存先のMDBに接続できませんでした."
            Call basCommForm.pAddListBoxItem(
                    " " & mMSG_ERROR & strMsg, Me.LstLog,
                    False, False, True, False, False, False, True)
            Exit Sub
        End If

        ' Entries without three tab-separated fields are skipped.
        For intListCnt = 0 To Me.LstDb.Items.Count - 1
            strSelectList = Me.LstDb.Items.Item(intListCnt).ToString()
            strLstValue = strSelectList.Split(Chr(9))

            If strLstValue.Length = 3 Then
                mdb_cmd.Connection = Me.mMDBConn

                ' The trimmed server name is the key for both the repeat test and the stored rows.
                strServer = strLstValue(0).Trim()
                ' Each server is collected once, through its first entry in the sorted list.
                If strServer = strServerPrev Then
                    ''none
                Else

                    Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, strServer & "を処理中です...", 3)

                    strMsg = strMsg.Replace(vbCrLf, "")
                    Call basCommForm.pAddListBoxItem(
                            " サーバー : " & strServer, Me.LstLog,
                            False, False, True, False, False, False, True)

                    ' Logs in with the entry's user and decoded password. The dba_ views queried
                    ' below need an account that can read them.
                    pRetVal = basOracleODP.pODPOraConnect(strLstValue(1).Trim(), basComm.pBase64Decord(strLstValue(2), "UTF-8"), strServer, False, Me.mOraConn, strMsg)
                    If pRetVal = basComm.eRetCode.failed Then
                        strMsg = strMsg.Replace(vbCrLf, "")
                        Call basCommForm.pAddListBoxItem(
                                " " & mMSG_ERROR & strMsg, Me.LstLog,
                                False, False, True, False, False, False, True)
                    Else

                        ''先に削除
                        Try
                            ' Deletes today's rows for the server first, so rerunning on the same
                            ' day replaces them. The delete runs only after a successful login.
                            strSQL = "Delete From R_TABLE_SPACE"
                            strSQL = strSQL & " Where ログ日付 =   " & lngYYYYMMDD.ToString()
                            strSQL = strSQL & " And   サーバー =  '" & EscapeSqlText(strServer) & "' "
                            mdb_cmd.CommandText = strSQL
                            mdb_cmd.ExecuteNonQuery()
                        Catch ex As Exception

                        End Try

                        Try
                            ' A new command per server, bound to the connection just opened.
                            ora_cmd = New OracleCommand
                            ora_cmd.Connection = Me.mOraConn

                            ' Joins each datafile with its tablespace status and a per-tablespace
                            ' summary. The summary outer-joins the datafile totals to free
                            ' extents, so a tablespace with no free extents still appears.
                            strSQL = "Select " + vbCrLf
                            strSQL = strSQL + " df.TABLESPACE_NAME" + vbCrLf
                            strSQL = strSQL + ",df.FILE_NAME " + vbCrLf
                            strSQL = strSQL + ",df.STATUS " + vbCrLf
                            strSQL = strSQL + ",df.AUTOEXTENSIBLE " + vbCrLf
                            strSQL = strSQL + ",df.BYTES " + vbCrLf
                            strSQL = strSQL + ",df.USER_BYTES " + vbCrLf
                            strSQL = strSQL + ",df.MAXBYTES " + vbCrLf
                            strSQL = strSQL + ",dt.STATUS ONLINE_STAUS" + vbCrLf
                            strSQL = strSQL + ",sp.TOTAL_M" + vbCrLf
                            strSQL = strSQL + ",sp.USED_M" + vbCrLf
                            strSQL = strSQL + ",sp.FREE_M" + vbCrLf
                            strSQL = strSQL + ",sp.RATE" + vbCrLf
                            strSQL = strSQL + " From dba_data_files df" + vbCrLf
                            strSQL = strSQL + vbTab + "INNER JOIN dba_tablespaces dt" + vbCrLf
                            strSQL = strSQL + "       ON df.tablespace_name =dt.tablespace_name" + vbCrLf
                            strSQL = strSQL + "   LEFT OUTER JOIN( " + vbCrLf
                            strSQL = strSQL + "       SELECT " + vbCrLf
                            ' MB values are worked out inside Oracle. For a tablespace of
                            ' 10737418240 bytes with 2147483648 bytes free, the summary gives
                            ' TOTAL_M 10240, FREE_M 2048, USED_M 8192 and RATE 80.
                            strSQL = strSQL + "           T.TABLESPACE_NAME, TRUNC(T.BYTES/(" & dblMB_1MB & "),0) TOTAL_M" + vbCrLf
                            strSQL = strSQL + "           , ROUND((T.BYTES - SUM(F.BYTES)) / (" & dblMB_1MB & "),0) USED_M" + vbCrLf
                            strSQL = strSQL + "           , ROUND(SUM(F.BYTES) / (" & dblMB_1MB & "),0) FREE_M" + vbCrLf
                            ' RATE is the used share in percent, rounded to two decimals.
                            strSQL = strSQL + "           , ROUND((1-SUM(F.BYTES) / T.BYTES) * 100,2) RATE " + vbCrLf
                            strSQL = strSQL + "       FROM SYS.DBA_FREE_SPACE F" + vbCrLf
                            ' The inner query totals datafile bytes per tablespace before the free
                            ' space is subtracted.
                            strSQL = strSQL + "           , (SELECT TABLESPACE_NAME, SUM(BYTES) BYTES FROM SYS.DBA_DATA_FILES GROUP BY TABLESPACE_NAME) " + vbCrLf
                            ' The (+) marks the Oracle outer join on the free-space side.
                            strSQL = strSQL + "       T WHERE T.TABLESPACE_NAME = F.TABLESPACE_NAME(+) " + vbCrLf
                            strSQL = strSQL + "       GROUP BY T.TABLESPACE_NAME, T.BYTES " + vbCrLf
                            strSQL = strSQL + "   ) sp" + vbCrLf
                            strSQL = strSQL + "       ON df.tablespace_name = sp.tablespace_name" + vbCrLf
                            strSQL = strSQL + "order by df.tablespace_name,df.FILE_NAME" + vbCrLf

                            ora_cmd.CommandText = strSQL
                            ' Each datafile row becomes one R_TABLE_SPACE row, so a tablespace
                            ' with several files gets several rows with the same totals.
                            ora_dr = ora_cmd.ExecuteReader()

                            Do While ora_dr.Read() = True
                                ' Advances the running record number for REC_NO.
                                intTableCount = intTableCount + 1

                                strSQL = " InSert Into R_TABLE_SPACE ( "
                                strSQL = strSQL & "  ログ日付"
                                strSQL = strSQL & " ,サーバー"
                                strSQL = strSQL & " ,REC_NO "
                                strSQL = strSQL & " ,TABLESPACE_NAME"
                                strSQL = strSQL & " ,TOTAL"
                                strSQL = strSQL & " ,USED"
                                strSQL = strSQL & " ,FREE"
                                strSQL = strSQL & " ,RATE"
                                strSQL = strSQL & " ,MAXBYTES"
                                strSQL = strSQL & " ,FILE_NAME"
                                strSQL = strSQL & " ,PATH_NAME"
                                strSQL = strSQL & " ,STAUTS"
                                strSQL = strSQL & " ,AUTOEXTENSIBLE"
                                strSQL = strSQL & " ,ONLINE_STATUS"
                                strSQL = strSQL & " ) Values ("

                                strSQL = strSQL & "   " & lngYYYYMMDD.ToString()
                                strSQL = strSQL & " ,'" & EscapeSqlText(strServer) & "'"
                                ' REC_NO is the running counter, not a per-server index.
                                strSQL = strSQL & " , " & intTableCount.ToString()
                                strSQL = strSQL & " ,'" & EscapeSqlText(basComm.pIn2String(ora_dr("TABLESPACE_NAME"), False, "", False)) & "'"
                                ' TOTAL, USED, FREE and RATE are stored as numbers.
                                ' MDBChkTableSpce reads TOTAL, FREE and RATE from these columns.
                                strSQL = strSQL & " , " & basComm.pIn2Numeric(ora_dr("TOTAL_M"))
                                strSQL = strSQL & " , " & basComm.pIn2Numeric(ora_dr("USED_M"))
                                strSQL = strSQL & " , " & basComm.pIn2Numeric(ora_dr("FREE_M"))
                                strSQL = strSQL & " , " & basComm.pIn2Numeric(ora_dr("RATE"))
                                ' MAXBYTES is converted to whole MB with the "0" format. For
                                ' example, 34359721984 bytes gives 32768.
                                strSQL = strSQL & " , " & (basComm.pIn2Numeric(ora_dr("MAXBYTES")) / dblMB_1MB).ToString("0")
                                ' The file path is lower-cased and split into the file name and
                                ' its folder for the FILE_NAME and PATH_NAME columns.
                                strSQL = strSQL & " ,'" & EscapeSqlText(System.IO.Path.GetFileName(LCase(ora_dr("FILE_NAME").ToString()))) & "'"
                                strSQL = strSQL & " ,'" & EscapeSqlText(System.IO.Path.GetDirectoryName(LCase(ora_dr("FILE_NAME").ToString()))) & "'"
                                ' The datafile status is stored in upper case.
                                strSQL = strSQL & " ,'" & EscapeSqlText(UCase(ora_dr("STATUS").ToString())) & "'"
                                strSQL = strSQL & " ,'" & EscapeSqlText(basComm.pIn2String(ora_dr("AUTOEXTENSIBLE"), False, "", False)) & "'"
                                strSQL = strSQL & " ,'" & EscapeSqlText(basComm.pIn2String(ora_dr("ONLINE_STAUS"), False, "", False)) & "'"
                                strSQL = strSQL & " ) "
                                mdb_cmd.CommandText = strSQL
                                mdb_cmd.ExecuteNonQuery()
                            Loop

                        Catch ex As Exception

                            ' The error is shown only in interactive runs. Rows inserted before
                            ' the error remain.
                            strMsg = "GetTableSpaceToMDB.GetOraArcievLog.でエラーがありました."
                            strMsg = strMsg & vbCrLf & " " & ex.Message
                            strMsg = strMsg & vbCrLf & "のエラーがありました."
                            If Me.mbolAutoRun = False Then
                                Call MessageBox.Show(Me, strMsg, "確認",
                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End Try

                        ' Runs after the Try on both paths, so the command and connection are
                        ' released even after an error.
                        ora_cmd.Dispose()

                        mOraConn.Close()
                        mOraConn.Dispose()
                    End If
                End If
                ' Records the server so that further entries for it are skipped.
                strServerPrev = strServer
            End If
        Next

        Try
            mMDBConn.Close()
            mMDBConn.Dispose()
        Catch ex As Exception

        End Try

        strMsg = "終了時間:" & Now().ToString("yyyy/MM/dd HH:mm:ss")
        Call basCommForm.pAddListBoxItem(
                strMsg, Me.LstLog,
                False, False, True, False, False, False, True)

        Me.lblMessageStatus.Visible = False
        Application.DoEvents()

        ' Clears any selection left in the server list.
        Me.LstDb.SelectedIndex = -1
        Exit Sub

    End Sub


    ''' <summary>
    ''' Writes every LstLog line to a new Shift-JIS file in the log folder, named "log" plus a
    ''' yyyyMMddHHmmss stamp plus ".txt". LogFileDelete parses the date back out of that name.
    ''' </summary>
    Private Sub PutLog()
        Dim strMsg As String = ""
        Dim strLogFilePath As String
        Dim strLine As String
        Dim strPath As String

        strPath = Me.GetFolderLog()

        ' The stamp is accurate to the second, so runs in different seconds write different files.
        strLogFilePath = basFile.pAdd_PathFileNet(strPath, "log" & Now().ToString("yyyyMMddHHmmss") & ".txt")

        Try
            ' The writer overwrites any file with the same name.
            Dim sw As StreamWriter = New StreamWriter(strLogFilePath, False, System.Text.Encoding.GetEncoding("Shift-JIS"))

            For intCnt As Integer = 0 To Me.LstLog.Items.Count - 1
                strLine = Me.LstLog.Items.Item(intCnt).ToString()
                sw.WriteLine(strLine)
            Next
            sw.Close()

        Catch ex As Exception
            ' A write failure is reported only in interactive runs. In auto runs it is dropped.
            strMsg = "PutLogでエラーがありました."
            strMsg = strMsg & vbCrLf & " " & ex.Message
            strMsg = strMsg & vbCrLf & "のエラーがありました."
            ' The message box is skipped when running unattended.
            If mbolAutoRun = False Then
                Call MessageBox.Show(Me, strMsg, "確認",
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try
        Exit Sub
    End Sub

    ''' <summary>
    ''' Deletes .txt files in the log folder whose name starts with a date older than today minus
    ''' intDayNum days. It logs the cutoff and the number of files deleted.
    ''' </summary>
    Private Function LogFileDelete(
            intDayNum As Integer
            ) As basComm.eRetCode
        Dim rtnCode As basComm.eRetCode = basComm.eRetCode.failed
        Dim strLogFolder As String
        Dim astrFile() As String = Nothing
        Dim lngToday As Long
        Dim intFileCnt As Integer = 0
        Dim strFIleDay As String = ""
        Dim lngFileDay As Long = 0
        Dim intDelCnt As Integer = 0

        ''LogFolderフォルダ
        strLogFolder = Me.GetFolderLog()

        ''当日をマイナス

        lngToday = basComm.pIn2Number(DateAdd(DateInterval.Day, intDayNum * -1, Now()).ToString("yyyyMMdd"))

        ' Any error while listing or deleting ends the pruning without a message.
        Try
            ' Only the top level of the log folder is searched.
            astrFile = Directory.GetFiles(strLogFolder, "*.txt", SearchOption.TopDirectoryOnly)

            If astrFile.Length = 0 Then
                ''Nothing
            Else

                ' The cutoff is logged as a yyyyMMdd number before any file is deleted.
                Call basCommForm.pAddListBoxItem(lngToday & ".以前のログファイルを削除", Me.LstLog,
                    True, False, True, False, False, False, True)

                ' Each file name is turned into a date number and compared with the cutoff.
                For intFileCnt = 0 To astrFile.Length - 1
                    strFIleDay = basFile.pGetFilePathName2FileNameNet(astrFile(intFileCnt))
                    ' Removing "log" and "txt" from a name like "log" + 14 digits + ".txt" leaves
                    ' the 14 digits and a dot. The first eight characters are the yyyyMMdd part.
                    strFIleDay = strFIleDay.ToLower.Replace("log", "")
                    strFIleDay = strFIleDay.Replace("txt", "")
                    ' The first eight characters are read as a number so they compare directly
                    ' with the cutoff.
                    lngFileDay = basComm.pIn2Number(Mid(strFIleDay, 1, 8))
                    ' The comparison is strict. With intDayNum 7, a file from exactly seven days
                    ' ago equals the cutoff and is kept, while an older one is deleted.
                    If lngFileDay < lngToday Then
                        Call basFile.pFileDelete(astrFile(intFileCnt), "")
                        intDelCnt = intDelCnt + 1
                    End If
                Next

                ' Logs either that nothing matched or how many files were deleted.
                If intDelCnt = 0 Then
                    Call basCommForm.pAddListBoxItem("  0 件。対象なし", Me.LstLog,
                    True, False, True, False, False, False, True)
                Else
                    Call basCommForm.pAddListBoxItem(" " & intDelCnt.ToString() & " 件。削除しました.", Me.LstLog,
                    True, False, True, False, False, False, True)
                End If

            End If
        Catch ex As Exception

        End Try


        Return rtnCode
    End Function

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL literal. Nothing becomes an
    ''' empty string.
    ''' </summary>
    Private Function EscapeSqlText(
            strValue As String) As String
        ''SQL文字列リテラル用にシングルクォートを二重化する
        If strValue Is Nothing Then Return ""
        ' For example, a'b becomes a''b, which the statement reads back as a'b.
        Return strValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Wraps an Oracle name in double quotes, doubling any inner quote, so the name is used exactly
    ''' as stored. Nothing becomes "" in quotes.
    ''' </summary>
    Private Function QuoteOraName(
            strName As String) As String
        ''Oracleの識別子として二重引用符で囲む
        If strName Is Nothing Then strName = ""
        ' For example, MY"T becomes "MY""T". Quoted names are case-sensitive, so callers pass
        ' names exactly as USER_TABLES returns them.
        Return """" & strName.Replace("""", """""") & """"
    End Function

End Class
