' Reads and edits XML files through XPath, and writes new XML files from fixed templates or from
' given text. Each method first passes its file name through FmtPathOfXmlFile. It then loads a
' fresh XmlDocument, selects nodes, changes them in memory and saves the whole document back to
' the same path, so no document is kept between calls. The Set methods hand off to the matching
' Create method when the target is missing and bCreate is True, and that call reloads the file
' from disk. Exceptions raised inside each method's Try block are passed to poEx.Show with the
' caller's bShowException flag, and a fallback value is returned instead of the exception being
' rethrown.
Imports System
Imports System.Web
Imports System.IO
Imports System.Text
Imports System.Xml

Public Class QualanixXML
    Private psTitle As String = "Qualanix XML"
    ''' <summary>
    ''' Supplies FmtPath, AppPath and Show to the methods below, and is built with the tag "XML".
    ''' </summary>
    Private poEx As New QualanixException("XML")

    ''' <summary>
    ''' Turns a file name into the path the other methods load and save. The tests run in order and
    ''' stop at the first that applies. An existing file, or a name with a drive colon and a
    ''' backslash, is formatted by poEx.FmtPath. A relative backslash name is joined to
    ''' poEx.AppPath. Names using forward slashes are returned untouched.
    ''' </summary>
    Public Function FmtPathOfXmlFile(ByVal sXmlFile As String, Optional ByVal bShowException As Boolean = False) As String
        FmtPathOfXmlFile = sXmlFile
        Try
            ' A blank or all-space name gives an empty result. A Nothing name throws on Trim, and
            ' the Catch hands back Nothing.
            If sXmlFile.Trim = "" Then
                FmtPathOfXmlFile = ""
                Exit Function
            End If
            ' An existing file is accepted before any pattern test, so a relative name found from
            ' the current directory is not re-rooted at AppPath.
            If File.Exists(sXmlFile) Then
                FmtPathOfXmlFile = poEx.FmtPath(sXmlFile, Path.DirectorySeparatorChar, False)
                Exit Function
            End If
            ' Example: "C:\cfg\db.xml" has ':' at 1 and '\' at 2, so it is taken as absolute and
            ' formatted even when the file does not exist yet.
            If sXmlFile.IndexOf(":") > 0 And sXmlFile.IndexOf("\") > 0 Then
                FmtPathOfXmlFile = poEx.FmtPath(sXmlFile, Path.DirectorySeparatorChar, False)
                Exit Function
            ElseIf sXmlFile.IndexOf(":") < 0 And sXmlFile.IndexOf("\") >= 0 Then
                FmtPathOfXmlFile = poEx.FmtPath(poEx.AppPath & "\" & sXmlFile, Path.DirectorySeparatorChar, False)
                Exit Function
            ElseIf sXmlFile.IndexOf(":") > 0 And sXmlFile.IndexOf("/") > 0 Then
                FmtPathOfXmlFile = sXmlFile
                Exit Function
            ElseIf sXmlFile.IndexOf("/") > 0 Then
                FmtPathOfXmlFile = sXmlFile
                Exit Function
            End If
            ' A bare name such as "db.xml" is appended to AppPath with no separator added, unlike
            ' the backslash case above. It is used only if that file exists; otherwise the bare
            ' name is returned.
            Dim sFile As String = poEx.AppPath & sXmlFile
            If File.Exists(sFile) Then
                FmtPathOfXmlFile = poEx.FmtPath(sFile, Path.DirectorySeparatorChar, False)
                Exit Function
            Else
                FmtPathOfXmlFile = sXmlFile
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "格式化XML文件路径时出错：" & sXmlFile, "", bShowException, True)
            FmtPathOfXmlFile = sXmlFile
        End Try
    End Function

    '/**
    'Describe	：在XML文件指定节点下添加元素子节点
    'Call By	    ：QualanixXML.CreateXmlElement("XmlFile1.xml","ST", "ST_Test", "test")
    '**/
    Public Function CreateXmlElement(ByVal sXmlFile As String, ByVal sXPath As String, ByVal sElementName As String, ByVal sValue As String, Optional ByVal bShowException As Boolean = False) As Boolean
        CreateXmlElement = False
        Try
            sXmlFile = FmtPathOfXmlFile(sXmlFile, False)
            If File.Exists(sXmlFile) Then
                Dim oXmlFile As XmlDocument = New XmlDocument
                oXmlFile.Load(sXmlFile)
                ' Only the first node matched receives the new child, placed after its existing
                ' children. When nothing matches, the file is left untouched and the method
                ' returns False.
                Dim oSelectXNode As XmlNode = oXmlFile.SelectSingleNode(sXPath)
                If oSelectXNode Is Nothing Then Exit Function
                Dim oXElement As XmlNode = oXmlFile.CreateElement(sElementName)
                ' sValue is parsed as markup, so "<a>1</a>" becomes a nested element, and a bare
                ' "&" makes the parse fail and the method return False. This differs from the
                ' InnerText writes in SetXmlElement.
                oXElement.InnerXml = sValue
                oSelectXNode.AppendChild(oXElement)
                oXmlFile.Save(sXmlFile)
                CreateXmlElement = True
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "增加一个子元素时出错：" & sXmlFile, "", bShowException, True)
            CreateXmlElement = False
        End Try
    End Function

    '/**
    'Describe	：删除XML文件指定节点下的指定子元素
    'Call By	    ：QualanixXML.RemoveXmlElement("XmlFile1.xml","ST/ST_Test")
    ' :QualanixXML.RemoveXmlElement("XmlFile1.xml","ST/ST_Test", "first")
    '**/
    Public Function RemoveXmlElement(ByVal sXmlFile As String, ByVal sXPath As String, Optional ByVal sPartValue As String = "all", Optional ByVal bShowException As Boolean = False) As Boolean
        RemoveXmlElement = False
        Try
            sXmlFile = FmtPathOfXmlFile(sXmlFile, False)
            If File.Exists(sXmlFile) Then
                Dim oXmlFile As XmlDocument = New XmlDocument
                oXmlFile.Load(sXmlFile)
                ' Every node matched by sXPath is a candidate for removal, not just the first.
                Dim oNList As XmlNodeList = oXmlFile.SelectNodes(sXPath)

                ' The matches are listed first: removing while the selection is read skips some.
                For Each oXNode As XmlNode In oNList.Cast(Of XmlNode)().ToList()
                    oXNode.ParentNode.RemoveChild(oXNode)
                    ' "first", in any case, stops after the first match in document order. Any
                    ' other sPartValue removes every match.
                    If sPartValue.ToLower = "first" Then
                        Exit For
                    End If
                Next
                ' The file is saved and True is returned even when nothing matched, so True does
                ' not mean that a node was removed.
                oXmlFile.Save(sXmlFile)
                RemoveXmlElement = True
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "删除某个元素时出错：" & sXmlFile, "", bShowException, True)
            RemoveXmlElement = False
        End Try
    End Function

    '/**
    'Describe	：读xml文件的元素值
    'Call By	    ：QualanixXML.GetXmlElement("XmlFile1.xml","ST/ST_Test")
    '**/
    Public Function GetXmlElement(ByVal sXmlFile As String, ByVal sXPath As String, Optional ByVal sDefaultValue As String = "", Optional ByVal bShowException As Boolean = False) As String
        GetXmlElement = sDefaultValue
        Dim oXNode As XmlNode
        Try
            ' There is no File.Exists check here: a missing file makes Load throw, and the Catch
            ' returns sDefaultValue.
            sXmlFile = FmtPathOfXmlFile(sXmlFile, False)
            Dim oXmlFile As XmlDocument = New XmlDocument
            oXmlFile.Load(sXmlFile)
            oXNode = oXmlFile.SelectSingleNode(sXPath)
            If oXNode Is Nothing Then
                GetXmlElement = sDefaultValue
            Else
                ' InnerText joins the text of all descendants, so on <ST><A>1</A><B>2</B></ST> the
                ' path "ST" gives "12". An element that exists but is empty gives "", not the
                ' default.
                GetXmlElement = oXNode.InnerText
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "读取XML文件中指定节点的值时出错：" & sXmlFile, "", bShowException, True)
            GetXmlElement = sDefaultValue
        End Try
    End Function

    '/**
    'Describe	：保存XML文件信息
    'Call By	    : QualanixXML.SetXmlElement("XmlFile1.xml","/ST/ST_Test", "", "ST111")
    '**/
    Public Function SetXmlElement(ByVal sXmlFile As String, ByVal sXPath As String, ByVal sElementName As String, ByVal sValue As String, Optional ByVal bCreate As Boolean = False, Optional ByVal bShowException As Boolean = False) As Boolean
        SetXmlElement = False
        Try
            sXmlFile = FmtPathOfXmlFile(sXmlFile, False)
            If Not File.Exists(sXmlFile) Then Exit Function
            Dim oXmlFile As XmlDocument = New XmlDocument
            oXmlFile.Load(sXmlFile)
            Dim oSingleXNode As XmlNode = oXmlFile.SelectSingleNode(sXPath)
            ' An empty sElementName writes sValue as the text of the node sXPath selects,
            ' replacing any child elements. Otherwise sElementName is a second path, evaluated
            ' relative to that node.
            If sElementName = "" Then
                If oSingleXNode Is Nothing Then Exit Function
                oSingleXNode.InnerText = sValue
                oXmlFile.Save(sXmlFile)
                SetXmlElement = True
            Else
                If oSingleXNode Is Nothing Then Exit Function
                ' The search is relative, so for sXPath "/ST" and sElementName "ST_Test" this
                ' finds /ST/ST_Test.
                Dim oSelectXNode As XmlNode = oSingleXNode.SelectSingleNode(sElementName)
                ' Creation happens only when the child is missing and bCreate is True.
                ' CreateXmlElement reloads the file, which loses nothing because this copy is
                ' still unchanged, and it stores the value with InnerXml rather than InnerText.
                If oSelectXNode Is Nothing And bCreate Then
                    SetXmlElement = CreateXmlElement(sXmlFile, sXPath, sElementName, sValue, bShowException)
                Else
                    oSelectXNode.InnerText = sValue
                    oXmlFile.Save(sXmlFile)
                    SetXmlElement = True
                End If
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "保存信息到XML文件时出错：" & sXmlFile, "", bShowException, True)
            SetXmlElement = False
        End Try
    End Function

    '/**
    'Describe	：在XML文件指定节点下添加元素的属性
    'Call By	    ：QualanixXML.CreateXmlAttribute("XmlFile1.xml","ST/ST_Test", "a", "aa")
    '**/
    Public Function CreateXmlAttribute(ByVal sXmlFile As String, ByVal sXPath As String, ByVal sAttributeName As String, ByVal sValue As String, Optional ByVal bShowException As Boolean = False) As Boolean
        CreateXmlAttribute = False
        Try
            sXmlFile = FmtPathOfXmlFile(sXmlFile, False)
            If File.Exists(sXmlFile) Then
                Dim oXmlFile As XmlDocument = New XmlDocument
                oXmlFile.Load(sXmlFile)
                Dim oSelectXNode As XmlNode = oXmlFile.SelectSingleNode(sXPath)
                If oSelectXNode Is Nothing Then
                    CreateXmlAttribute = False
                    Exit Function
                End If

                ' Passing Nothing as the namespace URI gives an attribute with no namespace.
                Dim oXAttribute As XmlNode = oXmlFile.CreateAttribute(sAttributeName, Nothing)
                ' Value is stored as literal text and escaped on save, unlike the markup parse in
                ' CreateXmlElement.
                oXAttribute.Value = sValue
                ' XmlAttributeCollection.Append replaces an existing attribute of the same name,
                ' so this call also overwrites a value instead of duplicating the attribute.
                oSelectXNode.Attributes.Append(oXAttribute)
                oXmlFile.Save(sXmlFile)
                CreateXmlAttribute = True
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "增加一个元素的属性时出错：" & sXmlFile, "", bShowException, True)
            CreateXmlAttribute = False
        End Try
    End Function

    '/**
    'Describe	：删除XML文件指定节点的指定属性
    'Call By	    ：QualanixXML.RemoveXmlAttribute("XmlFile1.xml","ST/ST_Test", "a")
    '**/
    Public Function RemoveXmlAttribute(ByVal sXmlFile As String, ByVal sXPath As String, ByVal sAttributeName As String, Optional ByVal bShowException As Boolean = False) As Boolean
        RemoveXmlAttribute = False
        Try
            sXmlFile = FmtPathOfXmlFile(sXmlFile, False)
            If File.Exists(sXmlFile) Then
                Dim oXmlFile As XmlDocument = New XmlDocument
                oXmlFile.Load(sXmlFile)
                Dim oSelectXNode As XmlNode = oXmlFile.SelectSingleNode(sXPath)
                If oSelectXNode Is Nothing Then Exit Function
                ' The file is saved only when the attribute existed. Either way the result is
                ' True, so True means the attribute is now absent, not that one was removed.
                If oSelectXNode.Attributes(sAttributeName) IsNot Nothing Then
                    oSelectXNode.Attributes.RemoveNamedItem(sAttributeName)
                    oXmlFile.Save(sXmlFile)
                End If
                RemoveXmlAttribute = True
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "删除某个元素的某个属性时出错：" & sXmlFile, "", bShowException, True)
            RemoveXmlAttribute = False
        End Try
    End Function

    '/**
    'Describe	：读某个xml文件的指定元素的属性值
    'Call By	    ：QualanixXML.GetXmlAttribute("XmlFile.xml", "/ST/ST_Test", "属性名称")
    '                 : QualanixXML.GetXmlAttribute("XmlFile2.xml", "/ST/ST_Test/@属性名称")
    '**/
    Public Function GetXmlAttribute(ByVal sXmlFile As String, ByVal sXPath As String, Optional ByVal sAttributeName As String = "", Optional ByVal sDefaultValue As String = "", Optional ByVal bShowException As Boolean = False) As String
        GetXmlAttribute = sDefaultValue
        Dim oXmlFile As XmlDocument = New XmlDocument
        Try
            ' As in GetXmlElement, there is no existence check: a missing file falls to the Catch
            ' and returns the default.
            sXmlFile = FmtPathOfXmlFile(sXmlFile, False)
            oXmlFile.Load(sXmlFile)
            Dim oXmlXNode As XmlNode = oXmlFile.SelectSingleNode(sXPath)
            If oXmlXNode Is Nothing Then
                GetXmlAttribute = sDefaultValue
                Exit Function
            Else
                ' With a name given, the path selects the element and the attribute is read from
                ' it. A missing attribute gives the default, while an existing empty one gives "".
                If sAttributeName <> "" Then
                    If oXmlXNode.Attributes(sAttributeName) Is Nothing Then
                        GetXmlAttribute = sDefaultValue
                    Else
                        GetXmlAttribute = oXmlXNode.Attributes(sAttributeName).Value
                    End If
                Else
                    ' Without an attribute name, the path must select the attribute itself, as
                    ' in "/ST/ST_Test/@a". The test only looks for "@" anywhere, so
                    ' "ST[@id='1']" also passes and returns that element's inner markup.
                    ' InnerXml gives the escaped form, so a value a&b comes back as a&amp;b,
                    ' unlike the Value read above.
                    If sXPath.IndexOf("@") >= 0 Then
                        GetXmlAttribute = oXmlXNode.InnerXml
                    Else
                        GetXmlAttribute = sDefaultValue
                    End If
                End If
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "获取某个元素的某个属性时出错：" & sXmlFile, "", bShowException, True)
            GetXmlAttribute = sDefaultValue
        End Try
    End Function

    '/**
    'Describe	：保存XML文件属性信息
    'Call By	    : QualanixXML.SetXmlAttribute("XmlFile2.xml","/ST/ST_Test", "a", "aa")
    '**/
    Public Function SetXmlAttribute(ByVal sXmlFile As String, ByVal sXPath As String, ByVal sAttributeName As String, ByVal sValue As String, Optional ByVal bCreate As Boolean = False, Optional ByVal bShowException As Boolean = False) As Boolean
        SetXmlAttribute = False
        Dim oXmlFile As XmlDocument = New XmlDocument
        Try
            sXmlFile = FmtPathOfXmlFile(sXmlFile, False)
            If File.Exists(sXmlFile) Then
                oXmlFile.Load(sXmlFile)
                Dim oSingleXNode As XmlNode = oXmlFile.SelectSingleNode(sXPath)
                ' An empty sAttributeName replaces the selected node's content with sValue parsed
                ' as markup, so this branch edits elements rather than attributes.
                If sAttributeName = "" Then
                    If oSingleXNode Is Nothing Then
                        SetXmlAttribute = False
                        Exit Function
                    End If
                    oSingleXNode.InnerXml = sValue
                    oXmlFile.Save(sXmlFile)
                    SetXmlAttribute = True
                Else
                    If oSingleXNode Is Nothing Then Exit Function
                    ' A missing attribute is created only when bCreate is True. CreateXmlAttribute
                    ' then reloads the file from disk, discarding this copy, which has not been
                    ' changed yet.
                    If oSingleXNode.Attributes(sAttributeName) Is Nothing And bCreate Then
                        SetXmlAttribute = CreateXmlAttribute(sXmlFile, sXPath, sAttributeName, sValue, bShowException)
                    Else
                        ' Value is escaped on save, so sValue is taken literally.
                        oSingleXNode.Attributes(sAttributeName).Value = sValue
                        oXmlFile.Save(sXmlFile)
                        SetXmlAttribute = True
                    End If
                End If
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "设置某个元素的某个属性时出错：" & sXmlFile, "", bShowException, True)
        End Try
    End Function
    '/**
    'Describe	：创建DataBaseXML文件
    'Call By	    : QualanixXML.CreateDBXML("XmlFile3.xml")
    '**/
    Public Function CreateDBXML(ByVal sXmlFile As String, Optional bCover As Boolean = False, Optional ByVal bShowException As Boolean = False) As Boolean
        CreateDBXML = False
        Try
            Dim bCreateXMLFile As Boolean = True
            sXmlFile = FmtPathOfXmlFile(sXmlFile, False)
            ' An existing file is kept unless bCover is True, and the method still returns True.
            ' True therefore means the file is present, not that it was written.
            If File.Exists(sXmlFile) And Not bCover Then bCreateXMLFile = False
            If bCreateXMLFile Then
                ' XmlTextWriter emits no declaration unless WriteStartDocument is called, which is
                ' why WriteRaw adds one. The encoding from GetEncoding("utf-8") also writes a byte
                ' order mark.
                Dim xtwCreateXML As XmlTextWriter = New XmlTextWriter(sXmlFile, System.Text.Encoding.GetEncoding("utf-8"))
                xtwCreateXML.Formatting = Formatting.Indented
                xtwCreateXML.WriteRaw("<?xml version=""1.0"" encoding=""utf-8"" ?>")
                ' Writes a flat DB root with eight child elements, each holding a default text
                ' value. These are the paths the Get and Set methods use later: for example,
                ' GetXmlElement(file, "DB/ServerName") returns "(local)".
                xtwCreateXML.WriteStartElement("DB") '写根元素
                xtwCreateXML.WriteElementString("Driver", "SqlClient") '写元素子节点<Driver>SqlClient</Driver>
                xtwCreateXML.WriteElementString("ServerName", "(local)")
                xtwCreateXML.WriteElementString("ServerPort", "0")
                xtwCreateXML.WriteElementString("DatabaseName", "")
                xtwCreateXML.WriteElementString("UID", "sa")
                xtwCreateXML.WriteElementString("PWD", "")
                xtwCreateXML.WriteElementString("ConnectionTimeout", "0")
                xtwCreateXML.WriteElementString("NTAuthentication", "0")
                xtwCreateXML.WriteEndElement()
                xtwCreateXML.Flush() '写到文件
                ' Close releases the file handle, so the load and save calls in the other methods
                ' can open the file afterwards.
                xtwCreateXML.Close() '关闭
            End If
            CreateDBXML = True
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "创建DataBaseXML文件时出错：" & sXmlFile, "", bShowException, True)
            CreateDBXML = False
        End Try
    End Function
    '/**
    'Describe	：创建XML文件
    'Call By	    : QualanixXML.CreateXML("XmlFile3.xml")
    '**/
    Public Function CreateXML(ByVal sXmlFile As String, Optional bCover As Boolean = False, Optional ByVal bShowException As Boolean = False) As Boolean
        CreateXML = False
        Try
            Dim bCreateXMLFile As Boolean = True
            sXmlFile = FmtPathOfXmlFile(sXmlFile, False)
            If File.Exists(sXmlFile) And Not bCover Then bCreateXMLFile = False
            If bCreateXMLFile Then
                Dim xtwCreateXML As XmlTextWriter = New XmlTextWriter(sXmlFile, System.Text.Encoding.GetEncoding("utf-8"))
                xtwCreateXML.Formatting = Formatting.Indented
                xtwCreateXML.WriteRaw("<?xml version=""1.0"" encoding=""utf-8"" ?>")
                ' Builds a Config root with a test attribute, then three children in order. They
                ' are DatabaseSetting with four values, an element named a with three attributes
                ' and text, and StationSetting with two values. For example, GetXmlAttribute(file,
                ' "/Config", "test") returns "123".
                xtwCreateXML.WriteStartElement("Config") '写根元素
                xtwCreateXML.WriteAttributeString("test", "123")
                xtwCreateXML.WriteStartElement("DatabaseSetting") '开一个元素
                xtwCreateXML.WriteElementString("DataSource", "V1") '写元素子节点<DataSource>V1</DataSource>
                xtwCreateXML.WriteElementString("InitialCatalog", "V2")
                xtwCreateXML.WriteElementString("UserID", "V3")
                xtwCreateXML.WriteElementString("Password", "V4")
                xtwCreateXML.WriteEndElement() '结束元素
                xtwCreateXML.WriteStartElement("a")
                xtwCreateXML.WriteAttributeString("href", "http://www.company.example")
                xtwCreateXML.WriteAttributeString("title", "示例公司")
                xtwCreateXML.WriteAttributeString("target", "_blank")
                xtwCreateXML.WriteString("示例公司")
                xtwCreateXML.WriteEndElement() '结束元素

                xtwCreateXML.WriteStartElement("StationSetting") '开一个元素
                xtwCreateXML.WriteElementString("StoreID", "V5") '写元素子节点<StoreID>V5</StoreID>
                xtwCreateXML.WriteElementString("StationID", "V6")
                xtwCreateXML.WriteEndElement() '结束元素

                ' Config already has children, so WriteFullEndElement gives the same output as
                ' WriteEndElement here.
                xtwCreateXML.WriteFullEndElement() '结束根元素

                xtwCreateXML.Flush() '写到文件
                xtwCreateXML.Close() '关闭
            End If
            CreateXML = True
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "创建XML文件时出错：" & sXmlFile, "", bShowException, True)
            CreateXML = False
        End Try
    End Function
    '/**
    'Describe	：创建XML文件
    'Call By	    : QualanixXML.CreateXML("XmlFile3.xml","<ab></ab>", cover)
    '**/
    Public Function CreateXML(ByVal sXmlFile As String, ByVal sContents As String, Optional bCover As Boolean = False, Optional ByVal bShowException As Boolean = False) As Boolean
        CreateXML = False
        Dim swCreateXML As StreamWriter
        Try
            Dim bCreateXMLFile As Boolean = True
            sXmlFile = FmtPathOfXmlFile(sXmlFile, False)
            ' The same bCover rule as the other Create methods applies: an existing file is kept
            ' and the result is still True.
            If File.Exists(sXmlFile) And Not bCover Then bCreateXMLFile = False
            If bCreateXMLFile Then
                ' Passing False for append truncates an existing file when bCover allows it to be
                ' replaced. Encoding.UTF8 writes a byte order mark.
                swCreateXML = New StreamWriter(sXmlFile, False, System.Text.Encoding.UTF8)
                swCreateXML.WriteLine("<?xml version=""1.0"" encoding=""utf-8"" ?>")
                ' sContents is written as given after the declaration, with no check that it is
                ' well-formed. A bad fragment shows up only when a later Load fails.
                swCreateXML.WriteLine(sContents)
                swCreateXML.Flush() '写到文件
                swCreateXML.Close() '关闭
            End If
            CreateXML = True
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "创建XML文件时出错：" & sXmlFile, "", bShowException, True)
            CreateXML = False
        End Try
    End Function
    '/**
    'Describe	：读取xml文件中所有/第一个/最后一个元素的值： 元素名+分隔符+元素值
    'Call By	    : QualanixXML.ReadXML("XmlFile2.xml")
    ' :QualanixXML.ReadXML("XmlFile2.xml","aa")
    ' :QualanixXML.ReadXML("XmlFile2.xml","aa", sPartValue:="first")
    '**/
    Public Function ReadXML(ByVal sXmlFile As String, _
                            Optional ByVal sXPath As String = "", _
                            Optional ByVal bElementName As Boolean = True, _
                            Optional ByVal sLinkSign As String = "=", _
                            Optional ByVal sSeparator As String = ";", _
                            Optional ByVal sPartValue As String = "all", _
                            Optional ByVal bShowException As Boolean = False) As String
        ReadXML = ""
        Try
            Dim sCurrentElementName As String = ""
            Dim sCurrentElementValue As String = ""
            Dim sElementNameValue As String = ""
            sXmlFile = FmtPathOfXmlFile(sXmlFile, False)

            Dim oXmlFile As XmlDocument = New XmlDocument
            oXmlFile.Load(sXmlFile)
            Dim oNRSelectNode As XmlNodeReader
            ' With a path, only the first match and its descendants are read. A path that matches
            ' nothing returns "" without reporting an error.
            If sXPath <> "" Then
                Dim oSelectXNode As XmlNode = oXmlFile.SelectSingleNode(sXPath)
                If oSelectXNode Is Nothing Then Exit Function
                oNRSelectNode = New XmlNodeReader(oSelectXNode)
            Else
                oNRSelectNode = New XmlNodeReader(oXmlFile)
            End If

            ' Any sPartValue other than all, first or last, in any case, reads nothing and returns
            ' "".
            Select Case sPartValue.ToLower
                Case "all"
                    While (oNRSelectNode.Read())
                        Select Case oNRSelectNode.NodeType
                            Case XmlNodeType.Element
                                ' The label is the most recently opened element, not the text's
                                ' parent: in <R><A>1</A>x</R> the text "x" is labelled A, because
                                ' end tags are not tracked.
                                sCurrentElementName = oNRSelectNode.Name
                            ' Only Text nodes produce output. CDATA sections and attribute values
                            ' are skipped, and an empty element adds nothing.
                            Case XmlNodeType.Text
                                sCurrentElementValue = oNRSelectNode.Value
                                If bElementName Then
                                    ' Example: <ST><ST_Test>a</ST_Test><B>b</B></ST> gives
                                    ' "ST_Test=a;B=b;", keeping the trailing separator.
                                    sElementNameValue &= sCurrentElementName & sLinkSign & sCurrentElementValue & sSeparator
                                Else
                                    sElementNameValue &= sCurrentElementValue & sSeparator
                                End If
                        End Select
                    End While
                Case "first"
                    While (oNRSelectNode.Read())
                        Select Case oNRSelectNode.NodeType
                            Case XmlNodeType.Element
                                sCurrentElementName = oNRSelectNode.Name
                            Case XmlNodeType.Text
                                sCurrentElementValue = oNRSelectNode.Value
                                If bElementName Then
                                    ' For "first", the separator is kept only when names are
                                    ' included: "ST_Test=a;" with names, but just "a" without
                                    ' them.
                                    sElementNameValue = sCurrentElementName & sLinkSign & sCurrentElementValue & sSeparator
                                Else
                                    sElementNameValue = sCurrentElementValue
                                End If
                        End Select
                        ' The string is filled only by a Text node, so the loop stops at the first
                        ' text encountered in document order.
                        If sElementNameValue <> "" Then
                            Exit While
                        End If
                    End While
                Case "last"
                    While (oNRSelectNode.Read())
                        Select Case oNRSelectNode.NodeType
                            Case XmlNodeType.Element
                                sCurrentElementName = oNRSelectNode.Name
                            Case XmlNodeType.Text
                                sCurrentElementValue = oNRSelectNode.Value
                                If bElementName Then
                                    ' "last" overwrites the result on each Text node and never
                                    ' adds sSeparator, so the final text wins: "B=b" for the
                                    ' example above.
                                    sElementNameValue = sCurrentElementName & sLinkSign & sCurrentElementValue
                                Else
                                    sElementNameValue = sCurrentElementValue
                                End If
                        End Select
                    End While
            End Select
            oNRSelectNode.Close()
            ReadXML = sElementNameValue
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "获取XML文件中(所有/第一个/最后一个)元素的值时出错：" & sXmlFile, "", bShowException, True)
            ReadXML = ""
        End Try
    End Function
End Class
