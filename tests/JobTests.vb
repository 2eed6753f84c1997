Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>One test for each job of the program, through the form as the program shows it.</summary>
<Collection("form")>
Public Class JobTests

    ''' <summary>
    ''' Each test starts from the state Reset sets up, because these tests share the program's
    ''' setting, log and mdb files, and the shared collection keeps xUnit from running them in
    ''' parallel.
    ''' </summary>
    Public Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub Start_OpensTheTitledWindowWithTheSavedSettingsAndServerList()
        Directory.CreateDirectory(SettingFolder)
        ' The settings file is written before start so the test can check that opening and closing
        ' the program writes the same values back, with the password still in its encoded form.
        File.WriteAllLines(Path.Combine(SettingFolder, "braviNex_frmUserTablesInfoSQLServer.ini"),
                           {"DATABASE:" & DataSource, "USER:scott", "PASSWORD:dGlnZXI=", "LIMIT_NUM:12", "MAIL_ADDR:dba@example.com"})
        ' The server list file holds one entry per line and must come through a start and close
        ' unchanged.
        File.WriteAllLines(Path.Combine(SettingFolder, "frmUserTablesInfo_ExclusionFolder.lst"), {Entry(DataSource)})

        ' With an empty switch the program opens its window, and CloseByClick must report that the
        ' window was closed.
        Using objProgram As Process = StartProgram("")
            Assert.True(CloseByClick(objProgram))
        End Using

        Dim strSettings() As String = File.ReadAllLines(Path.Combine(SettingFolder, "braviNex_frmUserTablesInfoSQLServer.ini"))
        Assert.Contains("DATABASE:" & DataSource, strSettings)
        Assert.Contains("PASSWORD:dGlnZXI=", strSettings)
        Assert.Contains("LIMIT_NUM:12", strSettings)
        Assert.Contains("MAIL_ADDR:dba@example.com", strSettings)
        Assert.Equal({Entry(DataSource)}, File.ReadAllLines(Path.Combine(SettingFolder, "frmUserTablesInfo_ExclusionFolder.lst")))
    End Sub

    <Fact>
    Public Sub ConnectionTest_AddsTheLoginToTheServerList()
        Using objForm As New ShownForm()
            objForm.Window.TxtDataBase.Text = DataSource
            objForm.Window.TxtUser.Text = "scott"
            objForm.Window.TxtPassword.Text = "tiger"
            ' The question shown after a successful connection is answered Yes, and that answer is
            ' what adds the login to the list.
            objForm.Answer = DialogResult.Yes
            objForm.Window.cmdConnect.PerformClick()

            ' Exactly one dialog appears, the success question, so no error box was shown on the
            ' way.
            Assert.Equal({"接続できました." & vbCrLf & "サーバーリストに追加しますか"}, objForm.Dialogs)
            Assert.Equal({Entry(DataSource)}, objForm.Window.LstDb.Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub DeleteSelected_RemovesTheSelectedEntry()
        Using objForm As New ShownForm(Entry(DataSource), Entry("localhost/orcl"))
            ' Deleting the first of two entries leaves the second in place.
            objForm.Window.LstDb.SelectedIndex = 0
            objForm.Window.objMenuPopUpDel1.PerformClick()

            Assert.Equal({Entry("localhost/orcl")}, objForm.Window.LstDb.Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub CountInfo_SnapshotsTheUserTablesWithTheirRowCountsAfterAnalyze()
        ' emp gets three rows and a table comment; dept gets two rows and no comment.
        NewOracleData("CREATE TABLE emp (id int); INSERT INTO emp SELECT generate_series(1, 3); COMMENT ON TABLE emp IS '社員';" &
                      "CREATE TABLE dept (id int); INSERT INTO dept VALUES (1), (2);")
        Using objForm As New ShownForm(Entry(DataSource))
            ' With Analyze ticked each table is analyzed first, so NUM_ROWS matches the counted
            ' rows and each table gets a T_ANALYZE_TABLE row dated today.
            objForm.Window.ChkAnalyze.Checked = True
            objForm.Window.cmdStart.PerformClick()

            Assert.Contains(" テーブル数 : 2", objForm.Log())
        End Using

        ' Ordered by name, dept comes before emp; a table without a comment is stored with an
        ' empty string, and both counts read back as doubles.
        Dim lstRows = Rows("SELECT 処理年月日, サーバー, スキーマ名, TABLE_NAME, COUNT_ROWS, NUM_ROWS, COMMENTS FROM R_USER_TABLES ORDER BY TABLE_NAME")
        Assert.Equal(2, lstRows.Count)
        Assert.Equal(New Object() {Ymd(0), DataSource, "scott", "dept", 2.0, 2.0, ""}, lstRows(0))
        Assert.Equal(New Object() {Ymd(0), DataSource, "scott", "emp", 3.0, 3.0, "社員"}, lstRows(1))
        Assert.Equal(2, Rows("SELECT * FROM T_ANALYZE_TABLE WHERE 調査日 = '" & Today.ToString("yyyy/MM/dd") & "'").Count)
        ' The run leaves a single M_SYSTEM row naming the server.
        Assert.Equal(DataSource, Rows("SELECT サーバー FROM M_SYSTEM").Single()(0))
    End Sub

    <Fact>
    Public Sub ArchiveLog_StoresTheArchivedMegabytesOfEachDayBeforeToday()
        NewOracleData("")
        ' The second and third values multiply to megabytes: 2048 × 512 = 1,048,576 bytes, which
        ' is 1 MB. Yesterday's two 'A' rows give 1 + 2 = 3 MB, the large 'D' row is left out, the
        ' row two days back gives 1 MB, and today's row is left out because only days before today
        ' are stored.
        Pg("INSERT INTO v$archived_log VALUES" &
           " ('" & DaysAgo(1) & " 09:00', 2048, 512, 'A'), ('" & DaysAgo(1) & " 18:00', 4096, 512, 'A')," &
           " ('" & DaysAgo(1) & " 19:00', 999999, 512, 'D'), ('" & DaysAgo(2) & " 12:00', 2048, 512, 'A')," &
           " ('" & DaysAgo(0) & " 00:01', 2048, 512, 'A')")
        Using objForm As New ShownForm(Entry(DataSource))
            objForm.Window.cmdArchiveLog.PerformClick()
        End Using

        Dim lstRows = Rows("SELECT ログ日付, サーバー, サイズ FROM R_ARCHIVELOG ORDER BY ログ日付")
        ' One row for each day, oldest first.
        Assert.Equal(2, lstRows.Count)
        Assert.Equal(New Object() {Ymd(2), DataSource, 1.0}, lstRows(0))
        Assert.Equal(New Object() {Ymd(1), DataSource, 3.0}, lstRows(1))
    End Sub

    <Fact>
    Public Sub TableSpace_StoresTodaysDataFilesThenChecksTheFreeSpace()
        ' SYSTEM has one 1024 MB file with 100 MB free, so 924 MB are used and 924 / 1024 =
        ' 90.23%. USERS has two 10240 MB files, 20480 MB in all, with 3072 + 2048 = 5120 MB free,
        ' leaving 15360 MB used, or 75%.
        NewOracleData("RESET ROLE;" &
           "INSERT INTO sys.dba_tablespaces VALUES ('USERS', 'ONLINE'), ('SYSTEM', 'ONLINE');" &
           "INSERT INTO sys.dba_data_files VALUES" &
           " ('USERS', '/u01/oradata/ORCL/users01.dbf', 'AVAILABLE', 'YES', 10737418240, 10736369664, 34359721984)," &
           " ('USERS', '/u01/oradata/ORCL/users02.dbf', 'AVAILABLE', 'NO', 10737418240, 10736369664, 0)," &
           " ('SYSTEM', '/u01/oradata/ORCL/system01.dbf', 'AVAILABLE', 'YES', 1073741824, 1072693248, 34359721984);" &
           "INSERT INTO sys.dba_free_space VALUES ('USERS', 3221225472), ('USERS', 2147483648), ('SYSTEM', 104857600);")
        Using objForm As New ShownForm(Entry(DataSource))
            objForm.Window.txtMailAddr.Text = "dba@example.com"
            objForm.Window.cmdTableSpace.PerformClick()

            ' After the collection the free-space check runs: USERS' 5120 MB is 5.000GB and is
            ' logged as having fallen below the limit.
            Assert.Contains(" ERROR: 残り     : 5.000GB を下回りました.", objForm.Log())
        End Using

        ' There is one row for each data file, and each row repeats its tablespace's total, used,
        ' free and rate. MAXBYTES 34359721984 bytes rounds to 32768 MB. The folder is split from
        ' the file name and lower-cased, and REC_NO puts SYSTEM first even though it was inserted
        ' last.
        Dim lstRows = Rows("SELECT ログ日付, REC_NO, TABLESPACE_NAME, TOTAL, USED, FREE, RATE, MAXBYTES, FILE_NAME, PATH_NAME, STAUTS, AUTOEXTENSIBLE, ONLINE_STATUS FROM R_TABLE_SPACE ORDER BY REC_NO")
        Assert.Equal(3, lstRows.Count)
        Assert.Equal(New Object() {Ymd(0), 1L, "SYSTEM", 1024.0, 924.0, 100.0, 90.23, 32768.0, "system01.dbf", "/u01/oradata/orcl", "AVAILABLE", "YES", "ONLINE"}, lstRows(0))
        Assert.Equal(New Object() {Ymd(0), 2L, "USERS", 20480.0, 15360.0, 5120.0, 75.0, 32768.0, "users01.dbf", "/u01/oradata/orcl", "AVAILABLE", "YES", "ONLINE"}, lstRows(1))
        ' The second USERS file is stored even though it does not autoextend and has no maximum.
        Assert.Equal("users02.dbf", lstRows(2)(8))
        ' The warning goes out as a mail to the address typed into txtMailAddr.
        Assert.Equal("※警告※.TableSpace=USERS :" & Now.ToString("yyyy/MM/dd"), Mails().Single().Subject)
        ' The saved log keeps the collection's lines before the check's.
        Assert.Contains("- TableSpace Info -", LogFileLines(LogFiles().Single()))
    End Sub

    <Fact>
    Public Sub ChkSpace_WarnsAndMailsWhenTheLargestTablespaceHasNoMoreFreeThanTheLimit()
        ' The server name is stored upper-cased both in the rows and in the list entry.
        Dim strServer As String = DataSource.ToUpper()
        ' Yesterday's USERS row is the largest of all but is ignored. Of today's rows, USERS at
        ' 20480 MB is larger than SYSTEM, and its 8192 MB free (8.000GB) is under the 10GB limit,
        ' so it warns.
        MdbExecute("INSERT INTO R_TABLE_SPACE (ログ日付, サーバー, REC_NO, TABLESPACE_NAME, TOTAL, FREE, RATE) VALUES" &
                   " (" & Ymd(1) & ", '" & strServer & "', 1, 'USERS', 30720, 7680, 75)," &
                   " (" & Ymd(0) & ", '" & strServer & "', 2, 'SYSTEM', 1024, 100, 90.23)," &
                   " (" & Ymd(0) & ", '" & strServer & "', 3, 'USERS', 20480, 8192, 60)")
        ' A server listed before it with nothing collected is passed over.
        Using objForm As New ShownForm(Entry("localhost/nothing"), Entry(strServer))
            ' Two comma-separated recipients go out in one mail, exactly as typed.
            objForm.Window.txtMailAddr.Text = "dba@example.com, ops@example.com"
            objForm.Window.cmdCheckTableSpace.PerformClick()

            Assert.Equal({" ERROR: " & DataSource & " TableSpce = USERS",
                          " ERROR: リミット : 10.000GB を下回りました.",
                          " ERROR: 残り     : 8.000GB を下回りました.",
                          " ERROR:メール送信しました."}, objForm.Log())

            ' Without a recipient no mail goes out, and the log says so.
            objForm.Window.txtMailAddr.Text = ""
            objForm.Window.cmdCheckTableSpace.PerformClick()
            Assert.StartsWith(" ERROR:メール送信に失敗しました. ", objForm.Log().Last())
        End Using

        ' After both clicks only one mail exists, so the failed send left nothing behind.
        Dim objMail As Mail = Mails().Single()
        Assert.Equal("dba@example.com, ops@example.com", objMail.Recipients)
        Assert.Equal("※警告※.TableSpace=USERS :" & Now.ToString("yyyy/MM/dd"), objMail.Subject)
        ' The body gives free space in GB to three places and the used rate to one decimal.
        Assert.Contains("Free       : 8.000GB 以下になりました.", objMail.Body)
        Assert.Contains("Rate(USED) : 60.0% ", objMail.Body)
    End Sub

    <Fact>
    Public Sub TestMail_SendsATestMailToTheRecipients()
        Using objForm As New ShownForm()
            objForm.Window.txtMailAddr.Text = "dba@example.com"
            ' The test mail needs only a recipient, with no server in the list.
            objForm.Window.cmdTest.PerformClick()
        End Using

        ' The subject is fixed, and the body starts with the same word, a dashed rule, and later a
        ' version line.
        Dim objMail As Mail = Mails().Single()
        Assert.Equal("dba@example.com", objMail.Recipients)
        Assert.Equal("テスト", objMail.Subject)
        Assert.StartsWith("テスト" & vbCrLf & "-----", objMail.Body)
        Assert.Contains("Version          : 1.0.0.0", objMail.Body)
    End Sub

    <Fact>
    Public Sub Stop_EndsARunningCollection()
        ' Forty empty tables give the run enough steps that it can be stopped part way through.
        NewOracleData(String.Concat(Enumerable.Range(1, 40).Select(Function(i) "CREATE TABLE t" & i.ToString("00") & " (id int);")))
        Using objForm As New ShownForm(Entry(DataSource))
            objForm.Window.ChkAnalyze.Checked = True
            ' The test form calls this hook while the run goes on. It clicks Stop only once the
            ' button is shown and enabled and at least two tables have been analyzed.
            objForm.DuringRun = Sub()
                                    If objForm.Window.cmdStop.Visible AndAlso objForm.Window.cmdStop.Enabled AndAlso
                                       Rows("SELECT * FROM T_ANALYZE_TABLE").Count >= 2 Then objForm.Window.cmdStop.PerformClick()
                                End Sub
            objForm.Window.cmdStart.PerformClick()

            Assert.Equal("中止しました.", objForm.Log().Last().Trim())
        End Using
        ' Between 2 and 39 of the 40 tables were analyzed, so the run ended early, and the stopped
        ' run saved no R_USER_TABLES rows.
        Assert.InRange(Rows("SELECT * FROM T_ANALYZE_TABLE").Count, 2, 39)
        Assert.Empty(Rows("SELECT * FROM R_USER_TABLES"))
    End Sub

    <Fact>
    Public Sub AccessAndLogFolder_HandTheMdbAndTheLogFolderToExplorer()
        Using objForm As New ShownForm()
            ' Each click hands one path to Explorer in click order, the mdb file first and then
            ' the log folder.
            objForm.Window.cmdAccess.PerformClick()
            Assert.Equal({MdbFile}, ExplorerPaths(1))
            objForm.Window.cmdOpenLog.PerformClick()
            Assert.Equal({MdbFile, LogFolder}, ExplorerPaths(2))
        End Using
    End Sub

    <Fact>
    Public Sub Close_SavesTheSettingsServerListAndPositionForTheNextStart()
        Using objForm As New ShownForm(Entry(DataSource))
            ' A job is run first so the log panel is showing before it is closed.
            objForm.Window.cmdArchiveLog.PerformClick()
            objForm.Window.cmdCloseLog.PerformClick()
            Assert.False(objForm.Window.PanLog.Visible)

            objForm.Window.TxtDataBase.Text = DataSource
            objForm.Window.ChkAnalyze.Checked = True
            objForm.Window.txtIntervalDay.Text = "14"
            objForm.Window.txtTableSpace.Text = "USERS"
            objForm.Window.Location = New Drawing.Point(120, 90)
            ' The close button disposes the window and saves the typed fields, the server list and
            ' the window position.
            objForm.Window.cmdClose.PerformClick()
            Assert.True(objForm.Window.IsDisposed)
        End Using

        ' A fresh form reads all of them back.
        Using objForm As New ShownForm()
            Assert.Equal(DataSource, objForm.Window.TxtDataBase.Text)
            Assert.True(objForm.Window.ChkAnalyze.Checked)
            Assert.Equal("14", objForm.Window.txtIntervalDay.Text)
            Assert.Equal("USERS", objForm.Window.txtTableSpace.Text)
            Assert.Equal({Entry(DataSource)}, objForm.Window.LstDb.Items.Cast(Of String)())
            Assert.Equal(New Drawing.Point(120, 90), objForm.Window.Location)
        End Using
    End Sub

    <Theory>
    <InlineData("/S:AUTO", "R_USER_TABLES")>
    <InlineData("/s:archive", "R_ARCHIVELOG")>
    <InlineData("/S:TABLESPACE", "R_TABLE_SPACE")>
    Public Sub ScheduledStart_RunsTheCollectionAndExitsByItself(strSwitch As String, strTable As String)
        ' One data set serves all three switches, and each switch must fill only its own table,
        ' with one row.
        NewOracleData("CREATE TABLE emp (id int); RESET ROLE;" &
                      "INSERT INTO v$archived_log VALUES ('" & DaysAgo(1) & " 09:00', 2048, 512, 'A');" &
                      "INSERT INTO sys.dba_tablespaces VALUES ('USERS', 'ONLINE');" &
                      "INSERT INTO sys.dba_data_files VALUES ('USERS', '/u01/users01.dbf', 'AVAILABLE', 'YES', 10737418240, 0, 0);" &
                      "INSERT INTO sys.dba_free_space VALUES ('USERS', 10737418240);")
        Directory.CreateDirectory(SettingFolder)
        ' The server list names the server that the scheduled run connects to.
        File.WriteAllLines(Path.Combine(SettingFolder, "frmUserTablesInfo_ExclusionFolder.lst"), {Entry(DataSource)})

        Using objProgram As Process = StartProgram(strSwitch)
            ' The program must exit on its own within 60 seconds with code 0, without any click.
            Assert.True(objProgram.WaitForExit(60000))
            Assert.Equal(0, objProgram.ExitCode)
        End Using

        Assert.Single(Rows("SELECT * FROM " & strTable))
        ' Each scheduled run saves exactly one log file.
        Assert.Single(LogFiles())
    End Sub

    <Fact>
    Public Sub LogUpkeep_DeletesLogsOlderThanTheRetentionThenSavesThePanel()
        Directory.CreateDirectory(LogFolder)
        ' Log names carry a date and time. With 7 days kept, a log from the last second of the
        ' eighth day back is deleted, while one from the first second of the seventh day back
        ' stays.
        Dim strOld As String = Path.Combine(LogFolder, "log" & Ymd(8) & "235959.txt")
        Dim strKept As String = Path.Combine(LogFolder, "log" & Ymd(7) & "000000.txt")
        File.WriteAllText(strOld, "")
        File.WriteAllText(strKept, "")
        Using objForm As New ShownForm(Entry(DataSource))
            objForm.Window.txtLogDayNum.Text = "7"
            objForm.Window.cmdArchiveLog.PerformClick()
        End Using

        Assert.False(File.Exists(strOld))
        Assert.True(File.Exists(strKept))
        Dim strSaved As String = LogFiles().Last()
        ' The newest log is the one this run saved, not the kept one.
        Assert.NotEqual(strKept, strSaved)
        ' The saved log ends with the cut-off date and the count of deleted files, so the deletion
        ' runs before the panel is written out.
        Assert.Equal({Ymd(7) & ".以前のログファイルを削除", " 1 件。削除しました."}, LogFileLines(strSaved).Skip(LogFileLines(strSaved).Length - 2))
    End Sub

End Class
