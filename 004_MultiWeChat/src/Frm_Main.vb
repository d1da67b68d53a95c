Imports DalroVel

''' <summary>
''' Runs a multi-instance launcher window for a desktop chat client, gated by a licence check
''' against a web service. When the form is shown, it first checks for an update and closes if one
''' is found. Otherwise it loads the XML settings and then the licence, and that order matters
''' because the settings can replace the licence service address. The licence fields and the two
''' URLs are shared state: LoadSystem fills them, and Buy and the launch button read them. The
''' launch button starts the helper program once per requested instance, or sends an unlicensed user
''' to the purchase page.
''' </summary>
Public Class Frm_Main

    '公共变量
    Private psTitle As String = "电脑版微信多开助手"
    ''' <summary>
    ''' Both file names are relative, so they resolve against the process working directory rather
    ''' than the executable's folder.
    ''' </summary>
    Private psAppConfigFile As String = "MultiWeChat.config"
    Private psUpdateConfigFile As String = "Config.cfg"

    '全局对像
    Private poXML As New QualanixXML
    Private poEx As New QualanixException("Ex")
    Private gen As New GF(-65536, "YOUR_LIBRARY_LICENSE_KEY")

    '本地注册信息
    Private psMarker As String = ""
    Private psSN As String = ""
    Private psPwd As String = ""
    Private pbRegister As Boolean = False
    Private psExpireDate As String = ""

    ''' <summary>
    ''' This limits the near-expiry purchase prompt to the first launch click of each session.
    ''' </summary>
    Private pbAskBuy As Boolean = True
    ''' <summary>
    ''' This default is replaced by a non-empty BuyUrl in the settings file, and again by the
    ''' licence response when that response has two fields or more than three.
    ''' </summary>
    Private psBuyUrl As String = "http://sls.example/pay/order.aspx"
    Private psSlsUrl As String = "http://sls.example/sls/key.aspx"

    Private Sub Frm_Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Text = psTitle

        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "加载窗体时出错", "", True, True)
        End Try
    End Sub

    Private Sub Frm_Main_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            ' A True result means an updater run is pending, so the form closes without loading
            ' the configuration or the licence.
            If Me.CheckUpdate Then
                Me.Close()
                Exit Sub
            Else
                Me.LoadConfig()
                Me.LoadSystem()
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "显示窗体时出错", "", True, True)
        End Try
    End Sub


    ' *******************************************************
    ' * 过程名： LoadConfig
    ' * 入  参： 无
    ' * 出  参： 无
    ' * 功能描述： 读取配置信息
    ' *******************************************************
    Private Sub LoadConfig()
        Try
            Me.tsslVersion.Text = "版本: " & Application.ProductVersion

            Dim sAmount As String
            Dim sTips As String

            ' When the file exists, only non-empty URL elements override the built-in defaults.
            ' When it is missing, a default file is written so that the reads below find OpenNum 3
            ' and the tip text.
            If System.IO.File.Exists(psAppConfigFile) Then

                Dim sTmp As String
                sTmp = poXML.GetXmlElement(psAppConfigFile, "/QualanixMultiApp/BuyUrl", "", False).Trim()
                If Not String.IsNullOrEmpty(sTmp) Then
                    psBuyUrl = sTmp
                End If

                sTmp = poXML.GetXmlElement(psAppConfigFile, "/QualanixMultiApp/SlsUrl", "", False).Trim()
                If Not String.IsNullOrEmpty(sTmp) Then
                    psSlsUrl = sTmp
                End If
            Else

                Dim sDefault As String = "<QualanixMultiApp><OpenNum>3</OpenNum><BuyUrl></BuyUrl>" &
                                         "<SlsUrl></SlsUrl>" &
                                         "<Tips>说明：部分杀毒软件会误报，请允许所有或添加信任即可。</Tips></QualanixMultiApp>"
                poXML.CreateXML(psAppConfigFile, sDefault, False, False)
            End If

            sAmount = poXML.GetXmlElement(psAppConfigFile, "/QualanixMultiApp/OpenNum", "3", False)
            ' The IsNumeric check keeps an empty or text OpenNum from replacing the control's
            ' current value.
            If IsNumeric(sAmount) Then
                txtAppAmount.Value = Integer.Parse(sAmount)
            End If

            sTips = poXML.GetXmlElement(psAppConfigFile, "/QualanixMultiApp/Tips", "说明：部分杀毒软件会误报，请允许所有或添加信任即可。", False)
            If Not String.IsNullOrEmpty(sTips) Then
                Me.lblTips.Text = sTips
            End If

        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "加载配置信息时出错", "", True, True)
        End Try
    End Sub

    ' *******************************************************
    ' * 过程名： LoadSystem
    ' * 入  参： 无
    ' * 出  参： 无
    ' * 功能描述： 加载本地授权信息
    ' *******************************************************
    Private Sub LoadSystem()
        Try
            psMarker = "MultiApp.WeChat"
            psPwd = "YOUR_DES_PASSWORD"
            ' The serial is derived from the marker. Both are passed through gen.EnDes with psPwd
            ' before being posted, with a timestamp appended to the request.
            psSN = gen.Luck1(9, "", psMarker)

            Dim sValue As String = ""
            Dim sMarker As String
            Dim sSN As String

            sMarker = gen.EnDes(psMarker, psPwd, False)
            sSN = gen.EnDes(psSN, psPwd, False)
            Dim sParameters As String
            sParameters = "code=" & sMarker & "&sn=" & sSN & "&t=" & Now.ToString("yyyyMMddHHmmss")
            sValue = gen.HttpPostData(psSlsUrl, sParameters, False, True)
            ' Any early exit leaves pbRegister False, so the launch button treats the user as
            ' unlicensed.
            If String.IsNullOrEmpty(sValue) Then
                pbRegister = False
                Exit Sub
            End If

            If sValue.Length < 16 Then
                pbRegister = False
                Exit Sub
            End If

            '解密序列号
            Dim sSlsCode As String = gen.DeDes(sValue, "YOUR_KEY_PREFIX" & Today.ToString("MMdd"), False)
            If String.IsNullOrEmpty(sSlsCode) Then
                pbRegister = False
                Exit Sub
            End If

            ' With two fields, only the purchase URL is taken and pbRegister keeps its previous
            ' value. With one field, the user is unregistered. With three or more, the fields are
            ' marker, serial, expiry and an optional purchase URL.
            Dim aryCode As String() = sSlsCode.Split(";")
            If aryCode.Length < 3 Then
                If aryCode.Length = 2 Then
                    psBuyUrl = aryCode(1)
                Else
                    pbRegister = False
                End If
                Exit Sub
            End If

            If aryCode(0) = psMarker And aryCode(1) = psSN Then
                psExpireDate = aryCode(2)
                Dim sToday As String = Today.ToString("yyyy-MM-dd")
                Me.tsslPoweredBy.Text = "授权到期：" & psExpireDate
                ' This is a string comparison. It orders correctly only because both sides are
                ' zero-padded year-month-day text, and an expiry equal to today still counts as
                ' valid.
                If psExpireDate >= sToday Then
                    pbRegister = True
                Else
                    pbRegister = False
                End If
            Else
                pbRegister = False
            End If

            If aryCode.Length > 3 Then
                psBuyUrl = aryCode(3)
            End If

        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "初始化软件时出错", "", True, True)
        End Try
    End Sub

    ' *******************************************************
    ' * 过程名： CheckUpdate
    ' * 入  参： 无
    ' * 结  果： Boolean
    ' * 功能描述： 检测升级信息
    ' *******************************************************
    Private Function CheckUpdate() As Boolean

        Try
            '检测本地检测是否有升级配置文档,如果有进行版本比较.
            '确定是否需要升级
            If System.IO.File.Exists(psUpdateConfigFile) Then
                '检测更新标记，和本地版本号，如果升级标识不一致，则进行升级

                Dim sVersion = poXML.GetXmlElement(psUpdateConfigFile, "/Config/Update/Version", "", False)
                Dim sUrl As String = poXML.GetXmlElement(psUpdateConfigFile, "/Config/Update/NewUpdateConfigFile", "", False)
                Dim sNewVersion As String
                ' The remote version is read from the URL stored in the local update file. A
                ' timestamp parameter is added so that each request URL is distinct.
                sNewVersion = poXML.GetXmlElement(gen.UrlAddParameter(sUrl, "t=" & Now.ToString("yyyyMMddHHmmss"), False), "/Config/Update/Version", "", False)

                ' Any difference between the two versions counts as an update. True is returned
                ' even when Update.exe is missing, so the form still closes. When no update file
                ' exists, execution reaches the end of the function, which returns the default
                ' False.
                If sVersion <> sNewVersion Then
                    Dim sUpdater As String = "Update.exe"
                    If System.IO.File.Exists(sUpdater) Then
                        System.Diagnostics.Process.Start(sUpdater)
                    End If
                    Return True
                Else
                    Return False
                End If
            End If

        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "检测升级信息时出错", "", True, True)
            Return False
        End Try

    End Function

    Private Sub Buy()
        Try
            Dim sWebUrl As String
            ' The purchase page receives the same encrypted code and serial that are posted to the
            ' licence service.
            sWebUrl = gen.UrlAddParameter(psBuyUrl, "code=" & gen.EnDes(psMarker, psPwd, False) & "&sn=" & gen.EnDes(psSN, psPwd, False), False)
            ' The URL is opened only if it is absolute http or https, because Process.Start would
            ' otherwise hand any other scheme or a local path to the shell.
            If Not IsWebUrl(sWebUrl) Then
                Exit Sub
            End If
            System.Diagnostics.Process.Start(sWebUrl)
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "打开购买页面时出错", "", True, True)
        End Try
    End Sub

    Private Function IsWebUrl(ByVal sUrl As String) As Boolean
        Dim oUri As Uri = Nothing
        If String.IsNullOrEmpty(sUrl) OrElse Not Uri.TryCreate(sUrl, UriKind.Absolute, oUri) Then
            Return False
        End If
        Return oUri.Scheme = Uri.UriSchemeHttp OrElse oUri.Scheme = Uri.UriSchemeHttps
    End Function

    Private Sub tsslBuy_Click(sender As Object, e As EventArgs) Handles tsslBuy.Click
        Try
            Buy()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnOpenApp_Click(sender As Object, e As EventArgs) Handles btnOpenApp.Click
        Try
            If pbRegister Then
                If pbAskBuy Then
                    pbAskBuy = False
                    ' Because pbRegister is True, the expiry is today or later, so iExpires is 0
                    ' or more. A value of 0 to 3 days triggers the prompt. Answering Yes opens the
                    ' purchase page and skips the launch, while No continues with the launch.
                    Dim iExpires As Integer = CInt(DateDiff(DateInterval.Day, Today, CDate(psExpireDate)))
                    If iExpires <= 3 Then
                        If MessageBox.Show("软件授权到期：" & psExpireDate & vbCrLf & "为了不影响以后正常使用，请尽快购买授权" & vbCrLf & "请问现在购买吗？", psTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                            Buy()
                            Exit Sub
                        End If
                    End If

                End If

                Dim iNum As Integer = CInt(txtAppAmount.Value)
                Dim iCount As Integer

                Dim sWxPath As String = ""
                Dim sAppName As String = "MultiApp.exe"

                ' If the registry value is absent, the fixed default folder is used, and the
                ' executable name is appended in both cases.
                sWxPath = gen.GetRegistryValue("HKEY_CURRENT_USER\Software\Tencent\WeChat", "InstallPath", "C:\Program Files (x86)\Tencent\WeChat", False) & "\WeChat.exe"
                ' The helper is chosen by probing .exe, then .com, then .cmd. The .bat name is
                ' used without checking, so if none of the files exist, Process.Start fails and
                ' the catch block below reports it.
                If Not System.IO.File.Exists(sAppName) Then
                    sAppName = "MultiApp.com"
                    If Not System.IO.File.Exists(sAppName) Then
                        sAppName = "MultiApp.cmd"
                        If Not System.IO.File.Exists(sAppName) Then
                            sAppName = "MultiApp.bat"
                        End If
                    End If
                End If

                For iCount = 1 To iNum
                    Dim psi As New System.Diagnostics.ProcessStartInfo()
                    psi.FileName = sAppName
                    ' Each run receives the same arguments, including the total count iNum rather
                    ' than the loop index.
                    psi.Arguments = "WeChat.exe Mutant _WeChat_App_Instance_Identity_Mutex_Name """ & sWxPath & """  Qualanix.MultiApp " & iNum
                    psi.WindowStyle = ProcessWindowStyle.Hidden
                    Dim p As System.Diagnostics.Process = System.Diagnostics.Process.Start(psi)
                    If p IsNot Nothing Then p.Dispose()
                    ' Each start is followed by a one-second pause, so five instances block the
                    ' handler for about five seconds. DoEvents lets the form repaint between
                    ' starts.
                    System.Threading.Thread.Sleep(1000)
                    Application.DoEvents()
                Next
            Else
                MessageBox.Show("您还没有购买授权，购买授权后将自动开通多开功能", psTitle)
                Buy()
                Me.Close()
            End If

        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "多开应用时出错", "", True, True)
        End Try
    End Sub

    Private Sub txtAppAmount_LostFocus(sender As Object, e As EventArgs) Handles txtAppAmount.LostFocus
        Try
            ' The count is saved whenever the control loses focus. Write errors are ignored, so a
            ' failed save shows no message.
            poXML.SetXmlElement(psAppConfigFile, "/QualanixMultiApp", "OpenNum", CStr(txtAppAmount.Value), True, False)
        Catch ex As Exception

        End Try
    End Sub
End Class
