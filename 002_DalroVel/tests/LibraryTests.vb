Imports System.Net
Imports System.Threading
Imports DalroVel

Public Class LibraryTests
    Private Shared Function TempFile(ByVal sName As String) As String
        ' Each file gets its own new folder, so tests never share or clash over a file.
        Return Path.Combine(Ui.NewFolder(), sName)
    End Function

    <Fact>
    Public Sub QualanixXML_WritesReadsAndCreatesElementsAndAttributes()
        Dim x As New QualanixXML
        Dim sFile As String = TempFile("a.xml")
        Assert.True(x.CreateXML(sFile, "<Config><Update><Version>1.0</Version></Update></Config>"))
        ' Replaces the text of an element that already exists.
        Assert.True(x.SetXmlElement(sFile, "/Config/Update", "Version", "2.0"))
        Assert.True(x.SetXmlElement(sFile, "/Config/Update", "Url", "http://h/", True))
        ' With bCreate False the missing element is not added, which the default "none" read below
        ' confirms.
        Assert.False(x.SetXmlElement(sFile, "/Config/Update", "Other", "x", False))
        Assert.True(x.CreateXmlAttribute(sFile, "/Config/Update/Version", "Arguments", "-a"))
        Assert.True(x.SetXmlAttribute(sFile, "/Config/Update/Version", "Arguments", "-b"))
        Assert.Equal("2.0", x.GetXmlElement(sFile, "/Config/Update/Version"))
        Assert.Equal("http://h/", x.GetXmlElement(sFile, "/Config/Update/Url"))
        Assert.Equal("none", x.GetXmlElement(sFile, "/Config/Update/Other", "none"))
        Assert.Equal("-b", x.GetXmlAttribute(sFile, "/Config/Update/Version", "Arguments"))
        ' An attribute can be read either by a separate name or by @name inside the XPath.
        Assert.Equal("-b", x.GetXmlAttribute(sFile, "/Config/Update/Version/@Arguments"))
        ' & and < are escaped on write and restored on read, so URLs with queries and markup-like
        ' text round-trip.
        Assert.True(x.CreateXmlAttribute(sFile, "/Config/Update/Version", "Url", "http://h/?a=1&b=2"))
        Assert.True(x.SetXmlAttribute(sFile, "/Config/Update/Version", "Arguments", "-b <c>"))
        Assert.Equal("http://h/?a=1&b=2", x.GetXmlAttribute(sFile, "/Config/Update/Version", "Url"))
        Assert.Equal("-b <c>", x.GetXmlAttribute(sFile, "/Config/Update/Version", "Arguments"))
    End Sub

    <Fact>
    Public Sub QualanixException_ShowsTheMessageAndWritesTheLogs()
        Ui.Run(Sub(u)
                   ' A unique name per run keeps this run's log files apart from the logs of other
                   ' runs.
                   Dim oEx As New QualanixException("T" & Guid.NewGuid().ToString("N"))
                   Try
                       Throw New InvalidOperationException("boom")
                   Catch ex As Exception
                       oEx.Show(ex, "Fn", "出错了")
                   End Try
                   oEx.SaveEvent("事件一")
                   Assert.Contains("错误提示: 出错了", u.Dialogs.Single())
                   Assert.Contains("boom", File.ReadAllText(oEx.LogFile()))
                   ' The event log lives beside the error log, and its name differs only by the
                   ' QualanixEvent_ prefix.
                   Assert.Contains("事件一", File.ReadAllText(oEx.LogFile().Replace("Qualanix_", "QualanixEvent_")))
               End Sub)
    End Sub

    <Fact>
    Public Sub QualanixException_LogsToTheApplicationFolderWhenItsLogFolderCannotBeMade()
        Dim oEx As New QualanixException("T" & Guid.NewGuid().ToString("N"))
        Dim sApp As String = Ui.NewFolder() & "/"
        ' A plain file named Log stands where the log folder would go, so that folder cannot be
        ' created.
        File.WriteAllText(sApp & "Log", "a file where the log folder would be")
        ' psAppPath is private, so it is set by reflection to the prepared folder.
        GetType(QualanixException).GetField("psAppPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(oEx, sApp)
        Try
            Throw New InvalidOperationException("boom")
        Catch ex As Exception
            ' No dialog is shown and the log is written, so this test needs no UI thread.
            oEx.Show(ex, "Fn", "出错了", "", False, True)
        End Try
        ' The log falls back to the application folder itself; the "/" is added back because
        ' GetDirectoryName drops it.
        Assert.Equal(sApp, Path.GetDirectoryName(oEx.LogFile()) & "/")
        Assert.Contains("错误详情: boom", File.ReadAllText(oEx.LogFile()))
    End Sub

    <Fact>
    Public Sub SendMail_TakesAnyDomainName_AndReleasesTheAttachmentsWhenItStops()
        Dim sFile As String = TempFile("a.txt")
        File.WriteAllText(sFile, "attached")
        ' Positional arguments of SendMailA. The recipient domain has a hyphen and several labels,
        ' and the attachment list, separated by ";", names a second file that does not exist.
        Dim oArgs As Object() = {"127.0.0.1", 25UI, "user@mail.example", "pw", "", "", "ops@mail.support-desk.example", "", "", "s", "b", sFile & ";" & sFile & ".missing",
                                 65001, 0UI, False, False, False, False, True, False, False}
        ' SendMailA is a shared member of a module that is not public, so it is called by
        ' reflection with no instance.
        Dim sResult As Object = GetType(GF).Assembly.GetType("DalroVel.Mod_Gen").GetMethod("SendMailA").Invoke(Nothing, oArgs)
        ' The missing attachment is reported by name as the result, before anything is sent.
        Assert.Equal("附件文件(" & sFile & ".missing)不存在", sResult)
        ' Checks that the first attachment can be written again once SendMailA has returned.
        File.WriteAllText(sFile, "free again")
    End Sub

    <Fact>
    Public Sub GF_RefusesCallsWhileTheLibraryIsUnregistered()
        Ui.Run(Sub(u)
                   Ui.LibraryRegistered = False
                   ' With the library unregistered, New shows Frm_Register, which Ui closes, and
                   ' then reports the key as invalid.
                   Dim gen As New GF(-65536, "NOT-A-KEY")
                   Assert.Equal("Frm_Register", u.Dialogs(0))
                   Assert.Contains("注册码无效", u.Dialogs(1))
                   ' A refused call returns "" and adds a message saying the class was not set up
                   ' through New.
                   Assert.Equal("", gen.EnDes("abc", "Key12345"))
                   Assert.Contains("通用函数类未通过New实例化", u.Dialogs.Last())
               End Sub)
    End Sub

    <Fact>
    Public Sub GF_BehindTheCheck_HandsOnToTheLibrary()
        Ui.RunRegistered(Sub(u)
                   ' RunRegistered sets the static registered flag, so even an empty key passes
                   ' the check.
                   Dim gen As New GF(-65536, "")
                   Dim sEn As String = gen.EnDes("铺货 text", "Key12345")
                   Assert.NotEqual("铺货 text", sEn)
                   Assert.Equal("铺货 text", gen.DeDes(sEn, "Key12345"))
                   Assert.Equal("http://h/a?x=1&y=2", gen.UrlAddParameter("http://h/a?x=1", "y=2"))
                   Assert.Equal("http://h/a?y=2", gen.UrlAddParameter("http://h/a", "y=2"))

                   Dim sKey As String = "HKEY_CURRENT_USER\Software\DalroVelTests\" & Guid.NewGuid().ToString("N")
                   Assert.Equal("C:\dflt", gen.GetRegistryValue(sKey, "InstallPath", "C:\dflt"))
                   Microsoft.Win32.Registry.SetValue(sKey, "InstallPath", "/opt/app")
                   Assert.Equal("/opt/app", gen.GetRegistryValue(sKey, "InstallPath", "C:\dflt"))

                   Using srv As New EchoServer()
                       ' The empty body leaves a trailing space that the server's Trim removes,
                       ' giving exactly "GET /p?a=1&t=2".
                       Assert.Equal("GET /p?a=1&t=2", gen.HttpGetData(srv.Url & "p?a=1", "t=2"))
                       Assert.Equal("POST /p code=1&sn=名", gen.HttpPostData(srv.Url & "p", "code=1&sn=名"))
                   End Using
                   ' Any dialog after the first two would mean one of the calls above reported an
                   ' error.
                   Assert.Empty(u.Dialogs.Skip(2))
               End Sub)
    End Sub

    <Fact>
    Public Sub Frm_Register_EmptyKeyIsRefusedAndTheFormStaysOpen()
        Ui.Run(Sub(u)
                   ' True allows the form's non-public constructor to be used.
                   Dim f As Form = CType(Activator.CreateInstance(GetType(GF).Assembly.GetType("DalroVel.Frm_Register"), True), Form)
                   f.Show()
                   ' A key of only spaces counts as empty.
                   CType(f.Controls.Find("txtKey", True)(0), TextBox).Text = "   "
                   CType(f.Controls.Find("btnOK", True)(0), Button).PerformClick()
                   Assert.Equal({"注册码不能为空！"}, u.Dialogs.ToArray())
                   ' The refused key must leave the form open for another try.
                   Assert.False(f.IsDisposed)
                   f.Close()
               End Sub)
    End Sub

    ''' <summary>A small local HTTP server that answers with the method, path, query and body it got.</summary>
    Private Class EchoServer
        Implements IDisposable
        Private ReadOnly poListener As New HttpListener
        Public ReadOnly Url As String

        Public Sub New()
            ' Binding to port 0 lets the system pick a free port, which is then handed to the
            ' HttpListener.
            Dim oProbe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            oProbe.Start()
            Url = "http://127.0.0.1:" & CType(oProbe.LocalEndpoint, IPEndPoint).Port & "/"
            oProbe.Stop()
            poListener.Prefixes.Add(Url)
            poListener.Start()
            Dim t As New Thread(AddressOf Serve) With {.IsBackground = True}
            t.Start()
        End Sub

        Private Sub Serve()
            Try
                Do
                    ' GetContext throws once the listener is closed in Dispose; the empty Catch
                    ' then ends the background thread.
                    Dim c As HttpListenerContext = poListener.GetContext()
                    ' The body is read as UTF-8, matching what HttpPostData sends.
                    Dim sBody As String = New StreamReader(c.Request.InputStream, Text.Encoding.UTF8).ReadToEnd()
                    ' The server answers with method, path with query, and body; Trim removes the
                    ' trailing space when there is no body.
                    Dim sAnswer As String = (c.Request.HttpMethod & " " & c.Request.Url.PathAndQuery & " " & sBody).Trim()
                    Dim b As Byte() = Text.Encoding.UTF8.GetBytes(sAnswer)
                    c.Response.OutputStream.Write(b, 0, b.Length)
                    c.Response.Close()
                Loop
            Catch
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            poListener.Close()
        End Sub
    End Class
End Class
