Imports System.Web

''' <summary>
''' Generates machine-bound serial numbers and dated registration keys, then checks keys against a
''' local XML registration file or through an HTTP check against a remote server. In "BS" web mode
''' it also caches the result per day in application state, writes an expiry-banner script, emails a
''' report, and replaces the page when the site is unregistered. CheckRegOfBS is the web entry
''' point: it tries a passed key, then the remote server, then the keys stored in the config file,
''' and it reruns these checks only when the cached day marker differs from today's. Key validation
''' depends on a DES-encrypted timestamp in the config file: CheckKey refuses unless CheckTimeStamp
''' finds a stored stamp no later than now, and each successful check rewrites that stamp through
''' SetTimeStamp. The module-level fields (config paths, serial, expiry, registered flag) are shared
''' state that every entry point reads and overwrites.
''' </summary>
Module Mod_Register
    ''' <summary>
    ''' Hardware source codes for CreateSN; the numeric value of the source actually used is written
    ''' as one digit into the serial, and CreateKey reads that digit back.
    ''' </summary>
    Private Enum HardWareType
        Domain = 0
        HD = 1
        MAC = 2
        CPU = 4
        MB = 8
    End Enum
    ''' <summary>
    ''' Local XML path holding the Register keys and the stamp, fp, tips, ts and Msg nodes that the
    ''' methods below read and write.
    ''' </summary>
    Public psRegConfigFile As String = ""
    ''' <summary>
    ''' When non-empty, this is the remote check endpoint in CheckRegOfBS, the fallback key source
    ''' in GetKey and the message source in DisplayRegisterTips.
    ''' </summary>
    Public psRegConfigUrl As String = ""
    ''' <summary>
    ''' Serial used by CheckKey when no serial is passed, and sent to the remote check.
    ''' </summary>
    Friend psSN As String = ""
    ''' <summary>
    ''' Receives the decrypted key after a successful CheckKey.
    ''' </summary>
    Friend psKey As String = ""
    Friend pbIsRegistered As Boolean = False
    ''' <summary>
    ''' Expiry date written back by IsKey and CheckRegOfBS through their ByRef calls.
    ''' </summary>
    Friend psExpiredDate As String = ""
    ''' <summary>
    ''' DES key for the stored registration keys and for the timestamp.
    ''' </summary>
    Friend psRegSafeCode As String = "Qualanix.Reg"
    ''' <summary>
    ''' 购买授权URL
    ''' </summary>
    Public psBuyUrl As String = "http://sls.vendor.example/pay/alipay/sls/order.aspx"
    ''' <summary>
    ''' DES key used to encrypt the marker and serial in the remote request and in the buy link.
    ''' </summary>
    Friend psSlsKey As String = "Qualanix.SLS"
    ''' <summary>
    ''' 显示软件是否注册信息
    ''' </summary>
    ''' <param name="sKeyUrl">检测注册请求URL</param>
    ''' <param name="sMarker">标识符</param>
    ''' <param name="sSN">序列号</param>
    ''' <param name="sExpireDate">主机中保存的到期时间</param>
    ''' <param name="sBuyUrl">主机中保存的购买授权页URL</param>
    ''' <returns></returns>
    Public Function CheckRegisterFromWebServer(ByVal sKeyUrl As String, ByVal sMarker As String, ByVal sSN As String, ByRef sExpireDate As String, ByRef sBuyUrl As String) As Boolean
        ' Posts the encrypted marker and serial with the current time and reads the reply in one
        ' of three ways. A reply mentioning both "xml" and "Register" makes the method re-read
        ' keys from psRegConfigUrl through GetKey and check them locally. A reply of 16 or more
        ' characters is decrypted as a ';' list. Anything else leaves the result False.
        Try
            Dim bCheckResult As Boolean = False

            Dim sResult As String = ""
            Dim sCode As String = EnDesA(sMarker, psSlsKey), sEnSN As String = EnDesA(sSN, psSlsKey)
            sResult = HttpPostDataA(sKeyUrl, "code=" & sCode & "&sn=" & sEnSN & "&t=" & Now.ToString("yyyyMMddHHmmss"))
            If Not String.IsNullOrEmpty(sResult) Then
                ' IndexOf > 0 ignores a match at position 0, and And evaluates both tests.
                If sResult.IndexOf("xml") > 0 And sResult.IndexOf("Register") > 0 Then
                    bCheckResult = CheckKeys(GetKey(psRegConfigUrl), sExpireDate)
                ElseIf sResult.Length >= 16 Then
                    ' The decryption key is a fixed prefix plus today's MMdd, so a reply encrypted
                    ' on 5 March ("0305") decrypts only on that day.
                    Dim sDe As String = DeDesA(sResult, "Qualanix" & Today.ToString("MMdd"))
                    If Not String.IsNullOrEmpty(sDe) Then
                        ' Expected fields are marker;serial;expiry and an optional buy URL; a
                        ' two-field reply carries only the buy URL in its second field.
                        Dim sPre() As String = sDe.Split(";"), iMax As Integer = sPre.Length
                        If iMax >= 3 Then
                            If sPre(0) = sMarker And sPre(1) = sSN Then
                                If IsDate(sPre(2)) Then
                                    sExpireDate = DateTime.Parse(sPre(2)).ToString("yyyy-MM-dd")
                                    ' An expiry equal to today gives 0 and still counts; an expiry
                                    ' of yesterday gives -1 and fails.
                                    If DateDiff(DateInterval.Day, Today, DateTime.Parse(sExpireDate)) >= 0 Then
                                        bCheckResult = True
                                        ' Refreshing the stamp here lets later CheckKey calls pass
                                        ' CheckTimeStamp; within this module it is the only place
                                        ' a stamp is written without a prior CheckKey success.
                                        SetTimeStamp()
                                    End If
                                End If
                            End If
                            ' The buy URL is taken from a fourth field even when the marker or
                            ' serial does not match or the date has expired.
                            If iMax >= 4 Then sBuyUrl = sPre(3)
                        ElseIf iMax = 2 Then
                            sBuyUrl = sPre(1)
                        End If
                    End If
                End If
            End If

            ' In BS mode a success caches today's hashed date, so CheckRegOfBS skips rechecking
            ' for the rest of that day. The banner script is rewritten unless the tips node is
            ' "0".
            If psModel = "BS" Then
                If bCheckResult Then
                    System.Web.HttpContext.Current.Application.Lock()
                    System.Web.HttpContext.Current.Application("WebRegisterStatus") = EnDateHas(Now.ToString("yyyy-MM-dd"))
                    System.Web.HttpContext.Current.Application.UnLock()

                    Dim iExpireDate As Integer = DateDiff(DateInterval.Day, Today, DateTime.Parse(sExpireDate))
                    If poXML.GetXmlElement(psRegConfigFile, "/Qualanix/tips").Trim() <> "0" Then
                        RegisterExpireTips(psExpiredDate, iExpireDate)
                    End If
                End If
            End If

            Return bCheckResult
        Catch ex As Exception
            ' Any exception is reported through poEx.Show and the site is treated as unregistered.
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name(), "检测系统是否注册时出错！")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 获取注册码
    ''' </summary>
    ''' <param name="sConfigFile">注册文件，butnullorempty系统默认获取psRegConfigFile和psRegConfigUrl</param>
    ''' <returns></returns>
    Friend Function GetKey(Optional ByVal sConfigFile As String = "") As String
        ' An explicit file is read directly, without an existence check. Otherwise the local file
        ' is tried first and psRegConfigUrl only when that gives nothing. The text may hold
        ' several '|'-separated keys for CheckKeys, and errors yield "", which callers treat as no
        ' keys.
        Try
            If Not String.IsNullOrEmpty(sConfigFile) Then
                Return poXML.ReadXML(sConfigFile, "/Qualanix/Register").Trim()
            End If

            Dim sMsg As String = ""
            ' Only the local path is checked for existence; the URL is passed straight to ReadXML.
            If IO.File.Exists(psRegConfigFile) Then
                sMsg = poXML.ReadXML(psRegConfigFile, "/Qualanix/Register").Trim()
            End If
            If String.IsNullOrEmpty(sMsg) AndAlso Not String.IsNullOrEmpty(psRegConfigUrl) Then
                sMsg = poXML.ReadXML(psRegConfigUrl, "/Qualanix/Register").Trim()
            End If

            Return sMsg
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' 获取时间戳
    ''' </summary>
    Friend Function GetTimeStamp() As String
        ' Returns the still-encrypted stamp text, or "" when the node cannot be read.
        Try
            Return poXML.GetXmlElement(psRegConfigFile, "/Qualanix/stamp").Trim()
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' 设置时间戳
    ''' </summary>
    Friend Sub SetTimeStamp()
        Try
            ' Stores the current time, DES-encrypted with psRegSafeCode, under the root's stamp
            ' node. Failures are swallowed, so the previous stamp stays in place.
            Dim sTimeStamp As String = EnDesA(poEx.FmtDateTime(Now, True, "YYYY-MM-DD HH:NN:SS"), psRegSafeCode)
            poXML.SetXmlElement(psRegConfigFile, "/Qualanix", "stamp", sTimeStamp, True)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' 检测时间戳
    ''' </summary>
    Friend Function CheckTimeStamp() As Boolean
        ' True only when the stored stamp decrypts to a date that is not later than now, measured
        ' in minutes. With a stamp of 10:30 and a clock at 10:29 the difference is -1 and the
        ' check fails, so setting the clock back past the last success blocks every CheckKey. A
        ' missing stamp also gives False.
        Try
            Dim sTimeStamp As String = GetTimeStamp()
            If sTimeStamp <> "" Then
                Dim sNew As String = DeDesA(sTimeStamp, psRegSafeCode)
                If IsDate(sNew) AndAlso DateDiff(DateInterval.Minute, DateTime.Parse(sNew), Now) >= 0 Then
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 生成软件序列号
    ''' </summary>
    ''' <param name="iMach">计算机硬件信息(0：域名IIS、1：硬盘序列号、2：网卡MAC地址、4：CPU序列号和主机名、8：主板序列号)</param>
    ''' <param name="sID">计算机信息ID，如果为空则自动获取</param>
    ''' <param name="sMarker">标识符；用于加强不同客户序列号不同，用于加密MD5，如果为空则自动遍历查找</param>
    ''' <returns></returns>
    Friend Function CreateSN(Optional ByVal iMach As Short = 9, Optional ByVal sID As String = "", Optional ByVal sMarker As String = "") As String
        ' An explicit sID replaces the hardware lookup. Otherwise the chosen source is read, and
        ' an empty result falls back to board, disk, MAC, CPU plus host name, then the request
        ' host. After that come the host name alone and finally a fixed literal. The digit of the
        ' source actually used ends up in the serial.
        Try
            Dim sNote As String = ""
            Dim sSN As String = ""

            '获取标识符
            If Not String.IsNullOrEmpty(sMarker) Then psMarker = sMarker

            '获取计算机名
            Dim sHost As String = ""
            Try
                ' A failed host-name lookup leaves sHost empty instead of aborting.
                sHost = GetHostName()
            Catch ex As Exception
            End Try

            '获取计算机硬件信息
            Try
                If Not String.IsNullOrEmpty(sID) Then
                    sNote = sID
                Else
                    ' The default 9 matches no Case, so it goes straight into the fallback chain;
                    ' with a board ID present the serial then carries 8.
                    Dim iType As HardWareType = iMach
                    Select Case iType
                        Case HardWareType.Domain
                            ' For the Domain source the lower-cased request host itself is
                            ' returned as the serial, unhashed. This needs a live HttpContext.
                            sNote = HttpContext.Current.Request.Url.Host.ToString().ToLower().Trim()
                            If Not String.IsNullOrEmpty(sNote) Then
                                Return sNote
                            End If
                        Case HardWareType.CPU
                            sNote = GetCPUID() & sHost
                        Case HardWareType.MB
                            sNote = GetMBID()
                        Case HardWareType.HD
                            sNote = GetHDDID()
                        Case HardWareType.MAC
                            sNote = GetMac()
                    End Select
                    ' iMach is updated at each fallback step so the embedded digit names the
                    ' source used. The final request-host step keeps the previous digit.
                    If String.IsNullOrEmpty(sNote) Then
                        iMach = HardWareType.MB
                        sNote = GetMBID()
                        If String.IsNullOrEmpty(sNote) Then
                            iMach = HardWareType.HD
                            sNote = GetHDDID()
                        End If
                        If String.IsNullOrEmpty(sNote) Then
                            iMach = HardWareType.MAC
                            sNote = GetMac()
                        End If
                        If String.IsNullOrEmpty(sNote) Then
                            iMach = HardWareType.CPU
                            sNote = GetCPUID() & sHost
                        End If
                        If String.IsNullOrEmpty(sNote) Then
                            sNote = HttpContext.Current.Request.Url.Host.ToString().ToLower().Trim()
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try

            '默认设置
            If String.IsNullOrEmpty(sNote) Then sNote = sHost
            ' A fixed literal keeps the hash input non-empty when every source and the host name
            ' failed.
            If String.IsNullOrEmpty(sNote) Then sNote = "Qualanix.UMP.2018"

            '生成注册序列号
            sSN = MD5(MD5(psMarker & "." & MD5(sNote, "MD5", 16)))
            ' The serial is 8 + 8 + 8 + 8 characters joined by '-'. Its groups are hash characters
            ' 17–24, then 1–7 plus the source digit, then 25–32, then 9–16 (for a hash of at least
            ' 32 characters). The digit therefore sits at serial position 17, where CreateKey
            ' reads it.
            Return Mid(sSN, 17, 8) & "-" & Mid(sSN, 1, 7) & iMach.ToString() & "-" & Mid(sSN, 25, 8) & "-" & Mid(sSN, 9, 8)
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name(), "生成序列号时出错")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' 生成软注册码
    ''' </summary>
    ''' <param name="sMarker">标识符</param>
    ''' <param name="sSN">序列号</param>
    ''' <param name="sStartDate">起始日期</param>
    ''' <param name="sEndDate">结束日期</param>
    ''' <param name="iMach">机器位，业务要求，由开发者指定，用于区分客户，16进制，1位</param>
    ''' <returns></returns>
    Private Function CreateKey(ByVal sMarker As String, ByVal sSN As String, ByVal sStartDate As String, ByVal sEndDate As String, Optional ByVal iMach As Short = 0) As String
        ' Builds a 44-character key of five 8-character groups separated by '-'. Each of the first
        ' four groups holds 2 characters of the encoded start date, 4 of the hash and 2 of the
        ' encoded end date. The fifth holds the machine digit plus hash characters 18–24, so hash
        ' character 17 is replaced. CheckKey expects the stored key DES-encrypted with
        ' psRegSafeCode, so a key produced here must be encrypted before it is stored.
        Dim sRegKey As String = ""
        Try
            Dim sKey As String = "", sMach As String = ""
            ' A marker starting with "WebSite" forces digit "0", matching Domain serials;
            ' otherwise the digit comes from serial position 17.
            If sMarker.Substring(0, 7) = "WebSite" Then
                sMach = "0"
            Else
                sMach = Mid(sSN, 17, 1)
            End If
            ' The encoded date strings, not the plain dates, feed the hash, and only their first 8
            ' characters are spread into the key.
            sStartDate = EnStartOrEndDate(sStartDate, 0)
            sEndDate = EnStartOrEndDate(sEndDate, 1)
            sKey = Mid(MD5(MD5(sMarker & "-" & sSN & "-" & sStartDate & "-" & sEndDate)), 5, 24)
            sRegKey = Mid(sStartDate, 1, 2) & Mid(sKey, 1, 4) & Mid(sEndDate, 1, 2) & "-" & Mid(sStartDate, 3, 2) & Mid(sKey, 5, 4) & Mid(sEndDate, 3, 2) & _
                      "-" & Mid(sStartDate, 5, 2) & Mid(sKey, 9, 4) & Mid(sEndDate, 5, 2) & "-" & Mid(sStartDate, 7, 2) & Mid(sKey, 13, 4) & Mid(sEndDate, 7, 2) & _
                      "-" & sMach & Mid(sKey, 18, 7)
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name(), "生成注册码时出错")
            sRegKey = ""
        End Try
        Return sRegKey
    End Function
    ''' <summary>
    ''' 检测注册码是否正确
    ''' </summary>
    ''' <param name="sKey">注册码</param>
    ''' <param name="sExpiredDate">到期时间</param>
    ''' <param name="sSN">序列号</param>
    ''' <returns></returns>
    Friend Function CheckKey(ByVal sKey As String, ByRef sExpiredDate As String, Optional ByVal sSN As String = "") As Boolean
        ' Decrypts the key and recomputes the 24-character hash from psMarker, the serial and the
        ' encoded dates taken back out of the key. It then compares that hash with the hash
        ' characters embedded in the key and requires the decoded end date to be today or later.
        Dim bReg As Boolean = False
        Try
            ' Without a valid timestamp no key is accepted, whatever its content.
            If Not CheckTimeStamp() Then
                Return False
            End If

            Dim sMach As String = "", sExpired As String = "", sStartPwd As String = "", sStart As String = "", sEndPwd As String = ""
            Dim sEnd As String = "", sKeys As String = "", sPre As String = "", sRight As String = ""
            Dim sTemp As String = "", sDateTime As String = ""
            If String.IsNullOrEmpty(sSN) Then sSN = psSN
            sKey = DeDesA(sKey, psRegSafeCode)
            ' 44 is the exact length CreateKey produces: 4 groups × 8 + 4 dashes + 8.
            If Len(sKey) < 44 Then Return False
            sMach = Mid(sKey, 37, 1)
            sStartPwd = GetDatePwdFromKey(sKey, 0)
            '取未解密的,为生成SN_KEY时，用作获取sKey
            sStart = DeStartOrEndDate(sStartPwd, 0)
            sEndPwd = GetDatePwdFromKey(sKey, 1)
            sEnd = DeStartOrEndDate(sEndPwd, 1)
            ' Uses the shared psMarker rather than a parameter, so callers must set the marker
            ' first, as IsKey and CreateSN do.
            sTemp = psMarker & "-" & sSN & "-" & sStartPwd & "-" & sEndPwd
            sTemp = Mid(MD5(MD5(sTemp)), 5, 24)
            ' Hash character 17 is replaced by the key's machine digit, mirroring CreateKey.
            sKeys = Mid(sTemp, 1, 16) & sMach & Mid(sTemp, 18, 7)
            ' Key positions 3–6, 12–15, 21–24 and 30–33 hold the hash parts, 37 holds the machine
            ' digit and 38–44 hold the tail.
            sPre = Mid(sKey, 3, 4) & Mid(sKey, 12, 4) & Mid(sKey, 21, 4) & Mid(sKey, 30, 4) & sMach & Mid(sKey, 38, 7)
            ' An end date equal to today gives 0 and passes.
            If sKeys = sPre And IsDate(sEnd) AndAlso DateDiff("d", poEx.FmtDate(Today, True, "YYYY-MM-DD"), poEx.FmtDate(sEnd, False, "YYYY-MM-DD")) >= 0 Then
                ' On success the decrypted key and end date are exported and the stamp is
                ' refreshed for the next check.
                psKey = sKey : sExpiredDate = sEnd
                SetTimeStamp()
                bReg = True
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name(), "检测注册码是否正确，且在有效期内时出错", , False)
            Return False
        End Try
        Return bReg
    End Function
    ''' <summary>
    ''' 检测多个注册码是否正确，只要有一个正确就返回True
    ''' </summary>
    ''' <param name="sKeys">注册码列表</param>
    ''' <param name="sExpiredDate">到期时间</param>
    ''' <returns></returns>
    Friend Function CheckKeys(ByVal sKeys As String, ByRef sExpiredDate As String) As Boolean
        ' Splits the list on '|', trims each entry and skips blanks; the first valid key wins and
        ' sets the expiry. An empty list gives False.
        Try
            If sKeys <> "" Then
                Dim sItems() As String = sKeys.Split("|")
                For i As Integer = 0 To sItems.Length - 1
                    Dim sItem As String = sItems(i).Trim()
                    If Not String.IsNullOrEmpty(sItem) Then
                        If CheckKey(sItem, sExpiredDate) Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name(), "检测注册码是否正确，且在有效期内时出错", , False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 检测SN序列号是正确
    ''' </summary>
    ''' <param name="sMark">标识符</param>
    ''' <param name="sSN">序列号</param>
    ''' <param name="sKey">注册码</param>
    ''' <returns></returns>
    Public Function IsKey(Optional ByVal sMark As String = "", Optional ByVal sSN As String = "", Optional ByVal sKey As String = "") As Boolean
        ' An empty marker keeps the current psMarker, an empty serial falls back to psSN inside
        ' CheckKey, and the expiry is written to psExpiredDate. Without a key the result is False.
        Try
            If Not String.IsNullOrEmpty(sMark) Then psMarker = sMark
            If Not String.IsNullOrEmpty(sKey) Then
                Return CheckKey(sKey, psExpiredDate, sSN)
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' B/S模式下检测软件是否注册
    ''' </summary>
    Friend Sub CheckRegOfBS(Optional ByVal sKey As String = "", Optional ByVal bShowException As Boolean = False)
        ' Does the full check only when the cached WebRegisterStatus differs from today's hashed
        ' date. That happens on the first request of each day, and on every request after a
        ' failure, because a failure clears the cache.
        Try
            Dim sNewDate As String = EnDateHas(Now.ToString("yyyy-MM-dd"))
            Dim sOldDate As String = HttpContext.Current.Application("WebRegisterStatus").ToString()
            Dim sLastDate As String = sNewDate
            If sNewDate <> sOldDate Then
                Dim iExpireDate As Integer = -1
                Dim sDomain As String = HttpContext.Current.Request.Url.Host.ToString().ToLower()

                ' Reset first so a stale True from an earlier day cannot survive.
                pbIsRegistered = False

                ' Checks run in a fixed order. A passed key is tried first, and the remote result
                ' then replaces it whenever psRegConfigUrl is set. Keys in the local file are
                ' tried only if the site is still unregistered.
                If Not String.IsNullOrEmpty(sKey) Then
                    pbIsRegistered = CheckKey(sKey, psExpiredDate)
                End If
                If Not String.IsNullOrEmpty(psRegConfigUrl) Then
                    pbIsRegistered = CheckRegisterFromWebServer(psRegConfigUrl, psMarker, psSN, psExpiredDate, psBuyUrl)
                    pbInitState = pbIsRegistered
                End If
                If Not pbIsRegistered Then
                    sKey = GetKey(psRegConfigFile)
                    If Not String.IsNullOrEmpty(sKey) Then
                        pbIsRegistered = CheckKeys(sKey, psExpiredDate)
                    End If

                    If pbIsRegistered And IsDate(psExpiredDate) Then
                        iExpireDate = DateDiff(DateInterval.Day, Today, DateTime.Parse(psExpiredDate))
                        Dim sHeader As String = "", sToMail As String = "", sFingerPrint As String = "", sMsg As String = ""
                        sFingerPrint = poXML.GetXmlElement(psRegConfigFile, "/Qualanix/fp").Trim()
                        ' The fp node stores the hashed day of the last mail, so at most one mail
                        ' goes out per day. The warning fires when 7 or fewer days remain; for
                        ' example, an expiry 5 days away sends one mail that day.
                        If iExpireDate <= 7 AndAlso sLastDate <> sFingerPrint Then
                            ' fp is written before sending, so a failed send is not retried the
                            ' same day.
                            poXML.SetXmlElement(psRegConfigFile, "/Qualanix/fp", "", sLastDate)
                            sMsg = "<p>网站到期时间：" & psExpiredDate & "</p>"
                            sMsg = sMsg & "<p>网站域名：" & sDomain & "</p>"
                            sMsg = sMsg & "<p>标识符：" & psMarker & "</p>"
                            sMsg = sMsg & "<p>序列号：" & psSN & "</p>"
                            sMsg = sMsg & "<p>计算机名：" & GetHostName() & "</p>"
                            sMsg = sMsg & "<p>主板序列号：" & GetMBID() & "</p>"
                            sMsg = sMsg & "<p>CPU序列号：" & GetCPUID() & "</p>"
                            sMsg = sMsg & "<p>硬盘序列号：" & GetHDDID() & "</p>"
                            sMsg = sMsg & "<p>网卡MAC地址：" & GetMac() & "</p>"
                            sMsg = sMsg & "<p>服务器IP：" & HttpContext.Current.Request.ServerVariables.Get("Local_Addr").ToString() & "</p>"
                            sMsg = sMsg & "<p>客户端IP：" & HttpContext.Current.Request.ServerVariables.Get("REMOTE_ADDR").ToString() & "</p>"
                            sMsg = sMsg & "<p>访问时间：" & poEx.FmtDateTime("", True, "YYYY-MM-DD HH:NN:SS") & "</p>"
                            NotRegSendMail("网站注册提示", sMsg)
                        End If
                    End If
                End If

                ' A success caches today's hashed date and refreshes the banner script unless the
                ' tips node is "0".
                If pbIsRegistered Then
                    System.Web.HttpContext.Current.Application.Lock()
                    System.Web.HttpContext.Current.Application("WebRegisterStatus") = sNewDate
                    System.Web.HttpContext.Current.Application.UnLock()

                    If poXML.GetXmlElement(psRegConfigFile, "/Qualanix/tips").Trim() <> "0" Then
                        RegisterExpireTips(psExpiredDate, iExpireDate)
                    End If
                Else
                    ' An empty cache forces a recheck on every request until registration
                    ' succeeds.
                    System.Web.HttpContext.Current.Application.Lock()
                    System.Web.HttpContext.Current.Application("WebRegisterStatus") = ""
                    System.Web.HttpContext.Current.Application.UnLock()
                    Dim sHeader As String = "", sToMail As String = "", sFingerPrint As String = "", sMsg As String = ""
                    sFingerPrint = poXML.GetXmlElement(psRegConfigFile, "/Qualanix/fp").Trim()
                    If sLastDate <> sFingerPrint Then
                        poXML.SetXmlElement(psRegConfigFile, "/Qualanix/fp", "", sLastDate)
                        sMsg = "<p>网站未注册</p>"
                        sMsg = sMsg & "<p>网站域名：" & sDomain & "</p>"
                        sMsg = sMsg & "<p>标识符：" & psMarker & "</p>"
                        sMsg = sMsg & "<p>序列号：" & psSN & "</p>"
                        sMsg = sMsg & "<p>计算机名：" & GetHostName() & "</p>"
                        sMsg = sMsg & "<p>主板序列号：" & GetMBID() & "</p>"
                        sMsg = sMsg & "<p>CPU序列号：" & GetCPUID() & "</p>"
                        sMsg = sMsg & "<p>硬盘序列号：" & GetHDDID() & "</p>"
                        sMsg = sMsg & "<p>网卡MAC地址：" & GetMac() & "</p>"
                        sMsg = sMsg & "<p>服务器IP：" & HttpContext.Current.Request.ServerVariables.Get("Local_Addr").ToString() & "</p>"
                        sMsg = sMsg & "<p>客户端IP：" & HttpContext.Current.Request.ServerVariables.Get("REMOTE_ADDR").ToString() & "</p>"
                        sMsg = sMsg & "<p>访问时间：" & poEx.FmtDateTime("", True, "YYYY-MM-DD HH:NN:SS") & "</p>"
                        NotRegSendMail("网站注册提示", sMsg)
                    End If

                    ' Writes the registration page and ends the response, so the requested page is
                    ' not served.
                    DisplayRegisterTips()
                End If
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name(), "显示提示信息时出错", , bShowException)
        End Try
    End Sub
    Friend Sub NotRegSendMail(ByVal sSubject As String, ByVal sMsg As String)
        ' SMTP host, account, password and recipient name are stored DES-encrypted with sPwd and
        ' passed through DeCrypt1 after decryption.
        Try
            Dim sPwd As String = "<MAIL_CIPHER_KEY>"
            Dim sHost As String = DeCrypt1(DeDesA("<ENCRYPTED_SMTP_HOST>", sPwd))
            Dim iPort As Integer = 25
            Dim sAccount As String = DeCrypt1(DeDesA("<ENCRYPTED_SMTP_ACCOUNT>", sPwd))
            Dim sPassword As String = DeCrypt1(DeDesA("<ENCRYPTED_SMTP_PASSWORD>", sPwd))
            Dim sName As String = DeCrypt1(DeDesA("<ENCRYPTED_SMTP_TO_NAME>", sPwd))
            ' A failed timestamp check adds a red warning line to the top of the body.
            If Not CheckTimeStamp Then sMsg = "<p style='color:#f00;'>【可能存在破解行为】 </p>" & sMsg
            '发邮件
            Dim sSvr As String = poXML.GetXmlElement(psRegConfigFile, "/Qualanix/ts").Trim()
            Dim sHas As String = ""
            ' When the ts node is set, an HTTP relay is tried first. SMTP is used when the relay
            ' is not tried or its lower-cased reply is not "true", and all errors are swallowed.
            If Not String.IsNullOrEmpty(sSvr) Then
                sHas = HttpPostData("http://ts.vendor.example/mail/transfer.aspx", "tid=<TRANSFER_TID>" & "&toaddress=alerts@vendor.example" & "&html=1" & "&subject=" & sSubject & "&body=" & sMsg).ToLower()
            End If
            If sHas <> "true" Then
                ' The account is used as the sender address.
                SendMailA(sHost, iPort, sAccount, sPassword, sAccount, "网站注册", sName, "", "", sSubject, sMsg)
            End If
        Catch ex As Exception
        End Try
    End Sub
#Region "提示"
    ''' <summary>
    ''' Writes js/regtips.js under the application path. Fewer than 7 days left produces a red
    ''' banner with the expiry date and a close function; otherwise only an empty variable is
    ''' written, so pages that include the script show nothing. With exactly 7 days left
    ''' CheckRegOfBS still mails, but no banner appears.
    ''' </summary>
    Private Sub RegisterExpireTips(ByVal sExpiredDate As String, ByVal iExpireDate As Integer)
        Try
            Dim sPath As String = poEx.FmtPath(poEx.AppPath() & "\js", "\")
            If Not IO.Directory.Exists(sPath) Then IO.Directory.CreateDirectory(sPath)
            Dim sFile As String = poEx.FmtPath(sPath & "\regtips.js", "\")
            Try
                If iExpireDate < 7 Then
                    ' WriteAllText truncates the old script first; each later line is appended.
                    IO.File.WriteAllText(sFile, "var vLayerHtml = '<div align=""center"" style=""position:absolute;z-index:100;width:100%;"">';" & vbCrLf)
                    IO.File.AppendAllText(sFile, "vLayerHtml = vLayerHtml + '<div id=""reglayer"" style=""height:30px;background-color:#f00;border:1px solid #ff0;"">';" & vbCrLf)
                    IO.File.AppendAllText(sFile, "vLayerHtml = vLayerHtml + '<div style=""text-align:center;color:#fff;line-height:30px;vertical-align:middle;"">';" & vbCrLf)
                    IO.File.AppendAllText(sFile, "vLayerHtml = vLayerHtml + '<span>本平台【" & sExpiredDate & "】就要到期了，请联系开发商续期！</span>';" & vbCrLf)
                    IO.File.AppendAllText(sFile, "vLayerHtml = vLayerHtml + '<span>&nbsp;&nbsp;Email:&nbsp;<a style=""color:#fff;"" title=""发邮件给我们"" href=""mailto:support@vendor.example"">support@vendor.example</a>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span>';" & vbCrLf)
                    IO.File.AppendAllText(sFile, "vLayerHtml = vLayerHtml + '<span title=""关闭"" style=""color:000;background-color:#900;cursor:pointer;font-size:16px;"" onclick=""CloseRegLayer()"">&nbsp;×&nbsp;</span>';" & vbCrLf)
                    IO.File.AppendAllText(sFile, "vLayerHtml = vLayerHtml + '</div>';" & vbCrLf)
                    IO.File.AppendAllText(sFile, "vLayerHtml = vLayerHtml + '</div>';" & vbCrLf)
                    IO.File.AppendAllText(sFile, "vLayerHtml = vLayerHtml + '</div>';" & vbCrLf)
                    IO.File.AppendAllText(sFile, "document.write(vLayerHtml);" & vbCrLf)
                    IO.File.AppendAllText(sFile, "function CloseRegLayer(){" & vbCrLf)
                    IO.File.AppendAllText(sFile, "document.getElementById(""reglayer"").style.display=""none"";" & vbCrLf)
                    IO.File.AppendAllText(sFile, "}" & vbCrLf)
                Else
                    IO.File.WriteAllText(sFile, "var vLayerHtml = '';")
                End If
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "显示提示信息时出错", , False)
            End Try
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "显示提示信息时出错", , False)
        End Try
    End Sub
    ''' <summary>
    ''' Texts come from psRegConfigUrl when it is set, otherwise from the local file. Each Msg node
    ''' overrides its default, and a blank value keeps the default. The page replaces the whole
    ''' response.
    ''' </summary>
    Private Sub DisplayRegisterTips(Optional ByVal bShowException As Boolean = False)
        Try
            Dim sTitle As String = "系统注册提示", sMsg1 As String = "注册提示:", sMsg2 As String = "您的注册码不正确或已过有效期，请联系开发商注册！"
            Dim sQQ As String = "123456789", sEmail As String = "support@vendor.example", sHref As String = ""
            ' The buy link carries the marker and serial encrypted exactly as in the remote check
            ' request.
            Dim sBuyUrl As String = psBuyUrl + "?code=" & EnDesA(psMarker, psSlsKey) & "&sn=" & EnDesA(psSN, psSlsKey)
            Dim sUrl As String = ""
            If Not String.IsNullOrEmpty(psRegConfigUrl) Then
                sUrl = psRegConfigUrl
            Else
                sUrl = psRegConfigFile
            End If
            '标题
            sHref = poXML.GetXmlElement(sUrl, "/Qualanix/Msg/Title", sTitle).Trim()
            If sHref <> "" Then sTitle = sHref
            '提示信息
            sHref = poXML.GetXmlElement(sUrl, "/Qualanix/Msg/Msg1", sMsg1).Trim()
            If sHref <> "" Then sMsg1 = sHref
            sHref = poXML.GetXmlElement(sUrl, "/Qualanix/Msg/Msg2", sMsg2).Trim()
            If sHref <> "" Then sMsg2 = sHref
            sHref = poXML.GetXmlElement(sUrl, "/Qualanix/Msg/QQ", sQQ).Trim()
            If sHref <> "" Then sQQ = sHref
            sHref = poXML.GetXmlElement(sUrl, "/Qualanix/Msg/Email", sEmail).Trim()
            If sHref <> "" Then sEmail = sHref
            '页面
            System.Web.HttpContext.Current.Response.Write("<!DOCTYPE html>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<html lang=""zh-CN"" xml:lang=""zh-CN"">" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<head>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<meta http-equiv='Content-Type' content='text/html; charset=utf-8' />" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<title>" & sTitle & "</title>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("</head>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<body>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<div style='position:absolute;left:0px;top:0px;width:100%;height:100%;background-color:#fff;font-size:13px;'>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<center>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<div style='margin-top:100px;width:500px;text-align:left;border:0px;color:#333;'>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<fieldset><legend><span style='color:#f00;font-weight:bold;'>&nbsp;" & sMsg1 & "&nbsp;</span></legend>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<div style='clear:both;overflow:hidden;height:15px;'></div>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<div style='float:left;width:480px;text-align:left;text-indent:1em;'>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<p>" & sMsg2 & "</p>" & vbCrLf)
            ' The serial is present in the page source but hidden from view.
            System.Web.HttpContext.Current.Response.Write("<p style='visibility:hidden;'>来自:&nbsp;&nbsp;" & psSN & "</p>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<p>腾讯QQ:&nbsp;&nbsp;<a target='_blank' href='http://wpa.qq.com/msgrd?v=3&uin=" & sQQ & "&menu=yes' title='点击发信息给我'>" & sQQ & "</a></p>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<p>Email:&nbsp;&nbsp;<a target='_blank' href='mailto:" & sEmail & "' title='点击发邮件给我'>" & sEmail & "</a></p>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<p>申请授权:&nbsp;&nbsp;<a target='_blank' href='" & sBuyUrl & "' title='点击购买授权'>购买授权</a></p>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("</div>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("<div style='clear:both;overflow:hidden;height:15px;'></div>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("</fieldset>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("</div>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("</center>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("</div>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("</body>" & vbCrLf)
            System.Web.HttpContext.Current.Response.Write("</html>" & vbCrLf)
            ' Ends the request so nothing after the registration page is sent.
            System.Web.HttpContext.Current.Response.End()
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "显示提示信息时出错", , bShowException)
        End Try
    End Sub
#End Region
End Module
