<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserTablesInfo
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserTablesInfo))
        Me.TxtPassword = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtDataBase = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtUser = New System.Windows.Forms.TextBox()
        Me.LstDb = New System.Windows.Forms.ListBox()
        Me.objMenuPopUp = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.objMenuPopUpDel1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmdConnect = New System.Windows.Forms.Button()
        Me.objStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.objProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblMessageStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.PanLog = New System.Windows.Forms.Panel()
        Me.cmdCloseLog = New System.Windows.Forms.Button()
        Me.LstLog = New System.Windows.Forms.ListBox()
        Me.cmdOpenLog = New System.Windows.Forms.Button()
        Me.ChkAnalyze = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtIntervalDay = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdAccess = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtLogDayNum = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.objToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.txtTableSpace = New System.Windows.Forms.TextBox()
        Me.txtLimitNum = New System.Windows.Forms.TextBox()
        Me.chkTableSpaceSendMail = New System.Windows.Forms.CheckBox()
        Me.txtMailAddr = New System.Windows.Forms.TextBox()
        Me.cmdTest = New System.Windows.Forms.Button()
        Me.cmdArchiveLog = New System.Windows.Forms.Button()
        Me.cmdTableSpace = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cmdCheckTableSpace = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.objMenuPopUp.SuspendLayout()
        Me.objStatusStrip.SuspendLayout()
        Me.PanLog.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtPassword
        '
        Me.TxtPassword.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtPassword.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.TxtPassword.Location = New System.Drawing.Point(68, 57)
        Me.TxtPassword.Name = "TxtPassword"
        Me.TxtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPassword.Size = New System.Drawing.Size(192, 20)
        Me.TxtPassword.TabIndex = 11
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Green
        Me.Label3.Location = New System.Drawing.Point(14, 61)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 12)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "パスワード"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Green
        Me.Label2.Location = New System.Drawing.Point(21, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 12)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "ユーザー"
        '
        'TxtDataBase
        '
        Me.TxtDataBase.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtDataBase.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.TxtDataBase.Location = New System.Drawing.Point(68, 12)
        Me.TxtDataBase.Name = "TxtDataBase"
        Me.TxtDataBase.Size = New System.Drawing.Size(192, 20)
        Me.TxtDataBase.TabIndex = 7
        Me.objToolTip.SetToolTip(Me.TxtDataBase, "xxx.xxx.xxx.xxx:<PORT>/<DBName>")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Green
        Me.Label1.Location = New System.Drawing.Point(25, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 12)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "接続先"
        '
        'TxtUser
        '
        Me.TxtUser.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtUser.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.TxtUser.Location = New System.Drawing.Point(68, 34)
        Me.TxtUser.Name = "TxtUser"
        Me.TxtUser.Size = New System.Drawing.Size(192, 20)
        Me.TxtUser.TabIndex = 9
        '
        'LstDb
        '
        Me.LstDb.ContextMenuStrip = Me.objMenuPopUp
        Me.LstDb.FormattingEnabled = True
        Me.LstDb.ItemHeight = 12
        Me.LstDb.Location = New System.Drawing.Point(68, 128)
        Me.LstDb.Name = "LstDb"
        Me.LstDb.Size = New System.Drawing.Size(422, 52)
        Me.LstDb.TabIndex = 12
        Me.LstDb.TabStop = False
        '
        'objMenuPopUp
        '
        Me.objMenuPopUp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.objMenuPopUpDel1})
        Me.objMenuPopUp.Name = "objMenuPopUp"
        Me.objMenuPopUp.Size = New System.Drawing.Size(123, 26)
        '
        'objMenuPopUpDel1
        '
        Me.objMenuPopUpDel1.Name = "objMenuPopUpDel1"
        Me.objMenuPopUpDel1.Size = New System.Drawing.Size(122, 22)
        Me.objMenuPopUpDel1.Text = "選択削除"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(14, 109)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 12)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "サーバーリスト"
        '
        'cmdConnect
        '
        Me.cmdConnect.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdConnect.Location = New System.Drawing.Point(266, 6)
        Me.cmdConnect.Name = "cmdConnect"
        Me.cmdConnect.Size = New System.Drawing.Size(75, 29)
        Me.cmdConnect.TabIndex = 14
        Me.cmdConnect.TabStop = False
        Me.cmdConnect.Text = "接続テスト"
        Me.cmdConnect.UseVisualStyleBackColor = False
        '
        'objStatusStrip
        '
        Me.objStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.objProgressBar, Me.lblMessageStatus})
        Me.objStatusStrip.Location = New System.Drawing.Point(0, 301)
        Me.objStatusStrip.Name = "objStatusStrip"
        Me.objStatusStrip.Size = New System.Drawing.Size(1042, 22)
        Me.objStatusStrip.TabIndex = 15
        Me.objStatusStrip.Text = "StatusStrip1"
        '
        'objProgressBar
        '
        Me.objProgressBar.Name = "objProgressBar"
        Me.objProgressBar.Size = New System.Drawing.Size(100, 16)
        '
        'lblMessageStatus
        '
        Me.lblMessageStatus.BackColor = System.Drawing.Color.Navy
        Me.lblMessageStatus.ForeColor = System.Drawing.Color.White
        Me.lblMessageStatus.Name = "lblMessageStatus"
        Me.lblMessageStatus.Size = New System.Drawing.Size(12, 17)
        Me.lblMessageStatus.Text = "-"
        '
        'lblMessage
        '
        Me.lblMessage.BackColor = System.Drawing.Color.Yellow
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMessage.Location = New System.Drawing.Point(150, 161)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(265, 27)
        Me.lblMessage.TabIndex = 16
        Me.lblMessage.Text = "-"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdStart
        '
        Me.cmdStart.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdStart.Location = New System.Drawing.Point(68, 80)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(87, 23)
        Me.cmdStart.TabIndex = 17
        Me.cmdStart.TabStop = False
        Me.cmdStart.Text = "件数情報"
        Me.cmdStart.UseVisualStyleBackColor = False
        '
        'PanLog
        '
        Me.PanLog.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.PanLog.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanLog.Controls.Add(Me.cmdCloseLog)
        Me.PanLog.Controls.Add(Me.LstLog)
        Me.PanLog.Location = New System.Drawing.Point(532, 81)
        Me.PanLog.Name = "PanLog"
        Me.PanLog.Size = New System.Drawing.Size(474, 164)
        Me.PanLog.TabIndex = 19
        '
        'cmdCloseLog
        '
        Me.cmdCloseLog.BackColor = System.Drawing.Color.Silver
        Me.cmdCloseLog.Location = New System.Drawing.Point(418, 0)
        Me.cmdCloseLog.Name = "cmdCloseLog"
        Me.cmdCloseLog.Size = New System.Drawing.Size(49, 23)
        Me.cmdCloseLog.TabIndex = 1
        Me.cmdCloseLog.TabStop = False
        Me.cmdCloseLog.Text = "閉じる"
        Me.cmdCloseLog.UseVisualStyleBackColor = False
        '
        'LstLog
        '
        Me.LstLog.FormattingEnabled = True
        Me.LstLog.ItemHeight = 12
        Me.LstLog.Location = New System.Drawing.Point(4, 26)
        Me.LstLog.Name = "LstLog"
        Me.LstLog.Size = New System.Drawing.Size(463, 124)
        Me.LstLog.TabIndex = 0
        '
        'cmdOpenLog
        '
        Me.cmdOpenLog.Location = New System.Drawing.Point(347, 6)
        Me.cmdOpenLog.Name = "cmdOpenLog"
        Me.cmdOpenLog.Size = New System.Drawing.Size(75, 29)
        Me.cmdOpenLog.TabIndex = 20
        Me.cmdOpenLog.TabStop = False
        Me.cmdOpenLog.Text = "ログフォルダ"
        Me.cmdOpenLog.UseVisualStyleBackColor = True
        '
        'ChkAnalyze
        '
        Me.ChkAnalyze.AutoSize = True
        Me.ChkAnalyze.Location = New System.Drawing.Point(90, 186)
        Me.ChkAnalyze.Name = "ChkAnalyze"
        Me.ChkAnalyze.Size = New System.Drawing.Size(383, 16)
        Me.ChkAnalyze.TabIndex = 21
        Me.ChkAnalyze.TabStop = False
        Me.ChkAnalyze.Text = "統計情報の取得(ANALYZE TABLE <TABLE> COMPUTE STATISTICS)"
        Me.ChkAnalyze.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(31, 208)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(53, 12)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "調査間隔"
        '
        'txtIntervalDay
        '
        Me.txtIntervalDay.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtIntervalDay.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtIntervalDay.Location = New System.Drawing.Point(87, 204)
        Me.txtIntervalDay.MaxLength = 2
        Me.txtIntervalDay.Name = "txtIntervalDay"
        Me.txtIntervalDay.Size = New System.Drawing.Size(41, 20)
        Me.txtIntervalDay.TabIndex = 23
        Me.txtIntervalDay.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.objToolTip.SetToolTip(Me.txtIntervalDay, "1 ～ 99日の範囲")
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(130, 208)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(17, 12)
        Me.Label6.TabIndex = 24
        Me.Label6.Text = "日"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.Green
        Me.Label7.Location = New System.Drawing.Point(153, 208)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(224, 12)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "※　統計情報を取得するときの最低間隔日数"
        '
        'cmdStop
        '
        Me.cmdStop.BackColor = System.Drawing.Color.Red
        Me.cmdStop.ForeColor = System.Drawing.Color.White
        Me.cmdStop.Location = New System.Drawing.Point(266, 37)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(75, 34)
        Me.cmdStop.TabIndex = 26
        Me.cmdStop.TabStop = False
        Me.cmdStop.Text = "処理中止"
        Me.cmdStop.UseVisualStyleBackColor = False
        '
        'cmdAccess
        '
        Me.cmdAccess.Image = My.Resources.Resources.MSACCESS_0
        Me.cmdAccess.Location = New System.Drawing.Point(347, 52)
        Me.cmdAccess.Name = "cmdAccess"
        Me.cmdAccess.Size = New System.Drawing.Size(62, 51)
        Me.cmdAccess.TabIndex = 27
        Me.cmdAccess.TabStop = False
        Me.objToolTip.SetToolTip(Me.cmdAccess, "保存先のAccessを開く")
        Me.cmdAccess.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.Color.Black
        Me.Label8.Location = New System.Drawing.Point(130, 232)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(17, 12)
        Me.Label8.TabIndex = 30
        Me.Label8.Text = "日"
        '
        'txtLogDayNum
        '
        Me.txtLogDayNum.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtLogDayNum.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtLogDayNum.Location = New System.Drawing.Point(87, 228)
        Me.txtLogDayNum.MaxLength = 3
        Me.txtLogDayNum.Name = "txtLogDayNum"
        Me.txtLogDayNum.Size = New System.Drawing.Size(41, 20)
        Me.txtLogDayNum.TabIndex = 29
        Me.txtLogDayNum.TabStop = False
        Me.txtLogDayNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.objToolTip.SetToolTip(Me.txtLogDayNum, "0 ～ 999 日の範囲")
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Location = New System.Drawing.Point(14, 232)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(71, 12)
        Me.Label9.TabIndex = 28
        Me.Label9.Text = "ログ保持期間"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.Color.Green
        Me.Label10.Location = New System.Drawing.Point(153, 232)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(89, 12)
        Me.Label10.TabIndex = 31
        Me.Label10.Text = "※　0日で無期限"
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdClose.Location = New System.Drawing.Point(428, 6)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(62, 29)
        Me.cmdClose.TabIndex = 34
        Me.cmdClose.TabStop = False
        Me.cmdClose.Text = "閉じる"
        Me.objToolTip.SetToolTip(Me.cmdClose, "終わる")
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'txtTableSpace
        '
        Me.txtTableSpace.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtTableSpace.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtTableSpace.Location = New System.Drawing.Point(87, 251)
        Me.txtTableSpace.MaxLength = 30
        Me.txtTableSpace.Name = "txtTableSpace"
        Me.txtTableSpace.Size = New System.Drawing.Size(113, 20)
        Me.txtTableSpace.TabIndex = 36
        Me.txtTableSpace.TabStop = False
        Me.objToolTip.SetToolTip(Me.txtTableSpace, "0 ～ 999 日の範囲")
        '
        'txtLimitNum
        '
        Me.txtLimitNum.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtLimitNum.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtLimitNum.Location = New System.Drawing.Point(262, 251)
        Me.txtLimitNum.MaxLength = 2
        Me.txtLimitNum.Name = "txtLimitNum"
        Me.txtLimitNum.Size = New System.Drawing.Size(51, 20)
        Me.txtLimitNum.TabIndex = 38
        Me.txtLimitNum.TabStop = False
        Me.txtLimitNum.Text = "10"
        Me.txtLimitNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.objToolTip.SetToolTip(Me.txtLimitNum, "5 ～ 15 GBの範囲")
        '
        'chkTableSpaceSendMail
        '
        Me.chkTableSpaceSendMail.AutoSize = True
        Me.chkTableSpaceSendMail.Location = New System.Drawing.Point(328, 246)
        Me.chkTableSpaceSendMail.Name = "chkTableSpaceSendMail"
        Me.chkTableSpaceSendMail.Size = New System.Drawing.Size(135, 28)
        Me.chkTableSpaceSendMail.TabIndex = 39
        Me.chkTableSpaceSendMail.TabStop = False
        Me.chkTableSpaceSendMail.Text = "TableSpaceチェック時に" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "メール送信する"
        Me.objToolTip.SetToolTip(Me.chkTableSpaceSendMail, "閾値の超過にかかわらず、チェック時に送信します")
        Me.chkTableSpaceSendMail.UseVisualStyleBackColor = True
        '
        'txtMailAddr
        '
        Me.txtMailAddr.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtMailAddr.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtMailAddr.Location = New System.Drawing.Point(87, 275)
        Me.txtMailAddr.MaxLength = 100
        Me.txtMailAddr.Name = "txtMailAddr"
        Me.txtMailAddr.Size = New System.Drawing.Size(290, 20)
        Me.txtMailAddr.TabIndex = 42
        Me.txtMailAddr.TabStop = False
        Me.objToolTip.SetToolTip(Me.txtMailAddr, "0 ～ 999 日の範囲")
        '
        'cmdTest
        '
        Me.cmdTest.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdTest.Location = New System.Drawing.Point(6, 273)
        Me.cmdTest.Name = "cmdTest"
        Me.cmdTest.Size = New System.Drawing.Size(31, 23)
        Me.cmdTest.TabIndex = 44
        Me.cmdTest.TabStop = False
        Me.cmdTest.Text = "-"
        Me.objToolTip.SetToolTip(Me.cmdTest, "メールの送信テスト")
        Me.cmdTest.UseVisualStyleBackColor = False
        '
        'cmdArchiveLog
        '
        Me.cmdArchiveLog.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdArchiveLog.Location = New System.Drawing.Point(161, 80)
        Me.cmdArchiveLog.Name = "cmdArchiveLog"
        Me.cmdArchiveLog.Size = New System.Drawing.Size(87, 23)
        Me.cmdArchiveLog.TabIndex = 32
        Me.cmdArchiveLog.TabStop = False
        Me.cmdArchiveLog.Text = "ArchiveLog"
        Me.cmdArchiveLog.UseVisualStyleBackColor = False
        '
        'cmdTableSpace
        '
        Me.cmdTableSpace.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdTableSpace.Location = New System.Drawing.Point(254, 80)
        Me.cmdTableSpace.Name = "cmdTableSpace"
        Me.cmdTableSpace.Size = New System.Drawing.Size(87, 23)
        Me.cmdTableSpace.TabIndex = 33
        Me.cmdTableSpace.TabStop = False
        Me.cmdTableSpace.Text = "TableSpace"
        Me.cmdTableSpace.UseVisualStyleBackColor = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.Black
        Me.Label11.Location = New System.Drawing.Point(20, 255)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(64, 12)
        Me.Label11.TabIndex = 35
        Me.Label11.Text = "TableSpace"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.Color.Black
        Me.Label12.Location = New System.Drawing.Point(227, 255)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(29, 12)
        Me.Label12.TabIndex = 37
        Me.Label12.Text = "閾値"
        '
        'cmdCheckTableSpace
        '
        Me.cmdCheckTableSpace.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdCheckTableSpace.Location = New System.Drawing.Point(254, 104)
        Me.cmdCheckTableSpace.Name = "cmdCheckTableSpace"
        Me.cmdCheckTableSpace.Size = New System.Drawing.Size(87, 23)
        Me.cmdCheckTableSpace.TabIndex = 40
        Me.cmdCheckTableSpace.TabStop = False
        Me.cmdCheckTableSpace.Text = "ChkSpace"
        Me.cmdCheckTableSpace.UseVisualStyleBackColor = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.Color.Black
        Me.Label13.Location = New System.Drawing.Point(43, 279)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(41, 12)
        Me.Label13.TabIndex = 41
        Me.Label13.Text = "通知先"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.ForeColor = System.Drawing.Color.Green
        Me.Label14.Location = New System.Drawing.Point(383, 279)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(90, 12)
        Me.Label14.TabIndex = 43
        Me.Label14.Text = "※　, カンマ区切り"
        '
        'frmUserTablesInfo
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1042, 323)
        Me.Controls.Add(Me.cmdTest)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.txtMailAddr)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.cmdCheckTableSpace)
        Me.Controls.Add(Me.chkTableSpaceSendMail)
        Me.Controls.Add(Me.txtLimitNum)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txtTableSpace)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdTableSpace)
        Me.Controls.Add(Me.cmdArchiveLog)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtLogDayNum)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.cmdAccess)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtIntervalDay)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmdOpenLog)
        Me.Controls.Add(Me.PanLog)
        Me.Controls.Add(Me.cmdStart)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.objStatusStrip)
        Me.Controls.Add(Me.cmdConnect)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.LstDb)
        Me.Controls.Add(Me.TxtPassword)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtDataBase)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtUser)
        Me.Controls.Add(Me.ChkAnalyze)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmUserTablesInfo"
        Me.Text = "braviNex"
        Me.objMenuPopUp.ResumeLayout(False)
        Me.objStatusStrip.ResumeLayout(False)
        Me.objStatusStrip.PerformLayout()
        Me.PanLog.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtDataBase As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtUser As System.Windows.Forms.TextBox
    Friend WithEvents LstDb As System.Windows.Forms.ListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmdConnect As System.Windows.Forms.Button
    Friend WithEvents objStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents objMenuPopUp As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents objMenuPopUpDel1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanLog As System.Windows.Forms.Panel
    Friend WithEvents LstLog As System.Windows.Forms.ListBox
    Friend WithEvents cmdCloseLog As System.Windows.Forms.Button
    Friend WithEvents cmdOpenLog As System.Windows.Forms.Button
    Friend WithEvents ChkAnalyze As System.Windows.Forms.CheckBox
    Friend WithEvents objProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lblMessageStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtIntervalDay As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents cmdAccess As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtLogDayNum As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents objToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents cmdArchiveLog As System.Windows.Forms.Button
    Friend WithEvents cmdTableSpace As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents txtTableSpace As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtLimitNum As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents chkTableSpaceSendMail As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCheckTableSpace As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtMailAddr As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents cmdTest As System.Windows.Forms.Button
End Class
