Imports System.IO

Imports System.Management
Imports System.Runtime.InteropServices

''' <summary>
''' Decides in the constructor whether this installation is registered, so the public functions
''' afterwards only report the state that the constructor or Register left behind.
''' </summary>
Friend Class CLS_Register
    Private Const psTitle As String = "Qualanix Register Class"

    ''' <summary>
    ''' Key that EnDesA uses to encode the marker and serial number into the query string of
    ''' psRegConfigUrl.
    ''' </summary>
    Private Const psSlsKey As String = "YOUR_SLS_KEY"

    Public Function SN() As String
        SN = psSN
    End Function

    Public Function Key() As String
        Key = psKey
    End Function

    ''' <summary>
    ''' Both flags must be true, and both are cleared at the start of construction, so a constructor
    ''' that threw before any check passed reports unregistered.
    ''' </summary>
    Public Function IsRegistered() As Boolean
        IsRegistered = pbIsRegistered And pbInitState
    End Function

    ''' <summary>
    ''' Gives an empty string unless registered, so callers never see an expiry date left behind by
    ''' a failed check.
    ''' </summary>
    Public Function ExpiredDate() As String
        ExpiredDate = ""
        If pbIsRegistered And pbInitState Then ExpiredDate = psExpiredDate
    End Function

    Public Function ConfigFile() As String
        ConfigFile = psRegConfigFile
    End Function

    Public Function ConfigUrl() As String
        ConfigUrl = psRegConfigUrl
    End Function

    ''' <summary>
    ''' iMachine is narrowed with CShort before CreateSN, so a value outside -32768..32767 throws
    ''' and ends up in the Catch with nothing registered.
    ''' </summary>
    Public Sub New(Optional ByVal sRegFormCaption As String = "", Optional ByVal sRegConfigFile As String = "", Optional ByVal sMarker As String = "", Optional ByVal sKey As String = "", Optional ByVal iMachine As Integer = 9, Optional ByVal sKeyUrl As String = "", Optional ByVal sEx1 As String = "")
        Try
            psModel = poEx.AppModel.ToUpper
            pbIsRegistered = False
            pbInitState = False

            If Not String.IsNullOrEmpty(sRegFormCaption) Then psRegisterFormCaption = sRegFormCaption

            ' An empty sMarker falls back to the stored psMarker, and a given one replaces it, so
            ' Register and the notice body later use the same marker.
            If String.IsNullOrEmpty(sMarker) Then
                sMarker = psMarker
            Else
                psMarker = sMarker
            End If
            psSN = CreateSN(CShort(iMachine), sEx1, sMarker)

            ' An empty argument gives sn.config in the application folder. An existing path is
            ' used as is. Anything else counts as relative, so "reg.config" that does not exist
            ' becomes AppPath & "\reg.config".
            If String.IsNullOrEmpty(sRegConfigFile) Then
                psRegConfigFile = poEx.FmtPath(poEx.AppPath() & "\sn.config", "\\", False)
            Else
                If File.Exists(sRegConfigFile) Then
                    psRegConfigFile = sRegConfigFile
                Else
                    psRegConfigFile = poEx.FmtPath(poEx.AppPath() & "\" & sRegConfigFile, "\\", False)
                End If
            End If

            If File.Exists(psRegConfigFile) Then
                Dim s As String = poXML.GetXmlElement(psRegConfigFile, "/Qualanix/addr", "", False)
                ' The stored address is decoded with psRegSafeCode and used only when the caller
                ' passed no sKeyUrl, so an explicit argument wins over the file.
                If Not String.IsNullOrEmpty(s) Then
                    s = DeDesA(s, psRegSafeCode, False)
                    If Not String.IsNullOrEmpty(s) Then If String.IsNullOrEmpty(sKeyUrl) Then sKeyUrl = s
                End If
            Else
                ' A missing file is created with the encoded address and empty elements, and then
                ' stamped. On later runs the address is read back from it.
                If String.IsNullOrEmpty(sKeyUrl) Then sKeyUrl = "http://license.example/key.aspx"
                poXML.CreateXML(psRegConfigFile, "<Qualanix><addr>" & EnDesA(sKeyUrl, psRegSafeCode, False) & "</addr><fp></fp><stamp></stamp><ts>1</ts><tips>1</tips><Register></Register></Qualanix>", False, False)
                SetTimeStamp()
            End If

            ' The web check runs only when an address is known, and pbInitState copies its result.
            If Not String.IsNullOrEmpty(sKeyUrl) Then
                psRegConfigUrl = UrlAddParameterA(sKeyUrl, "code=" & EnDesA(sMarker, psSlsKey, False) & "&sn=" & EnDesA(psSN, psSlsKey, False), False)
                pbIsRegistered = CheckRegisterFromWebServer(sKeyUrl, sMarker, psSN, psExpiredDate, psBuyUrl)
                pbInitState = pbIsRegistered
            End If

            ' The local checks run only when the web check did not succeed.
            If pbIsRegistered = False Or pbInitState = False Then
                Select Case psModel
                    Case "BS"
                        CheckRegOfBS(sKey, False)

                    Case Else
                        ' A key passed in is tried first, then the keys stored in the config file
                        ' through GetKey and CheckKeys.
                        If String.IsNullOrEmpty(sKey) = False Then
                            pbIsRegistered = CheckKey(sKey, psExpiredDate, "")
                        End If

                        If pbIsRegistered = False Then
                            sKey = GetKey(psRegConfigFile)
                            pbIsRegistered = CheckKeys(sKey, psExpiredDate)
                        End If
                End Select

                pbInitState = pbIsRegistered
            End If

            ' The BS model never shows the form. Other models open it modally.
            If pbIsRegistered = False Then
                Select Case psModel
                    Case "BS"

                    Case Else
                        Dim oFrm_Register As New Frm_Register
                        oFrm_Register.ShowDialog()

                        ' The flag is read again after the dialog closes, so only a
                        ' still-unregistered state produces the warning and the mailed notice.
                        If pbIsRegistered = False Then
                            MessageBox.Show("注册码无效，请输入正确的注册码后再试！", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

                            ' The HTML body carries the caption, marker, serial, host name, board,
                            ' CPU, disk and MAC identifiers and the current time, and is passed to
                            ' NotRegSendMail.
                            Dim sBody As String = ""
                            sBody = "<p>软件未注册</p>"
                            sBody &= "<p>软件名称：" & sRegFormCaption & "</p>"
                            sBody &= "<p>标识符：" & psMarker & "</p>"
                            sBody &= "<p>序列号：" & psSN & "</p>"
                            sBody &= "<p>计算机名：" & GetHostName() & "</p>"
                            sBody &= "<p>主板序列号：" & GetMBID() & "</p>"
                            sBody &= "<p>CPU序列号：" & GetCPUID(0) & "</p>"
                            sBody &= "<p>硬盘序列号：" & GetHDDID(0) & "</p>"
                            sBody &= "<p>网卡MAC地址：" & GetMac(0) & "</p>"
                            sBody &= "<p>访问时间：" & poEx.FmtDateTime("", True, "YYYY-MM-DD HH:NN:SS", False) & "</p>"
                            NotRegSendMail("软件注册提示", sBody)
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Errors are shown through poEx.Show and not rethrown, so the caller gets an object
            ' whose flags hold whatever values they had reached.
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "创建对象实例并初始化时出错", "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' An empty sKey leaves the flag unchanged and just returns it. A key that passes CheckKey is
    ''' saved as the Key element under /Qualanix/Register. Exceptions also return the current flag.
    ''' </summary>
    Public Function Register(Optional ByVal sMark As String = "", Optional ByVal sKey As String = "") As Boolean
        Try
            If sMark <> "" Then psMarker = sMark
            If sKey <> "" Then
                pbIsRegistered = CheckKey(sKey, psExpiredDate, "")
                If pbIsRegistered Then poXML.CreateXmlElement(psRegConfigFile, "/Qualanix/Register", "Key", sKey, True)
            End If

            Return pbIsRegistered
        Catch ex As Exception
            Return pbIsRegistered
        End Try
    End Function
End Class
