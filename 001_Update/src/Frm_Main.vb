Imports System.IO
Imports System.Net
Imports System.Xml

''' <summary>
''' Form that runs the whole update. Load calls Initialization and then CheckVersion, which may call
''' Upgrade. Upgrade runs the download and install passes of ExecuteUpdateOrders, then calls
''' UpdateConfigFile and ExecuteOrdersAfterUpdated. Closing the form may start the main program.
''' </summary>
Public Class Frm_Main
    '配置文件参数
    Dim psUIModel As String = "DETAILS"
    ''' <summary>
    ''' CheckVersion fills psOldVersion and psNewVersion from the Version element of the old and new
    ''' update config files. An empty psOldVersion with a non-empty psNewVersion is treated as a
    ''' first install.
    ''' </summary>
    Dim psOldVersion As String = ""
    Dim psNewVersion As String = ""
    ''' <summary>
    ''' These flag strings are only compared against upper-case "YES" or "NO", which is why
    ''' Initialization upper-cases every value it reads. A value such as "TRUE" matches neither
    ''' test.
    ''' </summary>
    Dim psMustUpdate As String = "YES"
    Dim psAutoUpdate As String = "NO"
    Dim psHideForm As String = "NO"
    ''' <summary>
    ''' Starts empty. Only the value "NO" makes ExecuteOrdersAfterUpdated close the form on its own.
    ''' </summary>
    Dim psConfirmAfterUpdate As String = ""
    Dim psMainProgram As String = ""
    Dim psRunMainProgram As String = "YES"
    Dim psMainProgramArguments As String = ""
    Dim psInstallAfterDownload As String = "YES"
    Dim psBackupBeforeUpdate As String = "YES"
    ''' <summary>
    ''' Used as a plain prefix. ExecuteUpdateOrders appends a relative file Url to it with no
    ''' separator, so any separator must already be at the end of the configured value.
    ''' </summary>
    Dim psDownLoadUrl As String
    ''' <summary>
    ''' CheckVersion sets this when no old version exists. It makes ExecuteUpdateOrders ignore old
    ''' file versions and honour psInstallPath, and it makes ExecuteOrdersAfterUpdated run the
    ''' first-install program instead of the update program.
    ''' </summary>
    Dim pbFirstInstall As Boolean = False
    Dim psFirstInstallProgram As String = ""
    Dim psFirstInstallProgramArguments As String = ""
    Dim psUpdateInstallProgram As String = ""
    Dim psUpdateInstallProgramArguments As String = ""
    ''' <summary>
    ''' Defaults to the folder given by poEx.AppPath. Initialization may replace it from the
    ''' InstallPath setting, and btnInstallPath_Click may replace it from a folder dialog.
    ''' </summary>
    Dim psInstallPath As String = poEx.AppPath()
    '变量
    Dim piFilesCount As Integer = 0
    ''' <summary>
    ''' piFilesCount grows only in the LoadFileList pass and later sizes ProgressBar2.
    ''' pbHasNewVersion and pbUpdateCompleted together decide whether an installer runs after the
    ''' update and whether FormClosed may start the main program.
    ''' </summary>
    Dim pbHasNewVersion As Boolean = False
    Dim pbUpdateCompleted As Boolean = False

    ''' <summary>
    ''' Passed as the Integer iOperate of ExecuteUpdateOrders. Each pass walks the same Files list
    ''' and acts according to the stage.
    ''' </summary>
    Private Enum UpdateOrders ' 升级作业内容定义
        LoadFileList = 0
        Download = 1
        Install = 2
    End Enum

    '关闭窗体，打开主程序
    Private Sub Frm_Main_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Starting the main program has three gates: RunMainProgram must be YES, a found but
        ' unfinished mandatory update blocks it, and the program file must exist.
        Try
            If psRunMainProgram = "YES" Then
                ' Example: MustUpdate is YES, a newer version was found, and the user closes the
                ' form before Upgrade sets pbUpdateCompleted. The old main program is then not
                ' started. With MustUpdate NO it still starts.
                If psMustUpdate = "YES" And pbHasNewVersion And pbUpdateCompleted = False Then
                    Exit Sub
                End If
                If psMainProgram <> "" And File.Exists(psMainProgram) Then                '打开主程序
                    ' The arguments come from the Arguments attribute of the MainProgram element
                    ' in psConfigFile.
                    Process.Start(psMainProgram, psMainProgramArguments)
                    Application.DoEvents()
                End If
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "打开主程序时出错", "", False, True)
        End Try
    End Sub

    '加载窗体
    Private Sub Frm_Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Mono 重建窗口句柄（ShowInTaskbar 改变后 Show）时会再次引发 Load，只执行第一次
        Static bLoading As Boolean
        ' The Static flag lives as long as the form and is set before the Try block, so even a
        ' failed first Load is never run again.
        If bLoading Then Exit Sub
        bLoading = True
        Try
            '先隐藏窗体
            Me.WindowState = FormWindowState.Minimized
            Me.ShowInTaskbar = False
            Me.Hide()
            '初始化软件
            Dim bReturn As Boolean = Initialization()
            ' In auto-update mode, a HideForm value other than "NO" keeps the form hidden; manual
            ' mode always shows it. If Initialization stops before or at the AutoUpdate check,
            ' psAutoUpdate is not "YES", so the form is shown with the message in lblStatus.
            If psAutoUpdate = "YES" Then
                If psHideForm = "NO" Then
                    Me.ShowInTaskbar = True
                    Me.Show()
                    Me.WindowState = FormWindowState.Normal
                End If
            Else
                Me.ShowInTaskbar = True
                Me.Show()
                Me.WindowState = FormWindowState.Normal
            End If
            ' When Initialization returns False, CheckVersion is skipped and only the status
            ' message explains why.
            If bReturn Then
                CheckVersion()                                                          '检查版本
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "加载窗体时出错", "", False, True)
        End Try
    End Sub

    '点击升级
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ' CheckVersion enables this button when an update or first install is available. Upgrade
        ' disables it first, so clicks processed during DoEvents in the download loop cannot start
        ' a second run.
        Upgrade()
    End Sub

    '点击关闭
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            ' Closing raises FormClosed, which decides whether the main program is started.
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    '浏览选择安装路径
    Private Sub btnInstallPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstallPath.Click
        Try
            ' The dialog opens on the current psInstallPath. A chosen folder updates both the text
            ' box and psInstallPath, which ExecuteUpdateOrders uses only when pbFirstInstall is
            ' set.
            Dim obFrm_Dialog As New FolderBrowserDialog
            Dim sSelPath As String = ""
            obFrm_Dialog.Description = "请选择安装路径"
            obFrm_Dialog.SelectedPath = psInstallPath
            obFrm_Dialog.ShowNewFolderButton = True
            If obFrm_Dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                sSelPath = obFrm_Dialog.SelectedPath
                If sSelPath <> "" Then
                    txtInstallPath.Text = sSelPath
                    psInstallPath = sSelPath
                End If
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "选择安装路径时出错", "", False, True)
        End Try
    End Sub

    '调整列宽度，使得不出现水平滚动条
    Private Sub lvUpdateList_Invalidated(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs) Handles lvUpdateList.Invalidated
        Try
            ' The <> 145 test means the width is assigned once after the list passes six rows,
            ' rather than on every repaint.
            If lvUpdateList.Items.Count > 6 And lvUpdateList.Columns(0).Width <> 145 Then
                lvUpdateList.Columns(0).Width = 145
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "重绘ListView控件时出错", "", False, True)
        End Try
    End Sub

    '显示完整的文件路径
    Private Sub lvUpdateList_ItemMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemMouseHoverEventArgs) Handles lvUpdateList.ItemMouseHover
        Try
            ' Column 0 holds the file Url, so hovering shows the whole Url when the column is too
            ' narrow to display it.
            lvUpdateList.Items(e.Item.Index).ToolTipText = e.Item.SubItems(0).Text
        Catch ex As Exception
        End Try
    End Sub

    '发邮件
    Private Sub tsslEmail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsslEmail.Click
        Try
            ' Relies on the shell's mailto handling to open the default mail client. Any failure
            ' is shown through poEx.Show.
            Process.Start("mailto:support@mail.example")
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "给我们发邮件时出错.", "", False, True)
        End Try
    End Sub

#Region "自建方法"
    '初始化软件
    Private Function Initialization() As Boolean
        Try
            '初始化ListView高度使行高为22
            Dim imgList As New ImageList
            ' A 1-pixel width keeps the image column practically invisible, while the 22-pixel
            ' height sets the row height in details view.
            imgList.ImageSize = New Size(1, 22)
            lvUpdateList.SmallImageList = imgList
            '初始化TableLayoutPanel中列表的大小
            TableLayoutPanel1.RowStyles(2).SizeType = SizeType.Absolute
            TableLayoutPanel1.RowStyles(2).Height = 0
            TableLayoutPanel1.RowStyles(1).SizeType = SizeType.Percent
            TableLayoutPanel1.RowStyles(1).Height = 100
            lblInstallPath.Visible = False
            txtInstallPath.Visible = False
            btnInstallPath.Visible = False
            '检查运行文件的配置文件
            If File.Exists(psConfigFile) = False Then
                lblStatus.Text = "无法找到软件配置文件[ Config.cfg ]，升级中断。"
                Return False
            End If
            '读取配置文件的参数
            '显示模式
            Dim sValue As String = GetXmlElement(psConfigFile, "/Config/Update/UIModel", "Details", False)
            If sValue <> "" Then
                psUIModel = sValue.ToUpper
            End If
            ' In any mode other than DETAILS, the list is disabled and collapsed, row 2 (the
            ' single-file label and ProgressBar1) fills the table, and the window height drops to
            ' 300.
            If psUIModel <> "DETAILS" Then
                lvUpdateList.Enabled = False
                TableLayoutPanel1.RowStyles(1).SizeType = SizeType.Absolute
                TableLayoutPanel1.RowStyles(1).Height = 0
                TableLayoutPanel1.RowStyles(2).SizeType = SizeType.Percent
                TableLayoutPanel1.RowStyles(2).Height = 100
                Me.Height = 300
                lblDownLoadStatus.Text = ""
            End If
            '旧版本配置文件
            sValue = GetXmlElement(psConfigFile, "/Config/Update/OldUpdateConfigFile", "Update.cfg", False)
            If sValue <> "" Then
                ' Path.GetFullPath resolves a relative value against the current working
                ' directory, not necessarily the program folder.
                psOldUpdateConfigFile = Path.GetFullPath(sValue)
            End If
            psOldUpdateConfigFile = FmtPathOfXmlFile(psOldUpdateConfigFile, False)
            '新版本配置文件
            sValue = GetXmlElement(psConfigFile, "/Config/Update/NewUpdateConfigFile", "", False)
            If sValue <> "" Then
                psNewUpdateConfigFile = sValue
            End If
            psNewUpdateConfigFile = FmtPathOfXmlFile(psNewUpdateConfigFile, False)
            '软件升级策略
            sValue = GetXmlElement(psNewUpdateConfigFile, "/Config/Update/MustUpdate", "YES", False)           '是否必须
            If sValue <> "" Then
                psMustUpdate = sValue.ToUpper
            End If
            sValue = GetXmlElement(psNewUpdateConfigFile, "/Config/Update/AutoUpdate", "No", False)                 '是否自动下载升级
            If sValue <> "" Then
                psAutoUpdate = sValue.ToUpper
            End If
            ' AutoUpdate is the only setting that is validated. Any value other than YES or NO
            ' stops here, so every later setting keeps its default.
            If psAutoUpdate <> "YES" And psAutoUpdate <> "NO" Then
                lblStatus.Text = "本地配置文件有误或服务器端未正确配置，升级中断。"
                Return False
            End If
            sValue = GetXmlElement(psNewUpdateConfigFile, "/Config/Update/HideForm", "No", False)                '是否自动升级时隐藏窗体
            If sValue <> "" Then
                psHideForm = sValue.ToUpper
            End If
            sValue = GetXmlElement(psNewUpdateConfigFile, "/Config/Update/InstallAfterDownload", "Yes", False)         '升级后安装
            If sValue <> "" Then
                psInstallAfterDownload = sValue.ToUpper
            End If
            sValue = GetXmlElement(psNewUpdateConfigFile, "/Config/Update/BackupBeforeUpdate", "Yes", False)           '升级安装前备份旧文件
            If sValue <> "" Then
                psBackupBeforeUpdate = sValue.ToUpper
            End If
            sValue = GetXmlElement(psNewUpdateConfigFile, "/Config/Update/ConfirmAfterUpdate", "Yes", False)           '升级完成后是否提示
            If sValue <> "" Then
                psConfirmAfterUpdate = sValue.ToUpper
            End If
            sValue = GetXmlElement(psNewUpdateConfigFile, "/Config/Update/RunMainProgram", "Yes", False)           '升级完成后是否运行主程序
            If sValue <> "" Then
                psRunMainProgram = sValue.ToUpper
            End If
            '主程序
            sValue = GetXmlElement(psConfigFile, "/Config/Update/MainProgram", "", False)
            If sValue <> "" Then
                psMainProgram = Path.GetFullPath(sValue)
            End If
            sValue = GetXmlAttribute(psConfigFile, "/Config/Update/MainProgram", "Arguments", "", False)
            If sValue <> "" Then
                psMainProgramArguments = sValue
            End If
            '首次安装包
            sValue = GetXmlElement(psNewUpdateConfigFile, "/Config/Update/FirstInstallProgram", "", False)
            If sValue <> "" Then
                psFirstInstallProgram = Path.GetFullPath(sValue)
            End If
            sValue = GetXmlAttribute(psNewUpdateConfigFile, "/Config/Update/FirstInstallProgram", "Arguments", "", False)
            If sValue <> "" Then
                psFirstInstallProgramArguments = sValue
            End If
            '升级安装包
            sValue = GetXmlElement(psNewUpdateConfigFile, "/Config/Update/UpdateInstallProgram", "", False)
            If sValue <> "" Then
                psUpdateInstallProgram = Path.GetFullPath(sValue)
            End If
            sValue = GetXmlAttribute(psNewUpdateConfigFile, "/Config/Update/UpdateInstallProgram", "Arguments", "", False)
            If sValue <> "" Then
                psUpdateInstallProgramArguments = sValue
            End If
            '安装目录
            sValue = GetXmlElement(psNewUpdateConfigFile, "/Config/Update/InstallPath", "", False)
            If sValue <> "" Then
                psInstallPath = Path.GetFullPath(sValue)
            End If
            ' Creating the folder at this point means an unusable InstallPath aborts before any
            ' version check. The inner Try turns that failure into a specific status message
            ' instead of the generic one below.
            If psInstallPath <> "" Then
                If Directory.Exists(psInstallPath) = False Then
                    Try
                        Directory.CreateDirectory(psInstallPath)
                    Catch ex As Exception
                        lblStatus.Text = "不能建立安装路径：" & psInstallPath & "，升级中断。"
                        Return False
                    End Try
                End If
            End If
            txtInstallPath.Text = psInstallPath
            '下载站点目录
            sValue = GetXmlElement(psNewUpdateConfigFile, "/Config/Update/DownLoadUrl", "", False)
            If sValue <> "" Then
                psDownLoadUrl = sValue
            End If
            '首次安装
            If File.Exists(psOldUpdateConfigFile) = False Then
                btnUpdate.Text = "在线安装"
            End If
            Return True
        Catch ex As Exception
            lblStatus.Text = "初始化软件时出错，升级中断。"
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "初始化软件时出错", "", False, True)
            Return False
        End Try
    End Function

    '检查新版本
    Private Sub CheckVersion()
        Try
            '检查旧版本
            If File.Exists(psOldUpdateConfigFile) Then
                psOldVersion = GetXmlElement(psOldUpdateConfigFile, "/Config/Update/Version", "", False)
            End If
            '检查新版本
            psNewVersion = GetXmlElement(psNewUpdateConfigFile, "/Config/Update/Version", "", False)
            '比较新旧版本号码
            If psOldVersion = "" And psNewVersion <> "" Then                  '首次安装
                lblStatus.Text = "软件未安装，是否在线安装新版（" & psNewVersion & "）?"
                btnUpdate.Enabled = True
                pbHasNewVersion = True
                pbFirstInstall = True
                lblInstallPath.Visible = True
                txtInstallPath.Visible = True
                btnInstallPath.Visible = True
                ' The result of this LoadFileList pass is not checked. pbHasNewVersion is already
                ' True, so the upgrade is offered even if no rows were added.
                ExecuteUpdateOrders()                               '加载文件列表
            ElseIf psNewVersion = "" Then                           '无法获取新版本
                lblStatus.Text = "从服务器端获取软件版本号失败，可能是本地配置文件有误或服务器端未正确配置。"
            ElseIf psOldVersion = psNewVersion Then                 '版本相同，无需升级
                lblStatus.Text = "检测完毕，未发现新版，无需升级。"
                ' Because pbHasNewVersion is False, no installer runs here. The form still closes
                ' if AutoUpdate is YES or ConfirmAfterUpdate is NO.
                ExecuteOrdersAfterUpdated(False)
            ElseIf psOldVersion <> psNewVersion Then                '可以升级
                ' A False result is reported as the local version being newer. When the result is
                ' True, the LoadFileList pass both fills the list and, by returning False when it
                ' counts no files, decides whether the upgrade is offered.
                If CompVersion(psOldVersion, psNewVersion) Then
                    If ExecuteUpdateOrders() Then
                        lblStatus.Text = "软件有新版发布，是否从旧版（" & psOldVersion & "）升级至新版（" & psNewVersion & "）?"
                        btnUpdate.Enabled = True
                        pbHasNewVersion = True
                    Else
                        lblStatus.Text = "软件有新版发布（" & psNewVersion & "）,但无实际需要升级的文件，可能是配置文件未正确更新。"
                    End If
                Else
                    lblStatus.Text = "本地安装的版本（" & psOldVersion & "）高于服务器端布署的版本（" & psNewVersion & "），无需升级。"
                End If
            Else                                                   '其它情况
                lblStatus.Text = "出错未知错误，升级中断。"
            End If
            '如果有新版本并且设置为自动升级
            If pbHasNewVersion And psAutoUpdate = "YES" Then
                Upgrade()
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "重绘ListView控件时出错", "", False, True)
        End Try
    End Sub

    '进行升级
    Private Sub Upgrade()
        Try
            Me.btnUpdate.Enabled = False
            '初始化进度条
            ProgressBar2.Minimum = 0
            If psInstallAfterDownload = "YES" Then
                ProgressBar2.Maximum = piFilesCount * 2
            Else
                ProgressBar2.Maximum = piFilesCount
            End If
            ProgressBar2.Value = 0
            '开始下载升级文件列表
            If ExecuteUpdateOrders(UpdateOrders.Download) Then
                If psInstallAfterDownload = "YES" Then
                    If ExecuteUpdateOrders(UpdateOrders.Install) Then
                        '复制配置文件 
                        UpdateConfigFile()
                        Application.DoEvents()
                        lblStatus.Text = "软件更新成功！"
                        ' This flag is set before ExecuteOrdersAfterUpdated, so the installer
                        ' program can run and FormClosed no longer blocks the main program.
                        pbUpdateCompleted = True
                        ExecuteOrdersAfterUpdated(False)
                    Else
                        lblStatus.Text = "软件安装失败！"
                        ' After a failure the form closes only in auto-update mode. In manual mode
                        ' it stays open showing the failure message.
                        If psAutoUpdate = "YES" Then
                            ExecuteOrdersAfterUpdated(False)
                        End If
                    End If
                Else
                    '复制配置文件 
                    UpdateConfigFile()
                    Application.DoEvents()
                    lblStatus.Text = "软件更新成功！"
                    pbUpdateCompleted = True
                    ExecuteOrdersAfterUpdated(False)
                End If
            Else
                lblStatus.Text = "软件下载失败！"
                If psAutoUpdate = "YES" Then
                    ExecuteOrdersAfterUpdated(False)
                End If
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "升级时出错", "", False, True)
        End Try
    End Sub

    '运行升级指令，iOperate：0加载文件列表；1下载文件；2安装文件
    Private Function ExecuteUpdateOrders(Optional ByVal iOperate As Integer = UpdateOrders.LoadFileList) As Boolean
        ' bReturn becomes False on a failed download, on any exception, or when the LoadFileList
        ' pass counts no files.
        Dim bReturn As Boolean = True
        Try
            Select Case iOperate
                Case UpdateOrders.Download
                    lblStatus.Text = "正在下载文件，请稍候..."
                Case UpdateOrders.Install
                    lblStatus.Text = "正在安装，请稍候..."
            End Select
            '1: 初始化变量
            Dim sFileUrl As String = ""
            Dim sOldFileVer As String = ""
            Dim sNewFileVer As String = ""
            Dim sUpdateDate As String = ""
            Dim sFileDownLoadUrl As String = ""
            Dim sFileDownLoadSavePath As String = ""
            Dim sFileDownLoadSaveName As String = ""
            Dim sFileDownLoadSaveFullName As String = ""
            Dim sFileInstallFolder As String = ""
            Dim sFileInstallFullName As String = ""
            Dim sFileBackupFullName As String = ""
            '2: 从升级文件中取出升级文件的版本为参数，有新版本时将在ListView相应行添上文件名、版本号、日期等信息
            Dim obXmlFile As New XmlDocument
            Dim obXmlReader As XmlNodeReader
            ' Each pass reloads the new update config and walks every node under
            ' /Config/Update/Files, acting only on elements named File.
            Dim sXPath As String = "/Config/Update/Files"
            ' iIndex counts only files that pass the Url and version test. In the download and
            ' install passes it therefore points at the ListView row that LoadFileList created for
            ' the same file, as long as the same files qualify each time.
            Dim iIndex As Integer = 0
            obXmlFile.Load(psNewUpdateConfigFile)
            Dim obXmlNode As XmlNode = obXmlFile.SelectSingleNode(sXPath)
            If obXmlNode IsNot Nothing Then
                obXmlReader = New XmlNodeReader(obXmlNode)
                While (obXmlReader.Read())
                    Select Case obXmlReader.NodeType
                        Case XmlNodeType.Element
                            If obXmlReader.Name = "File" Then
                                ' Appending "" turns a missing attribute (Nothing) into an empty
                                ' string.
                                sFileUrl = obXmlReader.GetAttribute("Url") & ""
                                sNewFileVer = obXmlReader.GetAttribute("Ver") & ""
                                sUpdateDate = obXmlReader.GetAttribute("Date") & ""
                                sFileDownLoadSavePath = obXmlReader.GetAttribute("SavePath") & ""
                                sFileDownLoadSaveName = obXmlReader.GetAttribute("SaveName") & ""
                                '获取旧版的文件版本号
                                If pbFirstInstall Then
                                    sOldFileVer = ""
                                ElseIf File.Exists(psOldUpdateConfigFile) Then
                                    ' The file's old version is looked up by its Url, which is
                                    ' inserted into the XPath predicate exactly as written.
                                    sOldFileVer = GetXmlAttribute(psOldUpdateConfigFile, "/Config/Update/Files/File[@Url='" & sFileUrl & "']/@Ver", "", "", False)
                                End If
                                '比较新旧版本号码
                                If sFileUrl <> "" And CompVersion(sOldFileVer, sNewFileVer) = True Then
                                    Select Case iOperate
                                        Case UpdateOrders.LoadFileList                         '加载文件列表
                                            ' The row columns are 0 Url, 1 old version, 2 new
                                            ' version, 3 date, 4 download progress and 5 install
                                            ' status. The two empty subitems are filled later by
                                            ' DownLoadFile and by the install step.
                                            lvUpdateList.Items.Add(sFileUrl)
                                            lvUpdateList.Items(iIndex).SubItems.Add(sOldFileVer)
                                            lvUpdateList.Items(iIndex).SubItems.Add(sNewFileVer)
                                            lvUpdateList.Items(iIndex).SubItems.Add(sUpdateDate)
                                            lvUpdateList.Items(iIndex).SubItems.Add("")
                                            lvUpdateList.Items(iIndex).SubItems.Add("")
                                            piFilesCount += 1
                                        Case UpdateOrders.Download, UpdateOrders.Install
                                            '设置文件下载路径
                                            If sFileUrl.IndexOf(":") > 0 Then
                                                sFileDownLoadUrl = sFileUrl
                                            Else
                                                sFileDownLoadUrl = psDownLoadUrl & sFileUrl
                                            End If
                                            '设置安装路径
                                            If sFileDownLoadSavePath = "" Then
                                                If psInstallAfterDownload = "YES" Then
                                                    sFileInstallFolder = Path.GetFullPath(poEx.AppPath & "\Update\")
                                                Else
                                                    sFileInstallFolder = poEx.AppPath
                                                End If
                                                sFileBackupFullName = Path.GetFullPath(poEx.AppPath & "\Backup\")
                                                If pbFirstInstall And psInstallPath <> "" Then
                                                    sFileInstallFullName = psInstallPath
                                                Else
                                                    sFileInstallFullName = poEx.AppPath
                                                End If
                                            ElseIf sFileDownLoadSavePath.IndexOf(":") = 1 And sFileDownLoadSavePath.Length >= 3 Then         '有设置绝对路径
                                                If Directory.Exists(sFileDownLoadSavePath.Substring(0, 3)) Then
                                                    If psInstallAfterDownload = "YES" Then
                                                        sFileInstallFolder = Path.GetFullPath(sFileDownLoadSavePath & "\Update\")
                                                    Else
                                                        sFileInstallFolder = Path.GetFullPath(sFileDownLoadSavePath)
                                                    End If
                                                    sFileBackupFullName = Path.GetFullPath(sFileDownLoadSavePath & "\Backup\")
                                                    sFileInstallFullName = Path.GetFullPath(sFileDownLoadSavePath)
                                                Else
                                                    If psInstallAfterDownload = "YES" Then
                                                        sFileInstallFolder = Path.GetFullPath("Update\")
                                                    Else
                                                        sFileInstallFolder = poEx.AppPath
                                                    End If
                                                    sFileBackupFullName = Path.GetFullPath(poEx.AppPath & "\Backup\")
                                                    If pbFirstInstall And psInstallPath <> "" Then
                                                        sFileInstallFullName = psInstallPath
                                                    Else
                                                        sFileInstallFullName = poEx.AppPath
                                                    End If
                                                End If
                                            Else                                               '路径不是绝对路径
                                                ' A relative SavePath such as "lib" is nested under
                                                ' each base folder: AppPath\Update\lib,
                                                ' AppPath\Backup\lib, and either AppPath\lib or, on
                                                ' a first install, psInstallPath\lib.
                                                If psInstallAfterDownload = "YES" Then
                                                    sFileInstallFolder = Path.GetFullPath(poEx.AppPath & "\Update\" & sFileDownLoadSavePath)
                                                Else
                                                    sFileInstallFolder = Path.GetFullPath(poEx.AppPath & "\" & sFileDownLoadSavePath)
                                                End If
                                                sFileBackupFullName = Path.GetFullPath(poEx.AppPath & "\Backup\" & sFileDownLoadSavePath)
                                                If pbFirstInstall And psInstallPath <> "" Then
                                                    sFileInstallFullName = Path.GetFullPath(psInstallPath & "\" & sFileDownLoadSavePath)
                                                Else
                                                    sFileInstallFullName = Path.GetFullPath(poEx.AppPath & "\" & sFileDownLoadSavePath)
                                                End If
                                            End If
                                            '如果目录不存在则创建文件夹
                                            If Directory.Exists(sFileInstallFolder) = False Then
                                                Directory.CreateDirectory(sFileInstallFolder)
                                            End If
                                            If Directory.Exists(sFileBackupFullName) = False Then
                                                Directory.CreateDirectory(sFileBackupFullName)
                                            End If
                                            If Directory.Exists(sFileInstallFullName) = False Then
                                                Directory.CreateDirectory(sFileInstallFullName)
                                            End If
                                            ' Without a SaveName, the name comes from the Url
                                            ' starting at its last '/'. For example, "files/a.dll"
                                            ' yields "/a.dll", because Substring starts at the
                                            ' slash itself. A Url with no '/' is used whole.
                                            If sFileDownLoadSaveName = "" Then
                                                If sFileUrl.LastIndexOf("/") >= 0 Then
                                                    sFileDownLoadSaveName = sFileUrl.Substring(sFileUrl.LastIndexOf("/"), sFileUrl.Length - sFileUrl.LastIndexOf("/"))
                                                Else
                                                    sFileDownLoadSaveName = sFileUrl
                                                End If
                                            End If
                                            ' From here on, the three variables hold full file
                                            ' paths rather than folders.
                                            sFileDownLoadSaveFullName = Path.GetFullPath(sFileInstallFolder & "\" & sFileDownLoadSaveName)
                                            sFileBackupFullName = Path.GetFullPath(sFileBackupFullName & "\" & sFileDownLoadSaveName)
                                            sFileInstallFullName = Path.GetFullPath(sFileInstallFullName & "\" & sFileDownLoadSaveName)
                                            '下载文件
                                            Select Case iOperate
                                                Case UpdateOrders.Download          '下载文件
                                                    '备份，安装后升级删除文件
                                                    If psBackupBeforeUpdate <> "YES" Then
                                                        If File.Exists(sFileInstallFullName) Then
                                                            File.Delete(sFileInstallFullName)
                                                        End If
                                                    ElseIf psInstallAfterDownload <> "YES" Then
                                                        If File.Exists(sFileBackupFullName) Then
                                                            File.Delete(sFileBackupFullName)
                                                        End If
                                                        If File.Exists(sFileInstallFullName) Then
                                                            File.Move(sFileInstallFullName, sFileBackupFullName)
                                                        End If
                                                    End If
                                                    '下载文件
                                                    If DownLoadFile(sFileDownLoadUrl, sFileDownLoadSaveFullName, iIndex, 4) = False Then
                                                        If psUIModel = "DETAILS" Then
                                                            lvUpdateList.Items(iIndex).SubItems(4).Text = "下载失败"
                                                        Else
                                                            lblDownLoadStatus.Text = "下载文件[" & sFileDownLoadUrl & "]失败"
                                                        End If
                                                        bReturn = False
                                                        Exit While
                                                    End If
                                                    ' With no install pass, the file is already in its
                                                    ' final place, so it is marked as installed right
                                                    ' away.
                                                    If psUIModel = "DETAILS" And psInstallAfterDownload = "NO" Then
                                                        lvUpdateList.Items(iIndex).SubItems(5).Text = "安装完成"
                                                    End If
                                                    ProgressBar2.Value += 1
                                                Case UpdateOrders.Install           '安装文件
                                                    ' The install steps are: delete the old backup, move
                                                    ' the current file into Backup, then move the staged
                                                    ' download into place. Each step is skipped when its
                                                    ' source file does not exist.
                                                    If File.Exists(sFileBackupFullName) Then
                                                        File.Delete(sFileBackupFullName)
                                                    End If
                                                    If File.Exists(sFileInstallFullName) Then
                                                        File.Move(sFileInstallFullName, sFileBackupFullName)
                                                    End If
                                                    If File.Exists(sFileDownLoadSaveFullName) Then
                                                        File.Move(sFileDownLoadSaveFullName, sFileInstallFullName)
                                                    End If
                                                    ' Unlike the download status, column 5 is written
                                                    ' whatever psUIModel is.
                                                    lvUpdateList.Items(iIndex).SubItems(5).Text = "安装完成"
                                                    ProgressBar2.Value += 1
                                            End Select
                                    End Select
                                    iIndex += 1
                                End If
                            End If
                    End Select
                End While
                obXmlReader.Close()
                '没有可下载文件
                If iOperate = UpdateOrders.LoadFileList And piFilesCount <= 0 Then
                    bReturn = False
                End If
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "重绘ListView控件时出错", "", False, True)
            bReturn = False
        End Try
        Return bReturn
    End Function

    '下载文件，URL为文件下载路径，sFilename 保存到本地的路径
    Private Function DownLoadFile(ByVal sURL As String, ByVal sFileName As String, Optional ByVal iRow As Integer = 0, Optional ByVal iCol As Integer = 0) As Boolean
        ' Returns True only when the whole response body has been copied to sFileName.
        ' FileMode.Create creates or truncates the file before any data arrives.
        Dim bReturn As Boolean = False
        Dim objHttpWebResponse As HttpWebResponse = Nothing
        Dim objMyFile As Stream = Nothing
        Try
            '获取文件下载的URL， 新建文件，文件流
            objHttpWebResponse = DirectCast(WebRequest.Create(sURL).GetResponse, HttpWebResponse)
            Dim lFileTotalLength As Long = objHttpWebResponse.ContentLength
            Dim objFileStream As Stream = objHttpWebResponse.GetResponseStream                  '读取URL
            objMyFile = New FileStream(sFileName, FileMode.Create)            '创建文件
            Dim lFileCurrentLength As Long = 0
            ' The VB upper bound 81920 gives an array of 81921 bytes. Read may return fewer bytes,
            ' and the loop ends when it returns 0.
            Dim bData() As Byte = New Byte(81920) {}
            '初始化进度条
            Dim iByteRead As Integer = objFileStream.Read(bData, 0, bData.Length)
            If psUIModel <> "DETAILS" Then
                ProgressBar1.Minimum = 0                                                        '设置滚动条最小值
                ProgressBar1.Maximum = CInt(lFileTotalLength)                                   '设置滚动条最大值
                ProgressBar1.Value = 0                                                          '定位滚动条起始点
            End If
            '读入文件并显示滚动条
            Do While iByteRead > 0
                lFileCurrentLength += iByteRead
                objMyFile.Write(bData, 0, iByteRead)
                iByteRead = objFileStream.Read(bData, 0, bData.Length)
                If psUIModel = "DETAILS" Then
                    ' Example: after 40960 of 81920 bytes, the list cell shows "50%". In the other
                    ' mode the label shows "a.dll (40.000KB/80.000KB)".
                    lvUpdateList.Items(iRow).SubItems(iCol).Text = FormatPercent(lFileCurrentLength / lFileTotalLength, 0)                               '一边修改清单中的信息
                Else
                    lblDownLoadStatus.Text = Path.GetFileName(sFileName) & " (" & Format(lFileCurrentLength / 1024, "0.000") & "KB/" & Format(lFileTotalLength / 1024, "0.000") & "KB)"
                    ProgressBar1.Value = CInt(lFileCurrentLength)                                               '一边修改滚动条的位置
                End If
                ' DoEvents keeps the form repainting and responding during the blocking read loop.
                Application.DoEvents()
            Loop
            bReturn = True
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "下载文件[" & sURL & "]时出错", "", False, True)
            bReturn = False
        Finally
            ' The Finally block closes the file and the response on both success and failure, so a
            ' failed download can leave a partial file behind.
            If objMyFile IsNot Nothing Then objMyFile.Close()
            If objHttpWebResponse IsNot Nothing Then objHttpWebResponse.Close()
        End Try
        Return bReturn
    End Function

    '更新配置文件
    Private Sub UpdateConfigFile()
        Try
            Dim obXmlFile As New XmlDocument
            ' Saving the new update config over the old one makes the next CheckVersion read the
            ' new version as installed, and gives later runs the per-file versions to compare
            ' against.
            obXmlFile.Load(psNewUpdateConfigFile)
            obXmlFile.Save(psOldUpdateConfigFile)
            ' The new version is also recorded under /Config/Update in the local config. Errors
            ' here are only reported, and Upgrade still shows success afterwards.
            SetXmlElement(psConfigFile, "/Config/Update", "Version", psNewVersion, True, False)
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "更新配置文件时出错", "", False, True)
        End Try
    End Sub

    '升级完成后执行的指令
    Private Sub ExecuteOrdersAfterUpdated(Optional ByVal bClose As Boolean = True)
        Try
            '打开文件
            If pbHasNewVersion And pbUpdateCompleted Then
                If pbFirstInstall Then
                    If psFirstInstallProgram <> "" AndAlso File.Exists(psFirstInstallProgram) Then
                        Process.Start(psFirstInstallProgram, psFirstInstallProgramArguments)
                        Application.DoEvents()
                    End If
                Else
                    If psUpdateInstallProgram <> "" AndAlso File.Exists(psUpdateInstallProgram) Then
                        Process.Start(psUpdateInstallProgram, psUpdateInstallProgramArguments)
                        Application.DoEvents()
                    End If
                End If
            End If
            ' Every call in this class passes False, so closing depends on AutoUpdate YES or
            ' ConfirmAfterUpdate NO. The queued Close then raises FormClosed, which may start the
            ' main program.
            If bClose Or psAutoUpdate = "YES" Or psConfirmAfterUpdate = "NO" Then
                'Mono 在 Load 中关闭窗体后仍会显示这个已释放的主窗体（ObjectDisposedException），故等窗体显示后再关闭
                Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "升级完成后执行指令时出错", "", False, True)
        End Try
    End Sub
#End Region

End Class
