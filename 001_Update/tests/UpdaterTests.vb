Imports System.Xml.Linq
Imports UpdateForm = Update.Frm_Main

''' <summary>Update.exe's jobs through Frm_Main, against the update stand-in (stubs/StandIns) on port 8701.</summary>
Public Class UpdaterTests
    ''' <summary>
    ''' Update.exe installs into the folder of the test binaries, not the current folder. Folder
    ''' therefore clears Update, Backup, data and Main.txt here before each case.
    ''' </summary>
    Private Shared ReadOnly psApp As String = Path.GetFullPath(AppContext.BaseDirectory)

    ''' <summary>A folder like the one Update.exe runs in, made current: Config.cfg, the old update config, main.cmd.</summary>
    Private Shared Function Folder(ByVal sVersion As String, Optional ByVal bConfig As Boolean = True, Optional ByVal bInstalled As Boolean = True) As String
        Dim sDir As String = Ui.NewFolder()
        If bConfig Then
            ' Declares the main program main.cmd with the arguments "--from-update 1"; the tests
            ' later read these arguments back from MultiApp.log.
            File.WriteAllText(Path.Combine(sDir, "Config.cfg"), "<Config><Update><UIModel>Details</UIModel><OldUpdateConfigFile>Update.cfg</OldUpdateConfigFile>" &
                "<NewUpdateConfigFile>http://127.0.0.1:8701/Update.xml</NewUpdateConfigFile>" &
                "<MainProgram Arguments=""--from-update 1"">main.cmd</MainProgram><Version>" & sVersion & "</Version></Update></Config>")
        End If
        If bInstalled Then
            ' Both files are listed at sVersion. Against the served 1.0.1, a folder at 1.0.0 shows
            ' each file as old 1.0.0 and new 1.0.1.
            File.WriteAllText(Path.Combine(sDir, "Update.cfg"), "<Config><Update><Version>" & sVersion & "</Version><Files>" &
                "<File Url=""Main.txt"" Ver=""" & sVersion & """ /><File Url=""Extra.txt"" Ver=""" & sVersion & """ /></Files></Update></Config>")
        End If
        ' The copied script writes the arguments it was started with to MultiApp.log in its
        ' folder, which is how the tests see whether the main program was started.
        File.Copy(Path.Combine(Ui.Repo, "stubs", "MultiApp", "MultiApp.cmd"), Path.Combine(sDir, "main.cmd"))
        ' The form finds Config.cfg and Update.cfg through the current folder, so each new folder
        ' is made current before Open.
        Environment.CurrentDirectory = sDir
        ' psApp is shared by every test, so output left by an earlier case would otherwise pass or
        ' fail the next one.
        For Each s As String In {"Update", "Backup", "data"}
            If Directory.Exists(Path.Combine(psApp, s)) Then Directory.Delete(Path.Combine(psApp, s), True)
        Next
        File.Delete(Path.Combine(psApp, "Main.txt"))
        Return sDir
    End Function

    Private Shared Function Open() As UpdateForm
        Dim f As New UpdateForm()
        f.Show()
        ' Rows and the status label are asserted as soon as this returns, so the check made on
        ' showing must finish within Show and this one DoEvents pass.
        Application.DoEvents()
        Return f
    End Function

    Private Shared Function Served(ByVal sName As String) As String
        ' Reads the content the update server hands out for sName, for comparison with what was
        ' installed.
        Return File.ReadAllText(Path.Combine(Ui.Repo, "stubs", "update", "files", sName))
    End Function

    Private Shared Function Rows(ByVal f As Form) As String()
        ' Each row becomes name|installed version|offered version, for example
        ' "Main.txt|1.0.0|1.0.1".
        Return Ui.Find(Of ListView)(f, "lvUpdateList").Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "|" & i.SubItems(1).Text & "|" & i.SubItems(2).Text).ToArray()
    End Function

    <Fact>
    Public Sub U1_ListsTheFilesOfAHigherVersion_SaysWhenNoneIsNeeded_StopsWithoutConfig()
        Ui.Run(Sub(u)
                   Folder("1.0.0")
                   Using f As UpdateForm = Open()
                       Assert.Equal({"Main.txt|1.0.0|1.0.1", "Extra.txt|1.0.0|1.0.1"}, Rows(f))
                       Assert.True(Ui.Find(Of Button)(f, "btnUpdate").Enabled)
                   End Using
                   ' Equal installed and offered versions are not an upgrade, so the list stays
                   ' empty and the status says no update is needed.
                   Folder("1.0.1")
                   Using f As UpdateForm = Open()
                       Assert.Equal("检测完毕，未发现新版，无需升级。", Ui.Find(Of Label)(f, "lblStatus").Text)
                       Assert.Empty(Rows(f))
                   End Using
                   ' Without Config.cfg the check stops at once, with the update button disabled.
                   Folder("1.0.0", bConfig:=False)
                   Using f As UpdateForm = Open()
                       Assert.Equal("无法找到软件配置文件[ Config.cfg ]，升级中断。", Ui.Find(Of Label)(f, "lblStatus").Text)
                       Assert.Empty(Rows(f))
                       Assert.False(Ui.Find(Of Button)(f, "btnUpdate").Enabled)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub U2_DownloadsBacksUpInstallsAndWritesTheNewVersion()
        Ui.Run(Sub(u)
                   Dim sDir As String = Folder("1.0.0")
                   ' Old content in the install folder, which must end up in Backup before the new
                   ' file replaces it.
                   File.WriteAllText(Path.Combine(psApp, "Main.txt"), "old main")
                   Using f As UpdateForm = Open()
                       Ui.Find(Of Button)(f, "btnUpdate").PerformClick()
                       Assert.Equal("软件更新成功！", Ui.Find(Of Label)(f, "lblStatus").Text)
                   End Using
                   Assert.Equal(Served("Main.txt"), File.ReadAllText(Path.Combine(psApp, "Main.txt")))
                   Assert.Equal(Served("Extra.txt"), File.ReadAllText(Path.Combine(psApp, "data", "Extra.txt")))
                   Assert.Equal("old main", File.ReadAllText(Path.Combine(psApp, "Backup", "Main.txt")))
                   ' Both Config.cfg and Update.cfg must carry the new version afterwards, or the
                   ' next start would offer the same update again.
                   Assert.Equal("1.0.1", XDocument.Load(Path.Combine(sDir, "Config.cfg")).Root.Element("Update").Element("Version").Value)
                   Assert.Equal("1.0.1", XDocument.Load(Path.Combine(sDir, "Update.cfg")).Root.Element("Update").Element("Version").Value)
               End Sub)
    End Sub

    <Fact>
    Public Sub U2_HiddenAutomaticUpdate_InstallsAndEndsCleanlyFromTheProgramsStart()
        Dim sDir As String = Folder("1.0.0")
        ' A local copy of the served list with automatic update and hidden form switched on.
        File.WriteAllText(Path.Combine(sDir, "New.xml"), File.ReadAllText(Path.Combine(Ui.Repo, "stubs", "update", "Update.xml")).Replace("<AutoUpdate>NO", "<AutoUpdate>YES").Replace("<HideForm>NO", "<HideForm>YES"))
        ' Config.cfg is pointed at New.xml by bare file name, so it resolves through the current
        ' folder.
        File.WriteAllText(Path.Combine(sDir, "Config.cfg"), File.ReadAllText(Path.Combine(sDir, "Config.cfg")).Replace("http://127.0.0.1:8701/Update.xml", "New.xml"))
        ' Runs Update.exe as a separate process under mono, with no test form, so the hidden mode
        ' has to finish and exit by itself; the child inherits sDir as its current folder.
        Using p As Process = Process.Start(New ProcessStartInfo("mono", Path.Combine(psApp, "Update.exe")) With {.UseShellExecute = False})
            Assert.True(p.WaitForExit(300000))
            Assert.Equal(0, p.ExitCode)
        End Using
        Assert.Equal(Served("Main.txt"), File.ReadAllText(Path.Combine(psApp, "Main.txt")))
        ' The main program is started after the process ends, so its log is waited for rather than
        ' read at once.
        Assert.True(Ui.WaitFor(Function() File.Exists(Path.Combine(sDir, "MultiApp.log"))))
        Assert.Equal("--from-update 1", File.ReadAllText(Path.Combine(sDir, "MultiApp.log")).Trim())
    End Sub

    <Fact>
    Public Sub U3_FirstInstall_GoesToTheChosenPath()
        Ui.Run(Sub(u)
                   ' An empty version and no Update.cfg put the form into first-install mode,
                   ' where the button offers an online install.
                   Folder("", bInstalled:=False)
                   ' The Ui helper hands this folder to the folder browser that btnInstallPath
                   ' opens.
                   u.FolderToChoose = Ui.NewFolder()
                   Using f As UpdateForm = Open()
                       Assert.Equal("在线安装", Ui.Find(Of Button)(f, "btnUpdate").Text)
                       Ui.Find(Of Button)(f, "btnInstallPath").PerformClick()
                       Assert.Equal(u.FolderToChoose, Ui.Find(Of TextBox)(f, "txtInstallPath").Text)
                       Ui.Find(Of Button)(f, "btnUpdate").PerformClick()
                   End Using
                   Assert.Equal(Served("Main.txt"), File.ReadAllText(Path.Combine(u.FolderToChoose, "Main.txt")))
                   ' Files of the data group land under data in the chosen folder, as they do in
                   ' an update.
                   Assert.Equal(Served("Extra.txt"), File.ReadAllText(Path.Combine(u.FolderToChoose, "data", "Extra.txt")))
               End Sub)
    End Sub

    <Fact>
    Public Sub U4_Close_StartsTheMainProgram_NotWhenAMustUpdateIsLeft()
        Ui.Run(Sub(u)
                   Dim sLeft As String = Folder("1.0.0")
                   ' Closing while a higher version is still offered must not start the main
                   ' program.
                   Open().Close()
                   Dim sDone As String = Folder("1.0.1")
                   Open().Close()
                   ' Closing when no update is left starts main.cmd with the arguments from
                   ' Config.cfg.
                   Assert.True(Ui.WaitFor(Function() File.Exists(Path.Combine(sDone, "MultiApp.log"))))
                   Assert.Equal("--from-update 1", File.ReadAllText(Path.Combine(sDone, "MultiApp.log")).Trim())
                   ' Checked after the wait for sDone, which also gives the first close time to
                   ' have started anything.
                   Assert.False(File.Exists(Path.Combine(sLeft, "MultiApp.log")))
               End Sub)
    End Sub

    <Fact>
    Public Sub U5_MailLinkOpensAMailtoAddress()
        Ui.Run(Sub(u)
                   Folder("1.0.1")
                   Using f As UpdateForm = Open()
                       ' Ui records links opened through the shell instead of launching them, so
                       ' the mail link shows up in Ui.Opened.
                       Ui.Find(Of StatusStrip)(f, "ssStatusBar").Items("tsslEmail").PerformClick()
                   End Using
                   Assert.Contains("mailto:support@mail.example", Ui.Opened)
               End Sub)
    End Sub
End Class
