<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm_Main
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意:  以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm_Main))
        Me.ssStatusBar = New System.Windows.Forms.StatusStrip
        Me.tsslStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.tsslEmail = New System.Windows.Forms.ToolStripStatusLabel
        Me.tsslVersion = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lvUpdateList = New System.Windows.Forms.ListView
        Me.Col01 = New System.Windows.Forms.ColumnHeader
        Me.Col02 = New System.Windows.Forms.ColumnHeader
        Me.Col03 = New System.Windows.Forms.ColumnHeader
        Me.Col04 = New System.Windows.Forms.ColumnHeader
        Me.Col05 = New System.Windows.Forms.ColumnHeader
        Me.Col06 = New System.Windows.Forms.ColumnHeader
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblDownLoadStatus = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
        Me.txtInstallPath = New System.Windows.Forms.TextBox
        Me.btnUpdate = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.lblInstallPath = New System.Windows.Forms.Label
        Me.btnInstallPath = New System.Windows.Forms.Button
        Me.ssStatusBar.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'ssStatusBar
        '
        Me.ssStatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslStatus, Me.tsslEmail, Me.tsslVersion})
        Me.ssStatusBar.Location = New System.Drawing.Point(0, 337)
        Me.ssStatusBar.Name = "ssStatusBar"
        Me.ssStatusBar.Size = New System.Drawing.Size(608, 26)
        Me.ssStatusBar.TabIndex = 0
        Me.ssStatusBar.Text = "StatusBar"
        '
        'tsslStatus
        '
        Me.tsslStatus.Name = "tsslStatus"
        Me.tsslStatus.Size = New System.Drawing.Size(293, 21)
        Me.tsslStatus.Spring = True
        Me.tsslStatus.Text = "Powered By aldavex.com"
        Me.tsslStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tsslEmail
        '
        Me.tsslEmail.AutoSize = False
        Me.tsslEmail.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.tsslEmail.IsLink = True
        Me.tsslEmail.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.tsslEmail.Name = "tsslEmail"
        Me.tsslEmail.Size = New System.Drawing.Size(200, 21)
        Me.tsslEmail.Text = "Email: support@mail.example"
        '
        'tsslVersion
        '
        Me.tsslVersion.AutoSize = False
        Me.tsslVersion.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.tsslVersion.Name = "tsslVersion"
        Me.tsslVersion.Size = New System.Drawing.Size(100, 21)
        Me.tsslVersion.Text = "Ver: 4.8.25"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(6, 12)
        Me.lblStatus.Margin = New System.Windows.Forms.Padding(6, 12, 6, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(113, 12)
        Me.lblStatus.TabIndex = 2
        Me.lblStatus.Text = "正在检测,请稍等..."
        '
        'lvUpdateList
        '
        Me.lvUpdateList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Col01, Me.Col02, Me.Col03, Me.Col04, Me.Col05, Me.Col06})
        Me.lvUpdateList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvUpdateList.FullRowSelect = True
        Me.lvUpdateList.GridLines = True
        Me.lvUpdateList.HideSelection = False
        Me.lvUpdateList.Location = New System.Drawing.Point(3, 53)
        Me.lvUpdateList.MultiSelect = False
        Me.lvUpdateList.Name = "lvUpdateList"
        Me.lvUpdateList.ShowItemToolTips = True
        Me.lvUpdateList.Size = New System.Drawing.Size(602, 111)
        Me.lvUpdateList.TabIndex = 3
        Me.lvUpdateList.UseCompatibleStateImageBehavior = False
        Me.lvUpdateList.View = System.Windows.Forms.View.Details
        '
        'Col01
        '
        Me.Col01.Text = "文件名"
        Me.Col01.Width = 160
        '
        'Col02
        '
        Me.Col02.Text = "旧版本号"
        Me.Col02.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Col02.Width = 80
        '
        'Col03
        '
        Me.Col03.Text = "新版本号"
        Me.Col03.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Col03.Width = 80
        '
        'Col04
        '
        Me.Col04.Text = "更新日期"
        Me.Col04.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Col04.Width = 100
        '
        'Col05
        '
        Me.Col05.Text = "下载进度"
        Me.Col05.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Col05.Width = 80
        '
        'Col06
        '
        Me.Col06.Text = "安装进度"
        Me.Col06.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Col06.Width = 80
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblStatus, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lvUpdateList, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 0, 3)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(608, 337)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label3, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDownLoadStatus, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.ProgressBar1, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.ProgressBar2, 1, 2)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 170)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(608, 124)
        Me.TableLayoutPanel2.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 12)
        Me.Label1.Margin = New System.Windows.Forms.Padding(6, 12, 6, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "下载文件："
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 50)
        Me.Label2.Margin = New System.Windows.Forms.Padding(6, 10, 6, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "下载进度："
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 90)
        Me.Label3.Margin = New System.Windows.Forms.Padding(6, 10, 6, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 12)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "总体进度："
        '
        'lblDownLoadStatus
        '
        Me.lblDownLoadStatus.AutoSize = True
        Me.lblDownLoadStatus.Location = New System.Drawing.Point(86, 12)
        Me.lblDownLoadStatus.Margin = New System.Windows.Forms.Padding(6, 12, 6, 0)
        Me.lblDownLoadStatus.Name = "lblDownLoadStatus"
        Me.lblDownLoadStatus.Size = New System.Drawing.Size(53, 12)
        Me.lblDownLoadStatus.TabIndex = 2
        Me.lblDownLoadStatus.Text = "文件路径"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ProgressBar1.Location = New System.Drawing.Point(83, 43)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(522, 25)
        Me.ProgressBar1.TabIndex = 3
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Dock = System.Windows.Forms.DockStyle.Top
        Me.ProgressBar2.Location = New System.Drawing.Point(83, 83)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(522, 25)
        Me.ProgressBar2.TabIndex = 3
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 5
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.txtInstallPath, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnUpdate, 3, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnClose, 4, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.lblInstallPath, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnInstallPath, 2, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 297)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(608, 40)
        Me.TableLayoutPanel3.TabIndex = 5
        '
        'txtInstallPath
        '
        Me.txtInstallPath.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtInstallPath.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtInstallPath.Location = New System.Drawing.Point(63, 9)
        Me.txtInstallPath.Margin = New System.Windows.Forms.Padding(3, 9, 3, 3)
        Me.txtInstallPath.Name = "txtInstallPath"
        Me.txtInstallPath.ReadOnly = True
        Me.txtInstallPath.Size = New System.Drawing.Size(242, 21)
        Me.txtInstallPath.TabIndex = 3
        Me.txtInstallPath.Visible = False
        '
        'btnUpdate
        '
        Me.btnUpdate.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnUpdate.Enabled = False
        Me.btnUpdate.Location = New System.Drawing.Point(395, 3)
        Me.btnUpdate.Margin = New System.Windows.Forms.Padding(3, 3, 3, 6)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(90, 31)
        Me.btnUpdate.TabIndex = 0
        Me.btnUpdate.Text = "升  级"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnClose.Location = New System.Drawing.Point(515, 3)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(3, 3, 3, 6)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(90, 31)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "关  闭"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblInstallPath
        '
        Me.lblInstallPath.AutoSize = True
        Me.lblInstallPath.Location = New System.Drawing.Point(6, 13)
        Me.lblInstallPath.Margin = New System.Windows.Forms.Padding(6, 13, 0, 0)
        Me.lblInstallPath.Name = "lblInstallPath"
        Me.lblInstallPath.Size = New System.Drawing.Size(53, 12)
        Me.lblInstallPath.TabIndex = 2
        Me.lblInstallPath.Text = "安装至："
        Me.lblInstallPath.Visible = False
        '
        'btnInstallPath
        '
        Me.btnInstallPath.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnInstallPath.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnInstallPath.Location = New System.Drawing.Point(311, 8)
        Me.btnInstallPath.Margin = New System.Windows.Forms.Padding(3, 8, 1, 3)
        Me.btnInstallPath.Name = "btnInstallPath"
        Me.btnInstallPath.Size = New System.Drawing.Size(56, 22)
        Me.btnInstallPath.TabIndex = 2
        Me.btnInstallPath.Text = "浏 览"
        Me.btnInstallPath.UseVisualStyleBackColor = True
        Me.btnInstallPath.Visible = False
        '
        'Frm_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(608, 363)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.ssStatusBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Frm_Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "华城同创通用软件升级程序"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ssStatusBar.ResumeLayout(False)
        Me.ssStatusBar.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ssStatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents tsslStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslEmail As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslVersion As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lvUpdateList As System.Windows.Forms.ListView
    Friend WithEvents Col01 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Col02 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Col03 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Col05 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Col06 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents Col04 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblDownLoadStatus As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblInstallPath As System.Windows.Forms.Label
    Friend WithEvents btnInstallPath As System.Windows.Forms.Button
    Friend WithEvents txtInstallPath As System.Windows.Forms.TextBox

End Class
