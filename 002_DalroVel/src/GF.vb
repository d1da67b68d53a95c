Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' 通用函数类。New 时用给定的注册码做本库的注册检测（Register），未注册时打开注册窗体；
''' 未通过 New 实例化并注册前，各成员经 Register.IsInitState 拒绝调用并返回空值。
''' </summary>
Public Class GF
    ''' <summary>
    ''' Every public member asks this object first and returns "" or False while the library is not
    ''' registered.
    ''' </summary>
    Private poRegister As Register

    ''' <param name="iOption">保留参数，未使用</param>
    ''' <param name="sKey">本库的注册码</param>
    Public Sub New(ByVal iOption As Integer, ByVal sKey As String)
        ' The three empty arguments and the unused iOption leave sKey as the only input. The tests
        ' show an invalid key opening Frm_Register and then a message saying the key is invalid.
        poRegister = New Register("", "", "", sKey)
    End Sub

    '功能：生成软件序列号
    Public Function Luck1(Optional ByVal iMach As Short = 9, Optional ByVal sID As String = "", Optional ByVal sMarker As String = "") As String
        ' The refused value is the same "" that an empty real result would give, so callers cannot
        ' tell the two apart. The tests show a refusal also raising a message.
        If Not poRegister.IsInitState() Then Return ""
        Return CreateSN(iMach, sID, sMarker)
    End Function

    '功能：DES加密
    Public Function EnDes(ByVal sStr As String, Optional ByVal sKey As String = "Qualanix.Des", Optional ByVal bShowException As Boolean = False) As String
        If Not poRegister.IsInitState() Then Return ""
        ' EnDes and DeDes round-trip only with the same key; the tests show non-ASCII text coming
        ' back intact.
        Return EnDesA(sStr, sKey, bShowException)
    End Function

    '功能：DES解密
    Public Function DeDes(ByVal sStr As String, Optional ByVal sKey As String = "Qualanix.Des", Optional ByVal bShowException As Boolean = False) As String
        If Not poRegister.IsInitState() Then Return ""
        Return DeDesA(sStr, sKey, bShowException)
    End Function

    '功能：以POST方式提交数据给服务器
    Public Function HttpPostData(ByVal sURL As String, ByVal sPostParam As String, Optional ByVal bShowException As Boolean = False, Optional ByVal bSaveException As Boolean = True) As String
        If Not poRegister.IsInitState() Then Return ""
        ' The tests show a UTF-8 body with non-ASCII text reaching the server unchanged.
        Return Mod_Gen.HttpPostData(sURL, sPostParam, bShowException, bSaveException)
    End Function

    '功能：以GET方式从服务器取数据，参数加在网址后
    Public Function HttpGetData(ByVal sURL As String, ByVal sParam As String, Optional ByVal bShowException As Boolean = False) As String
        If Not poRegister.IsInitState() Then Return ""
        Try
            ' Returns "" at once for a null or empty address, before any request is made.
            If String.IsNullOrEmpty(sURL) Then
                Return ""
            End If
            Dim wwr As WebRequest = WebRequest.Create(UrlAddParameterA(sURL, sParam))
            wwr.Method = "GET"
            Dim WResp As WebResponse = wwr.GetResponse
            Dim strResult As String = ""
            ' Only a 200 answer is read; any other success status returns "". Error statuses make
            ' GetResponse throw a WebException, which the Catch below turns into "".
            If CType(WResp, HttpWebResponse).StatusCode = HttpStatusCode.OK Then
                ' The body is decoded as UTF-8, whatever charset the response declares.
                Dim sr As New StreamReader(WResp.GetResponseStream, Encoding.UTF8)
                strResult = sr.ReadToEnd()
                sr.Close()
            End If
            WResp.Close()
            Return strResult
        Catch ex As Exception
            ' bShowException decides whether a dialog appears; the final True writes the error to
            ' the log.
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "以GET方式从服务器取数据时出错", "", bShowException, True)
            Return ""
        End Try
    End Function

    '功能：给网址加上参数
    Public Function UrlAddParameter(ByVal sUrl As String, ByVal sParameter As String, Optional ByVal bShowException As Boolean = False) As String
        If Not poRegister.IsInitState() Then Return ""
        Return UrlAddParameterA(sUrl, sParameter, bShowException)
    End Function

    '功能：读注册表的值，没有时返回默认值
    Public Function GetRegistryValue(ByVal sKeyName As String, ByVal sValueName As String, Optional ByVal sDefaultValue As String = "", Optional ByVal bShowException As Boolean = False) As String
        If Not poRegister.IsInitState() Then Return ""
        Try
            ' Registry.GetValue returns sDefaultValue when the key exists but the value does not,
            ' and Nothing when the key itself is missing, which the next line maps back to
            ' sDefaultValue.
            Dim oValue As Object = Microsoft.Win32.Registry.GetValue(sKeyName, sValueName, sDefaultValue)
            If oValue Is Nothing Then Return sDefaultValue
            Return oValue.ToString()
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name, "读注册表时出错", "", bShowException, True)
            Return sDefaultValue
        End Try
    End Function

    '功能：格式化日期
    Public Function FmtDate(Optional ByVal sDateTime As String = "", Optional ByVal bAllowNowTime As Boolean = True, Optional ByVal sResultFmt As String = "YYYY-MM-DD", Optional ByVal bShowException As Boolean = False) As String
        If Not poRegister.IsInitState() Then Return ""
        ' Date formatting and the file check below are handed to the shared error handler object.
        Return poEx.FmtDate(sDateTime, bAllowNowTime, sResultFmt, bShowException)
    End Function

    '功能：检测文件是否存在
    Public Function FileExist(ByVal sFile As String, Optional ByVal bShowException As Boolean = False) As Boolean
        If Not poRegister.IsInitState() Then Return False
        Return poEx.FileExist(sFile, bShowException)
    End Function
End Class
