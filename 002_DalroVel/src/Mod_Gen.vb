' Gathers shared helpers for string checks, SMTP mail, WMI lookups of machine identifiers and HTTP
' POST calls. Every routine catches its own exceptions and passes them to the module-level poEx
' object with the current method name and a message. It then returns a neutral value ("" or False)
' instead of throwing, so callers check the return value rather than catching. The optional
' bShowException and bSaveException flags are only forwarded to poEx.Show. SendMailA calls the
' private IsMailAddress on each recipient before anything is sent.
Imports System.Net
Imports System.Net.Mail
Imports System.IO
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text

Module Mod_Gen
    '**************************************************************************************************
    '***********************************        ***********************************************
    '数据转换函数集，包括加密、编码、解码、加密、解密、Ascii码与字符互相转换、数值字符串和数值转换等一系列函数
    '***********************************        ***********************************************
    '**************************************************************************************************

    '异常
    Public Const psTitle As String = "Qualanix General Class"
    ''' <summary>
    ''' Single shared reporter used by every Catch block in this module, so any change to its Show
    ''' signature touches every method here.
    ''' </summary>
    Public poEx As New QualanixException("GF")
    Public poXML As New QualanixXML
    Friend Const psSaveCode As String = "Qualanix.GF.2014"   '保存注册信息的REG项名字

    '备注：../表示上层目录名，./表示当前目录名

    '初始化相关变量
    Friend pbInitState As Boolean = False 'Public.ini文件初始化状态标识
    Friend psModel As String = ""    '软件模块

    '注册相关
    Friend psRegisterFormCaption As String = psTitle & " - Register" '注册窗体标题，非注册状态
#Region "通用模块，含初始化、API、常用小函数等"

    '功能：反转一个字符串
    '返回：返回反转后的字符串
    '例如：原string为abc，执行函数后变为cba
    Public Function StringReverseA(ByVal sStr As String, Optional ByVal bShowException As Boolean = False) As String
        ' The result starts empty and each character is prepended, so "abc" goes "a", "ba", "cba".
        ' Every step builds a new string. A Nothing argument throws on .Length, is reported, and
        ' the function returns "".
        StringReverseA = ""
        Try
            For i = 0 To sStr.Length - 1
                StringReverseA = sStr.Substring(i, 1) & StringReverseA
            Next i
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "字符串反转时出错", "", bShowException, True)
            StringReverseA = ""
        End Try
    End Function

    '功能：检测一个字符串中是否包含指定字符中的任一字符。
    '参数：sStr是要被测试的字符串，里面可以包含多个字符；sIncludeStr是要用来测试的多个字符，一般为一个字符串。如：检测abcd中是否包含ftb,则sStr为abcd，sIncludeStr为ftb
    '返回：布尔型，包含为True，不包函为False。
    '修改：2013-06-25
    Public Function IsIncludeAnyCharsA(ByVal sStr As String, ByVal sIncludeStr As String, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            ' In VB a Nothing string compares equal to "", so Nothing inputs also return False
            ' rather than reaching the loop.
            If sStr = "" Or sIncludeStr = "" Then Return False
            For i = 0 To sIncludeStr.Length - 1
                ' Each character of sIncludeStr is looked up separately in sStr. For "abcd" and
                ' "ftb", f and t are not found and b is found at index 1, so the result is True.
                If sStr.IndexOf(sIncludeStr.Substring(i, 1), 0) >= 0 Then Return True
            Next
            Return False
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "检测字符串中是否包含指定字符中的任一字符时出错", "", bShowException, True)
            Return False
        End Try
    End Function

    '功能：判断是否本地盘完整路径，如：F:\test
    Public Function IsLocalFile(ByVal sFile As String) As Boolean
        Try
            ' Nothing also counts as "" here, so it returns False without an exception.
            If sFile = "" Then Return False '路径不能为空
            ' Any existing file is accepted at once, whatever its format, so an existing relative
            ' path also returns True.
            If System.IO.File.Exists(sFile) Then Return True
            Dim sDrive As String = sFile.Substring(0, 1).ToUpper '第1位是驱动器盘号
            ' The first character must be a letter A to Z after upper-casing; digits and
            ' punctuation fail here.
            If "A" > sDrive Or "Z" < sDrive Then Return False '驱动器盘号错误
            ' The colon must be the second character and a backslash must appear somewhere.
            ' "F:\test" passes even if it does not exist, while "F:test" fails for lack of a
            ' backslash.
            If sFile.IndexOf(":") = 1 And sFile.IndexOf("\") > 0 Then Return True
            Return False
        Catch
            Return False
        End Try
    End Function

    '功能：判断邮件地址
    Private Function IsMailAddress(ByVal sEmail As String, Optional ByVal bShowException As Boolean = False) As Boolean
        ' The pattern is anchored only at the end, so any text may precede the matched part. A
        ' leading space or a local part longer than ten characters still matches on its last 2 to
        ' 10 characters, but a trailing space fails the $ anchor.
        Dim sFormat As String = "([\.a-zA-Z0-9_-]){2,10}@([a-zA-Z0-9_-])+(\.([a-zA-Z0-9-])+){1,4}$"
        Try
            Return System.Text.RegularExpressions.Regex.IsMatch(sEmail, sFormat)
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "判断邮件地址时出错", "", bShowException, True)
            Return False
        End Try
    End Function

    '功能：发送邮件
    '返回：成功发送返回"$True$"，发送出错返回"$False$"，参数错误返回错误原因
    Public Function SendMailA(ByVal sSmtpHost As String, ByVal iSmtpPort As UInt32, ByVal sSmtpAccount As String, ByVal sSmtpPassword As String, ByVal sFromAddress As String, ByVal sFromName As String, ByVal sToAddress As String, ByVal sBCCAddress As String, ByVal sCCAddress As String, ByVal sSubject As String, ByVal sBody As String, Optional ByVal sAttachments As String = "", Optional ByVal iCode As Int32 = 65001, Optional ByVal iPriority As UInt32 = 0, Optional ByVal bIsHTML As Boolean = False, Optional ByVal bEnableSSL As Boolean = False, Optional ByVal bReturnReceipt As Boolean = False, Optional ByVal bShieldHead As Boolean = False, Optional ByVal bUseDefaultCredentials As Boolean = True, Optional ByVal bShowException As Boolean = False, Optional ByVal bSaveException As Boolean = False) As String
        'iCode：65001 服务器unicode编码，其他 简体中文
        'iPriority：邮件优先级，0 普通，1 低，2 高
        'bIsHTML：邮件内容是否使用HTML
        'bEnableSSL：是否启用SSL加密连接
        'bReturnReceipt：是否需要回执
        'bShieldHead：是否屏蔽HEAD信息
        'bUseDefaultCredentials：是否使用登录信息安全验证，即用outlook登录用户名和密码发邮件，如果进行安全验证，则必须提供用户名密码，否则无法通过验证。
        Dim mMail As New MailMessage()
        Dim mSmtp As New SmtpClient()
        ' Three kinds of result come back: "$True$" after a send, "$False$" after an exception,
        ' and otherwise a readable reason from the checks below.
        SendMailA = ""
        Try
            ' Trim on a Nothing argument throws, which is caught and yields "$False$" rather than
            ' a reason text.
            sSmtpHost = sSmtpHost.Trim
            sSmtpAccount = sSmtpAccount.Trim
            sSmtpPassword = sSmtpPassword.Trim
            sFromAddress = sFromAddress.Trim
            If sSmtpHost = "" Then SendMailA = "SMTP服务器地址不能为空" : Exit Function
            ' The port is unsigned, so this only catches 0, which becomes 25.
            If iSmtpPort <= 0 Then iSmtpPort = 25
            ' The account and the sender fill in for each other. An empty account takes the
            ' sender, then an empty sender takes the account, so only when both are empty does the
            ' call fail.
            If sSmtpAccount = "" Then sSmtpAccount = sFromAddress
            If sSmtpAccount = "" Then SendMailA = "SMTP帐户不能为空" : Exit Function
            ' The password is required even when bUseDefaultCredentials is False and it is never
            ' used.
            If sSmtpPassword = "" Then SendMailA = "SMTP帐户密码不能为空" : Exit Function
            If sFromAddress = "" Then sFromAddress = sSmtpAccount
            If sFromAddress = "" Then SendMailA = "发件人不能为空" : Exit Function


            ' iCode is a code page number; 65001 is UTF-8. An unknown number makes GetEncoding
            ' throw, ending in "$False$". The same encoding is reused for the subject and the
            ' body.
            mMail.From = New MailAddress(sFromAddress, sFromName, Encoding.GetEncoding(iCode)) '发件人
            '收件人地址
            sToAddress = sToAddress.Replace(",", ";")
            Dim arr() As String = sToAddress.Split(";")
            For i = 0 To arr.GetUpperBound(0)
                If IsMailAddress(arr(i)) Then
                    mMail.To.Add(arr(i))
                Else
                    If arr(i).Trim <> "" Then
                        SendMailA = "收件人地址(" & arr(i) & ")无效"
                        Exit Function
                    End If
                End If
            Next
            '密件抄送地址
            If sBCCAddress.Trim <> "" Then
                sBCCAddress = sBCCAddress.Replace(",", ";")
                arr = sBCCAddress.Split(";")
                For i = 0 To arr.GetUpperBound(0)
                    If IsMailAddress(arr(i)) Then
                        mMail.Bcc.Add(arr(i))
                    Else
                        If arr(i).Trim <> "" Then
                            SendMailA = "密送地址(" & arr(i) & ")无效"
                            Exit Function
                        End If
                    End If
                Next
            End If
            '抄送地址
            If sCCAddress.Trim <> "" Then
                sCCAddress = sCCAddress.Replace(",", ";")
                arr = sCCAddress.Split(";")
                For i = 0 To arr.GetUpperBound(0)
                    If IsMailAddress(arr(i)) Then
                        mMail.CC.Add(arr(i))
                    Else
                        If arr(i).Trim <> "" Then
                            SendMailA = "抄送地址(" & arr(i) & ")无效"
                            Exit Function
                        End If
                    End If
                Next
            End If

            ' 邮件标题
            mMail.Subject = sSubject
            '邮件标题编码
            mMail.SubjectEncoding = Encoding.GetEncoding(iCode)
            ' 邮件内容
            mMail.Body = sBody
            ' 邮件内容编码
            mMail.BodyEncoding = Encoding.GetEncoding(iCode)

            '邮件附件
            If sAttachments.Trim <> "" Then
                ' Each non-blank piece must name an existing file, or nothing is sent. Attachments
                ' opened here hold their files until the Finally block disposes them.
                sAttachments = sAttachments.Replace(",", ";")
                arr = sAttachments.Split(";")
                For i = 0 To arr.GetUpperBound(0)
                    If System.IO.File.Exists(arr(i)) Then
                        mMail.Attachments.Add(New Attachment(arr(i)))
                    Else
                        If arr(i).Trim <> "" Then
                            SendMailA = "附件文件(" & arr(i) & ")不存在"
                            Exit Function
                        End If
                    End If
                Next
            End If

            '优先级
            mMail.Priority = iPriority
            ' 是否为html格式
            mMail.IsBodyHtml = bIsHTML
            ' 发送邮件的服务器
            mSmtp.Host = sSmtpHost
            ' 服务器端口
            mSmtp.Port = iSmtpPort
            ' 是此使用安全加密连接ssl
            mSmtp.EnableSsl = bEnableSSL
            ' Setting UseDefaultCredentials first and then assigning Credentials leaves the
            ' explicit account and password in use. In the other branch no credentials are
            ' assigned, so the checked account and password are not sent.
            If bUseDefaultCredentials Then
                ' 使用默认凭据
                mSmtp.UseDefaultCredentials = True
                ' 邮件服务器帐号登录密码
                mSmtp.Credentials = New System.Net.NetworkCredential(sSmtpAccount, sSmtpPassword)
            Else
                mSmtp.UseDefaultCredentials = False
            End If

            ' Both receipt headers point back at the sender address.
            If bReturnReceipt Then  '请求回执
                mMail.Headers.Add("Disposition-Notification-To", sFromAddress)
                mMail.Headers.Add("ReturnReceipt", "1")
            End If

            ' Fixed header values are added as given. If bReturnReceipt is also set, ReturnReceipt
            ' gets a second value, because Headers.Add appends rather than replaces.
            If bShieldHead Then '屏蔽HEAD信息
                mMail.Headers.Add("X-Mailer", "Tom")
                mMail.Headers.Add("X-Priority", "3")
                mMail.Headers.Add("X-MSMail-Priority", "Normal")
                mMail.Headers.Add("X-MimeOLE", "Produced By Microsoft MimeOLE V6.00.2900.2869")
                mMail.Headers.Add("ReturnReceipt", "1")
            End If

            ' 发送邮件
            mSmtp.Send(mMail)
            ' Reached only when Send returns without throwing.
            SendMailA = "$True$"
        Catch ex As Exception
            ' Unlike most methods here, saving the exception is off by default and left to the
            ' caller.
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "发送邮件时出错", "", bShowException, bSaveException)
            SendMailA = "$False$"
        Finally
            '释放附件文件及连接；Mono 的 MailMessage.Dispose 不释放附件，所以先释放附件
            mMail.Attachments.Dispose()
            ' Finally also runs after each early Exit Function, so failed checks still release the
            ' message and the client.
            mMail.Dispose()
            mSmtp.Dispose()
        End Try
    End Function

    '功能：获取计算机名
    Public Function GetHostName() As String
        Try
            ' Dns.GetHostName gives the local machine name; on failure the error is always saved
            ' but never shown.
            GetHostName = System.Net.Dns.GetHostName.Trim
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "获取计算机名时出错", "", False, True)
            Return ""
        End Try
    End Function

    '功能：通过WMI获取主板信息
    Public Function GetMBID() As String
        Try
            Dim strBid As String = ""
            ' WMI and System.Management make this Windows-only. The first non-blank SerialNumber
            ' wins; if all are blank, the last value seen is returned. A null property makes
            ' ToString throw, giving "".
            Dim oMs As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
            For Each oMo As System.Management.ManagementObject In oMs.Get
                strBid = oMo.Properties("SerialNumber").Value.ToString
                If strBid.Trim <> "" Then Exit For
            Next
            oMs.Dispose()
            Return strBid.Trim
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "GetMBID Error", "", False, True)
            Return ""
        End Try
    End Function

    '功能：通过WMI获取CPUID
    Public Function GetCPUID(Optional ByVal iNum As Int16 = 0) As String
        Try
            Dim sCPUid As String = ""
            Dim iCounter As Int16 = 0
            Dim oMs As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_Processor")
            For Each oMo As System.Management.ManagementObject In oMs.Get
                sCPUid = oMo.Properties("ProcessorId").Value.ToString
                ' With iNum 0 the first non-blank ProcessorId is returned. Otherwise the iNum-th
                ' processor counts, blanks included. If iNum is larger than the processor count,
                ' or negative, the loop ends on the last processor's value. With two processors
                ' and iNum 3, the second one's id comes back.
                If iNum = 0 Then '不指定找第几块，则找第一块不空的
                    If sCPUid.Trim <> "" Then Exit For
                Else '指定找第几块，则找到第几块时退出,包括空的也算上
                    iCounter += 1
                    If iCounter = iNum Then Exit For
                End If
            Next
            oMs.Dispose()
            Return sCPUid.Trim
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "GetCPUID Error", "", False, True)
            Return ""
        End Try
    End Function

    '功能：获取硬盘号
    '参数：iNum 获取第几块硬盘的序列号。0 获取第一块不空的。非0，找到第几块时退出，包括空的也算上
    Public Function GetHDDID(Optional ByVal iNum As Int16 = 0) As String
        Try
            Dim sID As String = ""
            Dim iCounter As Int16 = 0
            Dim wmi As New ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive")
            For Each oItem As ManagementObject In wmi.Get
                ' A null serial number throws on ToString and the whole call returns "", rather
                ' than skipping that drive.
                sID = oItem("serialnumber").ToString.Trim
                If iNum = 0 Then  '不指定找第几块，则找第一块不空的
                    ' Blank serials are skipped only in the first-non-blank mode; the counted mode
                    ' below treats them like any other drive.
                    If String.IsNullOrEmpty(sID) Then
                        Continue For
                    Else
                        Exit For
                    End If
                Else  '指定找第几块，则找到第几块时退出,包括空的也算上
                    iCounter += 1
                    If iCounter = iNum Then Exit For
                End If
            Next
            wmi.Dispose()

            Return sID.Trim
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "GetHDDID Error", "", False, True)
            Return ""
        End Try
    End Function

    '功能：获取本机IP所关联的网卡MAC
    'iNum：0 找第一块有IP且MAC不空的非环回网卡；非0 找到第几块符合条件的网卡时退出
    '修改描述：2013-09-05 修改为过滤掉环回接口
    Public Function GetMac(Optional ByVal iNum As Int16 = 0) As String
        Try
            Dim sMAC As String = "" '保存网卡MAC的变量
            Dim sIP As String = ""  'IP地址
            Dim sCard As String = "" '网卡描述名称
            Dim iCounter As Int16 = 0

            ' Adapters are read through WMI configuration objects, so the same Windows-only limit
            ' as the other lookups applies.
            Dim oMs = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration")
            For Each oMo As System.Management.ManagementObject In oMs.Get
                sCard = oMo("Description").ToString.Trim
                ' IPAddress is a string array, and Join just concatenates all entries with dots;
                ' the result only serves as a non-empty test. sIP is not cleared between adapters,
                ' so an adapter whose IPAddress is null is judged by the previous adapter's value.
                If Not IsDBNull(oMo.Item("IPAddress")) Then sIP = Join(oMo("IPAddress"), ".")

                If sCard <> "" And InStr(LCase(sCard), "microsoft loopback adapter") <= 0 And sIP <> "" And sIP <> "0.0.0.0" Then
                    ' Only adapters with IP enabled and a non-null MAC reach the selection below.
                    ' A null IPEnabled would fail the late-bound comparison and be caught.
                    If oMo("IPEnabled") = True AndAlso Not IsDBNull(oMo.Item("MacAddress")) Then
                        sMAC = oMo("MacAddress").ToString
                        ' The selection works as in GetCPUID, but the counter only advances for
                        ' adapters that passed both filters above.
                        If iNum = 0 Then '不指定找第几块，则找第一块不空的
                            If sMAC.Trim <> "" Then Exit For
                        Else '指定找第几块，则找到第几块时退出,包括空的也算上
                            iCounter += 1
                            If iCounter = iNum Then Exit For
                        End If
                    End If
                End If
            Next
            oMs.Dispose()

            Return sMAC.Trim
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "GetMacAddress Error", "", False, True)
            Return ""
        End Try
    End Function

    '功能：以POST方式提交数据给服务器
    Public Function HttpPostData(ByVal sURL As String, ByVal sPostParam As String, Optional ByVal bShowException As Boolean = False, Optional ByVal bSaveException As Boolean = True) As String
        Try
            ' An empty or Nothing URL returns "" without any error report.
            If String.IsNullOrEmpty(sURL) Then
                Return ""
            End If
            '请求地址  
            Dim wwr As WebRequest = WebRequest.Create(sURL)
            wwr.Method = "POST"
            ' 把字符串编码为字节 
            Dim bytesToPost() As Byte = Encoding.UTF8.GetBytes(sPostParam)
            wwr.ContentType = "application/x-www-form-urlencoded"
            wwr.ContentLength = bytesToPost.Length
            ' The request body must be fully written and the stream closed before GetResponse is
            ' called.
            Dim newStream As Stream = wwr.GetRequestStream
            newStream.Write(bytesToPost, 0, bytesToPost.Length)
            newStream.Close()
            'Get Response  
            Dim WResp As WebResponse = wwr.GetResponse
            Dim strResult As String = ""
            'Get a stream from response  
            If CType(WResp, HttpWebResponse).StatusCode = HttpStatusCode.OK Then
                newStream = WResp.GetResponseStream
                Dim sr As New StreamReader(newStream)
                'Read in stream
                strResult = sr.ReadToEnd()
                sr.Close()
                newStream.Close()
            End If
            WResp.Close()
            Return strResult
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "以POST方式提交数据给服务器时出错", "", bShowException, bSaveException)
            Return ""
        End Try
    End Function

    '功能：给网址加上参数
    Public Function UrlAddParameterA(ByVal sUrl As String, ByVal sParameter As String, Optional ByVal bShowException As Boolean = False) As String
        ' Presetting the result lets the original URL come back unchanged if anything below
        ' throws.
        UrlAddParameterA = sUrl
        Try
            ' An existing "?" means a query is present, so "&" is used. E.g. "x.aspx?a=1" + "b=2"
            ' gives "x.aspx?a=1&b=2". sParameter is not encoded.
            If sUrl.IndexOf("?") >= 0 Then
                UrlAddParameterA = sUrl & "&" & sParameter
            Else
                UrlAddParameterA = sUrl & "?" & sParameter
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "给网址加上参数时出错", "", bShowException, True)
            Return sUrl
        End Try
    End Function

    '功能：以POST方式提交数据给服务器
    Public Function HttpPostDataA(ByVal sURL As String, ByVal sPostParam As String, Optional ByVal bShowException As Boolean = False, Optional ByVal bSaveException As Boolean = True) As String
        ' The steps and results are the same as in HttpPostData: an empty URL gives "", only a 200
        ' body is returned, and errors give "".
        HttpPostDataA = ""
        Try
            If String.IsNullOrEmpty(sURL) Then
                Return ""
            End If
            '请求地址  
            Dim wwr As WebRequest = WebRequest.Create(sURL)
            wwr.Method = "POST"
            ' 把字符串编码为字节 
            Dim bytesToPost() As Byte = Encoding.UTF8.GetBytes(sPostParam)
            wwr.ContentType = "application/x-www-form-urlencoded"
            wwr.ContentLength = bytesToPost.Length
            Dim newStream As Stream = wwr.GetRequestStream
            newStream.Write(bytesToPost, 0, bytesToPost.Length)
            newStream.Close()
            'Get Response  
            Dim WResp As WebResponse = wwr.GetResponse
            Dim strResult As String = ""
            'Get a stream from response  
            If CType(WResp, HttpWebResponse).StatusCode = HttpStatusCode.OK Then
                newStream = WResp.GetResponseStream
                Dim sr As New StreamReader(newStream)
                'Read in stream
                strResult = sr.ReadToEnd()
                sr.Close()
                newStream.Close()
            End If
            WResp.Close()
            Return strResult
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "以POST方式提交数据给服务器时出错", "", bShowException, bSaveException)
            Return ""
        End Try
    End Function

#End Region

End Module
