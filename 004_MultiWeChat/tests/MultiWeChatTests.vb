Imports System.Reflection
Imports System.Xml.Linq
Imports MainForm = MultiWeChat.Frm_Main

''' <summary>MultiWeChat.exe's jobs through Frm_Main, against the licence and update stand-ins (stubs/StandIns).</summary>
Public Class MultiWeChatTests
    ''' <summary>
    ''' The buy address the config is given and that opened links are checked against.
    ''' </summary>
    Private Const psBuyUrl As String = "http://127.0.0.1:8702/pay/order.aspx"

    ''' <summary>A folder like the one MultiWeChat.exe runs in, made current, with MultiApp.cmd and, if given, the config.</summary>
    Private Shared Function Folder(Optional ByVal sOpenNum As String = Nothing, Optional ByVal sBuyUrl As String = psBuyUrl) As String
        Dim sDir As String = Ui.NewFolder()
        File.Copy(Path.Combine(Ui.Repo, "stubs", "MultiApp", "MultiApp.cmd"), Path.Combine(sDir, "MultiApp.cmd"))
        ' Without sOpenNum no config is written, so the program has to create one itself.
        If sOpenNum IsNot Nothing Then
            File.WriteAllText(Path.Combine(sDir, "MultiWeChat.config"), "<QualanixMultiApp><OpenNum>" & sOpenNum & "</OpenNum><BuyUrl>" & sBuyUrl & "</BuyUrl>" &
                "<SlsUrl>http://127.0.0.1:8702/sls/key.aspx</SlsUrl><Tips>只开两个</Tips></QualanixMultiApp>")
        End If
        ' The program reads and writes its config through the current folder.
        Environment.CurrentDirectory = sDir
        Return sDir
    End Function

    ''' <summary>Starts Frm_Main as the program does; the library's registration form is closed by the user.</summary>
    Private Shared Function Open() As MainForm
        Dim f As New MainForm()
        f.Show()
        ' The test waits until start-up has finished. Either the form has hidden itself (update
        ' handoff or refused use), or the version item shows its "版本: " prefix while the form is
        ' still alive; AndAlso binds tighter than OrElse.
        Assert.True(Ui.WaitFor(Function() Not f.Visible OrElse Ui.Find(Of StatusStrip)(f, "ssStatusBar").Items("tsslVersion").Text.StartsWith("版本: ") AndAlso Not f.IsDisposed))
        Return f
    End Function

    Private Shared Function Field(ByVal f As MainForm, ByVal sName As String) As FieldInfo
        ' Reads a private field of the form by name; an unknown name gives Nothing.
        Return GetType(MainForm).GetField(sName, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function

    Private Shared Function Starts(ByVal sDir As String) As String()
        Dim sLog As String = Path.Combine(sDir, "MultiApp.log")
        ' Each line is one start of MultiApp.cmd; a missing log means nothing was started.
        Return If(File.Exists(sLog), File.ReadAllLines(sLog), New String() {})
    End Function

    <Fact>
    Public Sub M1_StartUp_CreatesOrReadsTheConfig_UpdatesWhenTheServedVersionDiffers()
        Ui.RunRegistered(Sub(u)
                   Dim sDir As String = Folder()
                   Using f As MainForm = Open()
                       ' A new config gets OpenNum 3, and the count field shows it.
                       Assert.Equal("3", XDocument.Load(Path.Combine(sDir, "MultiWeChat.config")).Root.Element("OpenNum").Value)
                       Assert.Equal(3D, Ui.Find(Of NumericUpDown)(f, "txtAppAmount").Value)
                   End Using
                   Folder("2")
                   Using f As MainForm = Open()
                       Assert.Equal(2D, Ui.Find(Of NumericUpDown)(f, "txtAppAmount").Value)
                       Assert.Equal("只开两个", Ui.Find(Of Label)(f, "lblTips").Text)
                       Assert.Equal(psBuyUrl, Field(f, "psBuyUrl").GetValue(f))
                       Assert.Equal("http://127.0.0.1:8702/sls/key.aspx", Field(f, "psSlsUrl").GetValue(f))
                       ' Without a licence from the server, the registered flag stays False.
                       Assert.False(CBool(Field(f, "pbRegister").GetValue(f)))
                   End Using
                   sDir = Folder("2")
                   ' Version 1.0.0 differs from the version the update server offers, so the form
                   ' must hand over to Update.exe.
                   File.WriteAllText(Path.Combine(sDir, "Config.cfg"), "<Config><Update><Version>1.0.0</Version>" &
                       "<NewUpdateConfigFile>http://127.0.0.1:8701/Update.xml</NewUpdateConfigFile></Update></Config>")
                   ' Update.exe here is the copied script, so its start appears as one line in
                   ' MultiApp.log.
                   File.Copy(Path.Combine(sDir, "MultiApp.cmd"), Path.Combine(sDir, "Update.exe"))
                   Using f As MainForm = Open()
                       Assert.True(Ui.WaitFor(Function() f.IsDisposed OrElse Not f.Visible))
                   End Using
                   Assert.True(Ui.WaitFor(Function() Starts(sDir).Length = 1))
               End Sub)
    End Sub

    <Fact>
    Public Sub M2_OpenInstances_RefusedWithoutLicence_StartsMultiAppBehindIt()
        Ui.RunRegistered(Sub(u)
                   Dim sKey As String = "HKEY_CURRENT_USER\Software\Tencent\WeChat"
                   Try
                       Dim sDir As String = Folder("2")
                       Using f As MainForm = Open()
                           ' Opened is static and shared across tests, so it is cleared before
                           ' each check.
                           Ui.Opened.Clear()
                           Ui.Find(Of Button)(f, "btnOpenApp").PerformClick()
                           Assert.Equal("您还没有购买授权，购买授权后将自动开通多开功能", u.Dialogs.Last())
                           ' Refused use opens the buy address with the code parameter first.
                           Assert.StartsWith(psBuyUrl & "?code=", Ui.Opened.Single())
                           Assert.True(f.IsDisposed OrElse Not f.Visible)
                           Assert.Empty(Starts(sDir))
                       End Using

                       ' The registry key is removed so that the first licensed click uses the
                       ' default install folder.
                       Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\Tencent\WeChat", False)
                       Using f As MainForm = Open()
                           Field(f, "pbRegister").SetValue(f, True)
                           ' The licence is faked through the private fields, with an expiry date
                           ' 30 days ahead.
                           Field(f, "psExpireDate").SetValue(f, Today.AddDays(30).ToString("yyyy-MM-dd"))
                           Ui.Find(Of Button)(f, "btnOpenApp").PerformClick()
                           ' Between the two clicks an install path appears in the registry, so
                           ' the second click must pick it up.
                           Microsoft.Win32.Registry.SetValue(sKey, "InstallPath", "/opt/wechat")
                           Ui.Find(Of Button)(f, "btnOpenApp").PerformClick()
                       End Using
                       ' Pattern of one logged start; {0} is the install folder.
                       Dim sArgs As String = "WeChat.exe Mutant _WeChat_App_Instance_Identity_Mutex_Name {0}\WeChat.exe Qualanix.MultiApp 2"
                       ' Each click starts the helper OpenNum (2) times: two lines for the default
                       ' folder, then two for the folder from the registry.
                       Assert.Equal({String.Format(sArgs, "C:\Program Files (x86)\Tencent\WeChat"), String.Format(sArgs, "C:\Program Files (x86)\Tencent\WeChat"),
                                     String.Format(sArgs, "/opt/wechat"), String.Format(sArgs, "/opt/wechat")}, Starts(sDir))
                   Finally
                       ' False lets the delete pass quietly when the key is already gone.
                       Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\Tencent\WeChat", False)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub M3_TheCountIsSavedWhenTheFieldLosesFocus()
        ' Plain Run is enough here, since saving the count does not depend on registration.
        Ui.Run(Sub(u)
                   Dim sDir As String = Folder("2")
                   Using f As MainForm = Open()
                       Dim n As NumericUpDown = Ui.Find(Of NumericUpDown)(f, "txtAppAmount")
                       n.Focus()
                       n.Value = 5
                       ' Moving focus away from the field is what triggers the save, and DoEvents
                       ' lets the focus events run.
                       Ui.Find(Of Button)(f, "btnOpenApp").Focus()
                       Application.DoEvents()
                   End Using
                   Assert.Equal("5", XDocument.Load(Path.Combine(sDir, "MultiWeChat.config")).Root.Element("OpenNum").Value)
               End Sub)
    End Sub

    <Fact>
    Public Sub M4_BuyLinkOpensBuyUrlWithTheEncryptedCodeAndSerial_NotANonWebUrl()
        Ui.RunRegistered(Sub(u)
                   Folder("2")
                   Using f As MainForm = Open()
                       Ui.Opened.Clear()
                       Ui.Find(Of StatusStrip)(f, "ssStatusBar").Items("tsslBuy").PerformClick()
                       ' The form's own library object and password are used to decrypt the query
                       ' it built.
                       Dim gen As DalroVel.GF = CType(Field(f, "gen").GetValue(f), DalroVel.GF)
                       Dim sPwd As String = CStr(Field(f, "psPwd").GetValue(f))
                       Dim sUrl As New Uri(Ui.Opened.Single())
                       Dim aQuery As String() = sUrl.Query.TrimStart("?"c).Split("&"c)
                       Assert.Equal(psBuyUrl, sUrl.GetLeftPart(UriPartial.Path))
                       ' Substring(5) drops "code=" and Substring(3) drops "sn=", leaving the
                       ' DES-encrypted values.
                       Assert.Equal("code=MultiApp.WeChat", "code=" & gen.DeDes(aQuery(0).Substring(5), sPwd))
                       Assert.Equal("sn=" & CStr(Field(f, "psSN").GetValue(f)), "sn=" & gen.DeDes(aQuery(1).Substring(3), sPwd))
                   End Using
                   ' A BuyUrl that is not a web address must not be opened. Ui would record it,
                   ' because it contains ":" and is not an existing file.
                   Folder("2", "file:///etc/passwd")
                   Using f As MainForm = Open()
                       Ui.Opened.Clear()
                       Ui.Find(Of StatusStrip)(f, "ssStatusBar").Items("tsslBuy").PerformClick()
                       Assert.Empty(Ui.Opened)
                   End Using
               End Sub)
    End Sub
End Class
