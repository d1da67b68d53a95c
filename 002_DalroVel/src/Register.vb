''' <summary>
''' Decides, when the class is built, whether the application is registered, and keeps the result in
''' the p-prefixed fields that the small accessors read. The constructor builds a serial and
''' resolves the config path under AppPath. It creates an empty skeleton file if a local one is
''' absent, then checks a key: BS models go to CheckRegOfBS, and other models try a passed key, then
''' the stored one. Other models that stay unregistered get a registration dialog and, on failure, a
''' notice and a mail with machine details. IsInitState gates later calls, and CheckKey validates a
''' key and persists it.
''' </summary>
Friend Class Register
    Const psTitle As String = "Qualanix Register Class"

    Public Function SN() As String
        Return (psSN)
    End Function

    Public Function Key() As String
        Return (psKey)
    End Function

    Public Function IsRegistered() As Boolean
        ' A key that validated still counts only after the constructor has set pbInitState.
        Return (pbInitState AndAlso pbIsRegistered)
    End Function

    Public Function ExpiredDate() As String
        ' Until initialization succeeds, callers get an empty string instead of the stored date.
        If pbInitState And pbInitState Then
            Return (psExpiredDate)
        Else
            Return ("")
        End If
    End Function

    Public Function ConfigFile() As String
        Return (psRegConfigFile)
    End Function

    ''' <summary>
    ''' iMachine goes through CShort, so a value outside the Int16 range throws and lands in the
    ''' Catch below, leaving the object uninitialized.
    ''' </summary>
    Public Sub New(Optional ByVal sRegFormCaption As String = "", _
        Optional ByVal sRegConfigFile As String = "", _
        Optional ByVal sMark As String = "", _
        Optional ByVal sKey As String = "", _
        Optional ByVal iMachine As Int32 = 9, _
        Optional ByVal sEx1 As String = "", _
        Optional ByVal sEx2 As String = "")

        Dim FrmReg As Frm_Register
        Dim sMsg As String

        Try
            If sRegFormCaption <> "" Then psRegisterFormCaption = sRegFormCaption

            If sMark <> "" Then psMarker = sMark

            psRegConfigUrl = sEx1

            ' Upper-casing lets "bs" or "Bs" match the "BS" cases below.
            psModel = poEx.AppModel.ToUpper
            psSN = CreateSN(CShort(iMachine), sEx2)

            ' With AppPath "C:\App" and no file name given, the path built before FmtPath is
            ' "C:\App\sn.config".
            If sRegConfigFile = "" Then
                psRegConfigFile = poEx.FmtPath(poEx.AppPath & "\sn.config", "\\", False)
            Else
                psRegConfigFile = poEx.FmtPath(poEx.AppPath & "\" & sRegConfigFile, "\\", False)
            End If

            ' Resetting here makes every check below start from unregistered.
            pbIsRegistered = False

            If IsLocalFile(psRegConfigFile) Then
                If IO.File.Exists(psRegConfigFile) = False Then
                    ' Only local files get the empty skeleton; CheckKey later writes keys
                    ' under /Qualanix/Register, which must already exist.
                    poXML.CreateXML( _
                        psRegConfigFile, _
                        "<Qualanix><fp></fp><stamp></stamp><Register></Register></Qualanix>", _
                        False, False)
                    SetTimeStamp()
                End If
            End If

            ' pbIsRegistered was just set False, so this block always runs.
            If pbIsRegistered = False Or pbInitState = False Then
                Select Case psModel
                    Case "BS"
                        CheckRegOfBS(sKey, False)
                    Case Else
                        ' A caller-supplied key is tried first; if it is empty or fails, the key
                        ' obtained from GetKey is checked instead.
                        If sKey <> "" Then pbIsRegistered = Mod_Register.CheckKey(sKey, psExpiredDate, "")
                        If pbIsRegistered = False Then
                            sKey = GetKey()
                            pbIsRegistered = CheckKeys(sKey, psExpiredDate)
                        End If
                End Select
            End If

            If Not pbIsRegistered Then
                Select Case psModel
                    Case "BS"
                    Case Else
                        FrmReg = New Frm_Register
                        FrmReg.ShowDialog()

                        ' The dialog is modal, so this re-reads pbIsRegistered after it closes;
                        ' only code run while the dialog was open can have changed it.
                        If pbIsRegistered = False Then
                            MessageBox.Show("注册码无效，请输入正确的注册码后再试！", _
                                psTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

                            sMsg = "" : sMsg = "<p>软件未注册</p>"
                            ' This uses the sRegFormCaption parameter, not psRegisterFormCaption,
                            ' so the name is empty when no caption was passed.
                            sMsg &= "<p>软件名称：" & sRegFormCaption & "</p>"
                            sMsg &= "<p>标识符：" & psMarker & "</p>"
                            sMsg &= "<p>序列号：" & psSN & "</p>"
                            sMsg &= "<p>计算机名：" & GetHostName() & "</p>"
                            sMsg &= "<p>主板序列号：" & GetMBID() & "</p>"
                            sMsg &= "<p>CPU序列号：" & GetCPUID(0) & "</p>"
                            sMsg &= "<p>硬盘序列号：" & GetHDDID(0) & "</p>"
                            sMsg &= "<p>网卡MAC地址：" & GetMac(0) & "</p>"
                            sMsg &= "<p>访问时间：" & poEx.FmtDateTime("", True, "YYYY-MM-DD HH:NN:SS", False) & "</p>"

                            NotRegSendMail("软件注册提示", sMsg)
                        Else
                            ' Initialization is marked only when registration succeeded inside the
                            ' dialog.
                            pbInitState = True
                        End If
                End Select
            Else
                pbInitState = True
            End If
        Catch ex As Exception
            ' After an exception pbInitState keeps its prior value, so a failed first construction
            ' leaves IsInitState returning False.
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, _
                "创建对象实例并初始化时出错", "", False, True)
        End Try
    End Sub

    Friend Function IsInitState(Optional ByVal bShowMessage As Boolean = True) As Boolean
        If pbInitState Then Return (True)

        Select Case psModel.ToUpper
            Case "BS", "B/S", "WEB"
                ' For web models the check is re-run, but this call still returns False; only a
                ' later call can see the result.
                CheckRegOfBS("", False)
            Case Else
                If bShowMessage Then
                    MessageBox.Show( _
                        "通用函数类未通过New实例化或" & _
                        "没有注册，内部判定为非法调用。" & vbCrLf & vbCrLf & _
                        "若要正常使用，请通过New实例化本类并注册后再调用。", _
                        psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
        End Select

        Return (False)
    End Function

    Public Function CheckKey(Optional ByVal sMark As String = "", _
        Optional ByVal sKey As String = "") As Boolean

        Try
            If sMark <> "" Then psMarker = sMark
            ' An empty key changes nothing and just reports the current state.
            If sKey <> "" Then
                pbIsRegistered = Mod_Register.CheckKey(sKey, psExpiredDate, "")
                If pbIsRegistered Then
                    ' The Key element goes under /Qualanix/Register, the node the constructor's
                    ' skeleton provides for new local files.
                    poXML.CreateXmlElement(psRegConfigFile, _
                        "/Qualanix/Register", "Key", sKey, True)
                End If
            End If

            Return (pbIsRegistered)
        Catch ex As Exception
            ' If the write fails after a successful check, this still returns True.
            Return (pbIsRegistered)
        End Try
    End Function

End Class
