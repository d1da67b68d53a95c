'升级程序的公共对象：配置文件名、异常处理，以及交给 DalroVel 的 XML 读写和版本比较
Module Mod_Main
    ''' <summary>
    ''' Shared error handler named "Update"; its Show method can display an error and write it to a
    ''' log, and a flag switches each of these.
    ''' </summary>
    Public poEx As New QualanixException("Update")
    ''' <summary>
    ''' All XML reads and writes of this module go through this one helper, by way of the wrappers
    ''' below.
    ''' </summary>
    Private poXML As New QualanixXML

    '运行文件的配置文件，与 Update.exe 同目录
    Public Const psConfigFile As String = "Config.cfg"
    '旧版本（本地）与新版本（服务器端）的升级配置文件
    Public psOldUpdateConfigFile As String = "Update.cfg"
    Public psNewUpdateConfigFile As String = ""

    ''' <summary>
    ''' The library tests show sDefaultValue coming back when the element at sXPath is missing.
    ''' </summary>
    Public Function GetXmlElement(ByVal sXmlFile As String, ByVal sXPath As String, ByVal sDefaultValue As String, ByVal bShowException As Boolean) As String
        Return poXML.GetXmlElement(sXmlFile, sXPath, sDefaultValue, bShowException)
    End Function

    Public Function GetXmlAttribute(ByVal sXmlFile As String, ByVal sXPath As String, ByVal sAttributeName As String, ByVal sDefaultValue As String, ByVal bShowException As Boolean) As String
        Return poXML.GetXmlAttribute(sXmlFile, sXPath, sAttributeName, sDefaultValue, bShowException)
    End Function

    ''' <summary>
    ''' With bCreate False, a missing element is not added and False is returned; with True, the
    ''' element is created under sXPath.
    ''' </summary>
    Public Function SetXmlElement(ByVal sXmlFile As String, ByVal sXPath As String, ByVal sElementName As String, ByVal sValue As String, ByVal bCreate As Boolean, ByVal bShowException As Boolean) As Boolean
        Return poXML.SetXmlElement(sXmlFile, sXPath, sElementName, sValue, bCreate, bShowException)
    End Function

    Public Function FmtPathOfXmlFile(ByVal sXmlFile As String, ByVal bShowException As Boolean) As String
        Return poXML.FmtPathOfXmlFile(sXmlFile, bShowException)
    End Function

    '比较版本号（如 1.2.10 与 1.2.9），新版本高于旧版本时返回 True；旧版本为空时视为 0
    Public Function CompVersion(ByVal sOldVersion As String, ByVal sNewVersion As String) As Boolean
        Dim aOld() As String = sOldVersion.Split("."c)
        Dim aNew() As String = sNewVersion.Split("."c)
        ' The loop runs to the length of the longer version and counts missing parts as 0, so 1.0
        ' and 1.0.0 compare equal. Val reads the leading number of each part, so an empty old
        ' version reads as 0.
        For i As Integer = 0 To Math.Max(aOld.Length, aNew.Length) - 1
            Dim dOld As Double = If(i < aOld.Length, Val(aOld(i)), 0)
            Dim dNew As Double = If(i < aNew.Length, Val(aNew(i)), 0)
            ' The first part that differs decides. For example, old 1.2.9 against new 1.2.10
            ' compares 9 with 10 at the third part and returns True.
            If dNew <> dOld Then Return dNew > dOld
        Next
        Return False
    End Function
End Module
