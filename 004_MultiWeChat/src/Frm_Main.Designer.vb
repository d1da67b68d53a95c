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

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm_Main))
        Me.ssStatusBar = New System.Windows.Forms.StatusStrip()
        Me.tsslPoweredBy = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslBuy = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslVersion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtAppAmount = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnOpenApp = New System.Windows.Forms.Button()
        Me.lblTips = New System.Windows.Forms.Label()
        Me.ssStatusBar.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.txtAppAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ssStatusBar
        '
        Me.ssStatusBar.Font = New System.Drawing.Font("微软雅黑", 9.0!)
        Me.ssStatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslPoweredBy, Me.tsslBuy, Me.tsslVersion})
        Me.ssStatusBar.Location = New System.Drawing.Point(0, 205)
        Me.ssStatusBar.Name = "ssStatusBar"
        Me.ssStatusBar.Size = New System.Drawing.Size(528, 30)
        Me.ssStatusBar.TabIndex = 4
        Me.ssStatusBar.Text = "状态栏"
        '
        'tsslPoweredBy
        '
        Me.tsslPoweredBy.AutoSize = False
        Me.tsslPoweredBy.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.tsslPoweredBy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsslPoweredBy.Name = "tsslPoweredBy"
        Me.tsslPoweredBy.Size = New System.Drawing.Size(200, 25)
        Me.tsslPoweredBy.Text = "Powered By: Sample Works"
        Me.tsslPoweredBy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tsslBuy
        '
        Me.tsslBuy.AutoSize = False
        Me.tsslBuy.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.tsslBuy.IsLink = True
        Me.tsslBuy.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.tsslBuy.Name = "tsslBuy"
        Me.tsslBuy.Size = New System.Drawing.Size(170, 25)
        Me.tsslBuy.Text = "购买 或 续期"
        '
        'tsslVersion
        '
        Me.tsslVersion.AutoSize = False
        Me.tsslVersion.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.tsslVersion.Name = "tsslVersion"
        Me.tsslVersion.Size = New System.Drawing.Size(130, 25)
        Me.tsslVersion.Text = "版本: 1.0.0.0"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTips, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(528, 205)
        Me.TableLayoutPanel1.TabIndex = 5
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.txtAppAmount, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnOpenApp, 3, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 43)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(522, 72)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("微软雅黑", 30.0!)
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(114, 72)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "打开"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtAppAmount
        '
        Me.txtAppAmount.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtAppAmount.Font = New System.Drawing.Font("微软雅黑", 20.0!)
        Me.txtAppAmount.Location = New System.Drawing.Point(123, 6)
        Me.txtAppAmount.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.txtAppAmount.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.txtAppAmount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtAppAmount.Name = "txtAppAmount"
        Me.txtAppAmount.Size = New System.Drawing.Size(94, 43)
        Me.txtAppAmount.TabIndex = 1
        Me.txtAppAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtAppAmount.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Font = New System.Drawing.Font("微软雅黑", 30.0!)
        Me.Label2.Location = New System.Drawing.Point(223, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(154, 72)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "个微信"
        '
        'btnOpenApp
        '
        Me.btnOpenApp.Font = New System.Drawing.Font("微软雅黑", 22.0!)
        Me.btnOpenApp.Location = New System.Drawing.Point(383, 3)
        Me.btnOpenApp.Name = "btnOpenApp"
        Me.btnOpenApp.Size = New System.Drawing.Size(131, 49)
        Me.btnOpenApp.TabIndex = 3
        Me.btnOpenApp.Text = "打 开"
        Me.btnOpenApp.UseVisualStyleBackColor = True
        '
        'lblTips
        '
        Me.lblTips.AutoSize = True
        Me.lblTips.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTips.ForeColor = System.Drawing.Color.DarkRed
        Me.lblTips.Location = New System.Drawing.Point(3, 166)
        Me.lblTips.Margin = New System.Windows.Forms.Padding(3, 11, 3, 0)
        Me.lblTips.Name = "lblTips"
        Me.lblTips.Size = New System.Drawing.Size(522, 21)
        Me.lblTips.TabIndex = 1
        Me.lblTips.Text = "说明：部分杀毒软件会误报，请允许所有或添加信任即可。"
        Me.lblTips.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Frm_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 21.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(528, 235)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.ssStatusBar)
        Me.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(5)
        Me.MaximizeBox = False
        Me.Name = "Frm_Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "电脑版微信多开助手"
        Me.ssStatusBar.ResumeLayout(False)
        Me.ssStatusBar.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.txtAppAmount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ssStatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents tsslPoweredBy As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslBuy As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslVersion As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtAppAmount As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnOpenApp As System.Windows.Forms.Button
    Friend WithEvents lblTips As System.Windows.Forms.Label

End Class
