Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>The rules and error paths that the jobs rest on, through the form as the program shows it.</summary>
<Collection("form")>
Public Class RuleTests

    ''' <summary>
    ''' Same reset as the job tests, since both classes share the form collection and its files.
    ''' </summary>
    Public Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub Start_WithoutTheOracleDllBesideTheProgramSaysSoAndExits()
        ' The dll is moved aside rather than deleted, so Finally can restore it for the other
        ' tests.
        Dim strDll As String = Path.Combine(AppFolder, "Oracle.ManagedDataAccess.dll")
        File.Move(strDll, strDll & ".away")
        Try
            Using objForm As New ShownForm()
                ' One message is shown and the window is disposed before any job can run.
                Assert.Equal({"Oracle.ManagedDataAccess.dllが存在しません." & vbCrLf & "アプリフォルダに必要です."}, objForm.Dialogs)
                Assert.True(objForm.Window.IsDisposed)
            End Using
        Finally
            File.Move(strDll & ".away", strDll)
        End Try
    End Sub

    <Fact>
    Public Sub ScheduledStart_AnUnknownSwitchOpensTheWindowAndRunsNothing()
        ' An unrecognised switch is treated like no switch: the window opens and waits for a
        ' click.
        Using objProgram As Process = StartProgram("/S:OTHER")
            Assert.True(CloseByClick(objProgram))
        End Using

        ' No log file means no job ran.
        Assert.Empty(LogFiles())
    End Sub

    <Fact>
    Public Sub ConnectionTest_AWrongPasswordShowsTheOracleErrorAndAddsNothing()
        Using objForm As New ShownForm()
            objForm.Window.TxtDataBase.Text = DataSource
            objForm.Window.TxtUser.Text = "scott"
            objForm.Window.TxtPassword.Text = "wrong"
            objForm.Window.cmdConnect.PerformClick()

            Assert.StartsWith("接続に失敗しました.", objForm.Dialogs.Single())
            ' The server's own error text is shown inside the failure message.
            Assert.Contains("password authentication failed for user ""scott""", objForm.Dialogs.Single())
            ' Without a successful connection nothing is added.
            Assert.Empty(objForm.Window.LstDb.Items)
        End Using
    End Sub

    <Fact>
    Public Sub Collections_AWrongPasswordIsLoggedAndTheRunGoesOnToTheNextServer()
        NewOracleData("CREATE TABLE emp (id int);")
        ' The first entry has a wrong password; the run logs that failure and still collects from
        ' the second entry.
        Using objForm As New ShownForm(Entry("localhost/orcl", "scott", "wrong"), Entry(DataSource))
            objForm.Window.cmdStart.PerformClick()

            Assert.Contains(objForm.Log(), Function(l) l.StartsWith(" ERROR:接続に失敗しました.") AndAlso l.Contains("password authentication failed"))
        End Using
        ' Only the reachable server's emp is stored, and since the table is empty its counted rows
        ' are 0.
        Assert.Equal(New Object() {DataSource, "emp", 0.0}, Rows("SELECT サーバー, TABLE_NAME, COUNT_ROWS FROM R_USER_TABLES").Single())
    End Sub

    <Fact>
    Public Sub Collections_WithoutTheMdbNothingIsCollectedAndTheLogSaysSo()
        NewOracleData("CREATE TABLE emp (id int);")
        ' Deleting the mdb shows the program logs the failure instead of making a new file, which
        ' stays absent.
        File.Delete(MdbFile)
        Using objForm As New ShownForm(Entry(DataSource))
            objForm.Window.cmdStart.PerformClick()

            Assert.Contains(" ERROR:保存先のMDBに接続できませんでした.", objForm.Log())
        End Using
        Assert.False(File.Exists(MdbFile))
    End Sub

    <Fact>
    Public Sub CountInfo_AnalyzesOnlyTablesAnalyzedMoreThanTheIntervalAgo()
        NewOracleData("CREATE TABLE due (id int); INSERT INTO due VALUES (1);" &
                      "CREATE TABLE recent (id int); INSERT INTO recent VALUES (1);")
        ' due was analyzed 15 days ago and recent 14, so with an interval of 14 only due, being
        ' older than the interval, is analyzed again.
        Dim strRecent As String = Today.AddDays(-14).ToString("yyyy/MM/dd")
        MdbExecute("INSERT INTO T_ANALYZE_TABLE (サーバー, スキーマ名, TABLE_NAME, 調査日) VALUES" &
                   " ('" & DataSource & "', 'scott', 'due', '" & Today.AddDays(-15).ToString("yyyy/MM/dd") & "')," &
                   " ('" & DataSource & "', 'scott', 'recent', '" & strRecent & "')")
        Using objForm As New ShownForm(Entry(DataSource))
            objForm.Window.ChkAnalyze.Checked = True
            objForm.Window.txtIntervalDay.Text = "14"
            objForm.Window.cmdStart.PerformClick()

            ' A skipped table is logged with the days since its last analysis.
            Assert.Contains(" 調査不要.recent : 14 日経過", objForm.Log())
        End Using
        ' due's date moves to today while recent keeps its old date.
        Assert.Equal({New Object() {"due", Today.ToString("yyyy/MM/dd")}, New Object() {"recent", strRecent}},
                     Rows("SELECT TABLE_NAME, 調査日 FROM T_ANALYZE_TABLE ORDER BY TABLE_NAME"))
        ' recent was not analyzed this time, so its NUM_ROWS reads 0 even though it holds a row.
        Assert.Equal({New Object() {"due", 1.0}, New Object() {"recent", 0.0}},
                     Rows("SELECT TABLE_NAME, NUM_ROWS FROM R_USER_TABLES ORDER BY TABLE_NAME"))
    End Sub

    <Fact>
    Public Sub Collections_EachButtonRunsItsOwnCollectionAndARerunReplacesTheDaysRows()
        ' USERS has 20480 MB with 15360 MB free, far above the limit, so neither tablespace run
        ' sends a mail.
        NewOracleData("CREATE TABLE emp (id int); CREATE TABLE dept (id int); RESET ROLE;" &
                      "INSERT INTO v$archived_log VALUES ('" & DaysAgo(1) & " 09:00', 2048, 512, 'A');" &
                      "INSERT INTO sys.dba_tablespaces VALUES ('USERS', 'ONLINE');" &
                      "INSERT INTO sys.dba_data_files VALUES ('USERS', '/u01/users01.dbf', 'AVAILABLE', 'YES', 21474836480, 0, 0);" &
                      "INSERT INTO sys.dba_free_space VALUES ('USERS', 16106127360);")
        Using objForm As New ShownForm(Entry(DataSource))
            objForm.Window.cmdStart.PerformClick()
            objForm.Window.cmdArchiveLog.PerformClick()
            ' After one count run and one archive run, the panel shows the count header once.
            Assert.Single(objForm.Log().Where(Function(l) l = "- User Table Info -"))

            ' Every job is run again on the same day.
            objForm.Window.cmdStart.PerformClick()
            objForm.Window.cmdArchiveLog.PerformClick()
            objForm.Window.cmdTableSpace.PerformClick()
            objForm.Window.cmdTableSpace.PerformClick()
        End Using

        ' Two tables give two rows after two runs, so a rerun replaces the day's rows instead of
        ' adding to them, and the same holds for the other tables.
        Assert.Equal(2, Rows("SELECT * FROM R_USER_TABLES").Count)
        Assert.Single(Rows("SELECT * FROM M_SYSTEM"))
        Assert.Single(Rows("SELECT * FROM R_ARCHIVELOG"))
        Assert.Single(Rows("SELECT * FROM R_TABLE_SPACE"))
        Assert.Empty(Mails())
    End Sub

    <Fact>
    Public Sub ChkSpace_FreeEqualToTheLimitWarnsAboveItOnlyTheNoticeMailWhenTicked()
        ' localhost/orcl has 10240 MB free, exactly the 10GB limit, and is warned; the other row,
        ' at 10241 MB, is one over the limit.
        MdbExecute("INSERT INTO R_TABLE_SPACE (ログ日付, サーバー, REC_NO, TABLESPACE_NAME, TOTAL, FREE, RATE) VALUES" &
                   " (" & Ymd(0) & ", 'localhost/orcl', 1, 'USERS', 20480, 10240, 50)," &
                   " (" & Ymd(0) & ", 'localhost:5432/orcl', 1, 'USERS', 20480, 10241, 50)")
        Using objForm As New ShownForm(Entry("localhost/orcl"), Entry(DataSource))
            objForm.Window.txtMailAddr.Text = "dba@example.com"
            ' With this box ticked, a server above the limit still gets a notice mail.
            objForm.Window.chkTableSpaceSendMail.Checked = True
            objForm.Window.cmdCheckTableSpace.PerformClick()

            Assert.Equal(" ERROR: localhost/orcl TableSpce = USERS", objForm.Log().First())
            Assert.DoesNotContain(objForm.Log(), Function(l) l.Contains(DataSource))

            objForm.Window.chkTableSpaceSendMail.Checked = False
            objForm.Window.cmdCheckTableSpace.PerformClick()
        End Using

        ' Mails follow the list order: a warning for the first server and a notice for the second,
        ' then, once the box is unticked, only the warning again.
        Assert.Equal({"※警告※.TableSpace=USERS", "[通知].TableSpace=USERS", "※警告※.TableSpace=USERS"},
                     Mails().Select(Function(m) m.Subject.Split(" "c)(0)))
        Assert.Contains("SERVER     : " & DataSource, Mails()(1).Body)
    End Sub

    <Fact>
    Public Sub ChkSpace_ATablespaceNamedInTableSpaceIsCheckedInsteadOfTheLargest()
        ' USERS, the largest, has only 512 MB free and would warn; SYSTEM, named in txtTableSpace,
        ' has 2048 MB against a 1GB limit.
        MdbExecute("INSERT INTO R_TABLE_SPACE (ログ日付, サーバー, REC_NO, TABLESPACE_NAME, TOTAL, FREE, RATE) VALUES" &
                   " (" & Ymd(0) & ", '" & DataSource & "', 1, 'USERS', 20480, 512, 97.5)," &
                   " (" & Ymd(0) & ", '" & DataSource & "', 2, 'SYSTEM', 4096, 2048, 50)")
        Using objForm As New ShownForm(Entry(DataSource))
            objForm.Window.txtTableSpace.Text = "SYSTEM"
            objForm.Window.txtLimitNum.Text = "1"
            objForm.Window.txtMailAddr.Text = "dba@example.com"
            objForm.Window.chkTableSpaceSendMail.Checked = True
            objForm.Window.cmdCheckTableSpace.PerformClick()

            ' No warning line is logged, so USERS was not checked.
            Assert.Empty(objForm.Log())
        End Using

        Assert.StartsWith("[通知].TableSpace=SYSTEM ", Mails().Single().Subject)
    End Sub

    <Fact>
    Public Sub LogUpkeep_ZeroDaysKeepsEveryLog()
        Directory.CreateDirectory(LogFolder)
        ' An old log checks that 0 turns deletion off rather than deleting everything.
        Dim strOld As String = Path.Combine(LogFolder, "log20200101000000.txt")
        File.WriteAllText(strOld, "")
        Using objForm As New ShownForm()
            objForm.Window.txtLogDayNum.Text = "0"
            objForm.Window.cmdArchiveLog.PerformClick()
        End Using

        Assert.True(File.Exists(strOld))
        ' The old log and the one this run saved.
        Assert.Equal(2, LogFiles().Length)
    End Sub

End Class
