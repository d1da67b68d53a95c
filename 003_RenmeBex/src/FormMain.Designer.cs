using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
namespace RenmeBex
{
    partial class FormMain
    {
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// 设计器支持所需的方法 - 不要修改
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FormMain));
            tableLayoutPanel1 = new TableLayoutPanel();
            tableLayoutPanel2 = new TableLayoutPanel();
            tableLayoutPanel3 = new TableLayoutPanel();
            tableLayoutPanel5 = new TableLayoutPanel();
            label1 = new Label();
            txtSupplier = new TextBox();
            label3 = new Label();
            cbbBrowser = new ComboBox();
            tableLayoutPanel6 = new TableLayoutPanel();
            rbtnPricePercent = new RadioButton();
            label2 = new Label();
            txtPercent = new TextBox();
            rbtnPriceSuggested = new RadioButton();
            chkLoginType = new CheckBox();
            tableLayoutPanel7 = new TableLayoutPanel();
            txtKeywords = new TextBox();
            label4 = new Label();
            cbbSortBy = new ComboBox();
            cbbSortField = new ComboBox();
            label6 = new Label();
            npdPauseTime = new NumericUpDown();
            label11 = new Label();
            label12 = new Label();
            tableLayoutPanel8 = new TableLayoutPanel();
            label5 = new Label();
            label7 = new Label();
            txtBeginPage = new TextBox();
            label8 = new Label();
            txtBeginNumber = new TextBox();
            label9 = new Label();
            txtQuantity = new TextBox();
            label10 = new Label();
            tableLayoutPanel4 = new TableLayoutPanel();
            btnAutoDistribution = new Button();
            btnOpenBrowser = new Button();
            btnStopDistribution = new Button();
            tabControl1 = new TabControl();
            tabPage1 = new TabPage();
            webBrowser1 = new WebBrowser();
            tabPage2 = new TabPage();
            rtxtLog = new RichTextBox();
            statusStrip1 = new StatusStrip();
            tsslExpireDate = new ToolStripStatusLabel();
            tsslBuy = new ToolStripStatusLabel();
            tsslWebSite = new ToolStripStatusLabel();
            tsslHelp = new ToolStripStatusLabel();
            tsslFeedback = new ToolStripStatusLabel();
            tsslLog = new ToolStripStatusLabel();
            tsslVersion = new ToolStripStatusLabel();
            timer1 = new System.Windows.Forms.Timer(components);
            tableLayoutPanel9 = new TableLayoutPanel();
            tableLayoutPanel1.SuspendLayout();
            tableLayoutPanel2.SuspendLayout();
            tableLayoutPanel3.SuspendLayout();
            tableLayoutPanel5.SuspendLayout();
            tableLayoutPanel6.SuspendLayout();
            tableLayoutPanel7.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)npdPauseTime).BeginInit();
            tableLayoutPanel8.SuspendLayout();
            tableLayoutPanel4.SuspendLayout();
            tabControl1.SuspendLayout();
            tabPage1.SuspendLayout();
            tabPage2.SuspendLayout();
            statusStrip1.SuspendLayout();
            tableLayoutPanel9.SuspendLayout();
            SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            tableLayoutPanel1.ColumnCount = 1;
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel1.Controls.Add(tableLayoutPanel2, 0, 0);
            tableLayoutPanel1.Controls.Add(tableLayoutPanel9, 0, 1);
            tableLayoutPanel1.Dock = DockStyle.Fill;
            tableLayoutPanel1.Location = new Point(0, 0);
            tableLayoutPanel1.Margin = new Padding(0);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            tableLayoutPanel1.RowCount = 3;
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 236F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 10F));
            tableLayoutPanel1.Size = new Size(849, 661);
            tableLayoutPanel1.TabIndex = 0;
            // 
            // tableLayoutPanel2
            // 
            tableLayoutPanel2.ColumnCount = 1;
            tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel2.Controls.Add(tableLayoutPanel3, 0, 0);
            tableLayoutPanel2.Controls.Add(tableLayoutPanel4, 0, 1);
            tableLayoutPanel2.Dock = DockStyle.Fill;
            tableLayoutPanel2.Location = new Point(0, 0);
            tableLayoutPanel2.Margin = new Padding(0);
            tableLayoutPanel2.Name = "tableLayoutPanel2";
            tableLayoutPanel2.RowCount = 2;
            tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 173F));
            tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tableLayoutPanel2.Size = new Size(849, 236);
            tableLayoutPanel2.TabIndex = 2;
            // 
            // tableLayoutPanel3
            // 
            tableLayoutPanel3.CellBorderStyle = TableLayoutPanelCellBorderStyle.Single;
            tableLayoutPanel3.ColumnCount = 1;
            tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel3.Controls.Add(tableLayoutPanel5, 0, 0);
            tableLayoutPanel3.Controls.Add(tableLayoutPanel6, 0, 3);
            tableLayoutPanel3.Controls.Add(tableLayoutPanel7, 0, 1);
            tableLayoutPanel3.Controls.Add(tableLayoutPanel8, 0, 2);
            tableLayoutPanel3.Dock = DockStyle.Fill;
            tableLayoutPanel3.Location = new Point(0, 0);
            tableLayoutPanel3.Margin = new Padding(0);
            tableLayoutPanel3.Name = "tableLayoutPanel3";
            tableLayoutPanel3.RowCount = 4;
            tableLayoutPanel3.RowStyles.Add(new RowStyle(SizeType.Absolute, 42F));
            tableLayoutPanel3.RowStyles.Add(new RowStyle(SizeType.Absolute, 42F));
            tableLayoutPanel3.RowStyles.Add(new RowStyle(SizeType.Absolute, 42F));
            tableLayoutPanel3.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tableLayoutPanel3.Size = new Size(849, 173);
            tableLayoutPanel3.TabIndex = 2;
            // 
            // tableLayoutPanel5
            // 
            tableLayoutPanel5.ColumnCount = 5;
            tableLayoutPanel5.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 120F));
            tableLayoutPanel5.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel5.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            tableLayoutPanel5.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 80F));
            tableLayoutPanel5.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 120F));
            tableLayoutPanel5.Controls.Add(label1, 0, 0);
            tableLayoutPanel5.Controls.Add(txtSupplier, 1, 0);
            tableLayoutPanel5.Controls.Add(label3, 3, 0);
            tableLayoutPanel5.Controls.Add(cbbBrowser, 4, 0);
            tableLayoutPanel5.Dock = DockStyle.Fill;
            tableLayoutPanel5.Font = new Font("微软雅黑", 10F);
            tableLayoutPanel5.Location = new Point(6, 6);
            tableLayoutPanel5.Margin = new Padding(5);
            tableLayoutPanel5.Name = "tableLayoutPanel5";
            tableLayoutPanel5.RowCount = 1;
            tableLayoutPanel5.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tableLayoutPanel5.Size = new Size(837, 32);
            tableLayoutPanel5.TabIndex = 0;
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.Location = new Point(3, 7);
            label1.Margin = new Padding(3, 7, 3, 0);
            label1.Name = "label1";
            label1.Size = new Size(114, 20);
            label1.TabIndex = 0;
            label1.Text = "供应商ID/名称：";
            // 
            // txtSupplier
            // 
            txtSupplier.Dock = DockStyle.Fill;
            txtSupplier.Font = new Font("微软雅黑", 12F);
            txtSupplier.Location = new Point(123, 3);
            txtSupplier.Name = "txtSupplier";
            txtSupplier.Size = new Size(491, 29);
            txtSupplier.TabIndex = 0;
            // 
            // label3
            // 
            label3.AutoSize = true;
            label3.Location = new Point(640, 7);
            label3.Margin = new Padding(3, 7, 3, 0);
            label3.Name = "label3";
            label3.Size = new Size(65, 20);
            label3.TabIndex = 2;
            label3.Text = "浏览器：";
            // 
            // cbbBrowser
            // 
            cbbBrowser.Dock = DockStyle.Fill;
            cbbBrowser.DropDownStyle = ComboBoxStyle.DropDownList;
            cbbBrowser.Font = new Font("微软雅黑", 10F);
            cbbBrowser.FormattingEnabled = true;
            cbbBrowser.Items.AddRange(new object[] { "Chrome", "Edge", "Safari", "Firefox" });
            cbbBrowser.Location = new Point(720, 3);
            cbbBrowser.Name = "cbbBrowser";
            cbbBrowser.Size = new Size(114, 27);
            cbbBrowser.TabIndex = 1;
            // 
            // tableLayoutPanel6
            // 
            tableLayoutPanel6.ColumnCount = 8;
            tableLayoutPanel6.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 150F));
            tableLayoutPanel6.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 10F));
            tableLayoutPanel6.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 120F));
            tableLayoutPanel6.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 80F));
            tableLayoutPanel6.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 30F));
            tableLayoutPanel6.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 40F));
            tableLayoutPanel6.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 200F));
            tableLayoutPanel6.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel6.Controls.Add(rbtnPricePercent, 2, 0);
            tableLayoutPanel6.Controls.Add(label2, 4, 0);
            tableLayoutPanel6.Controls.Add(txtPercent, 3, 0);
            tableLayoutPanel6.Controls.Add(rbtnPriceSuggested, 0, 0);
            tableLayoutPanel6.Controls.Add(chkLoginType, 6, 0);
            tableLayoutPanel6.Dock = DockStyle.Fill;
            tableLayoutPanel6.Font = new Font("微软雅黑", 10F);
            tableLayoutPanel6.Location = new Point(6, 135);
            tableLayoutPanel6.Margin = new Padding(5);
            tableLayoutPanel6.Name = "tableLayoutPanel6";
            tableLayoutPanel6.RowCount = 1;
            tableLayoutPanel6.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tableLayoutPanel6.Size = new Size(837, 32);
            tableLayoutPanel6.TabIndex = 1;
            // 
            // rbtnPricePercent
            // 
            rbtnPricePercent.AutoSize = true;
            rbtnPricePercent.Location = new Point(163, 4);
            rbtnPricePercent.Margin = new Padding(3, 4, 3, 3);
            rbtnPricePercent.Name = "rbtnPricePercent";
            rbtnPricePercent.Size = new Size(111, 24);
            rbtnPricePercent.TabIndex = 1;
            rbtnPricePercent.Text = "按供货价加价";
            rbtnPricePercent.UseVisualStyleBackColor = true;
            // 
            // label2
            // 
            label2.AutoSize = true;
            label2.Location = new Point(363, 6);
            label2.Margin = new Padding(3, 6, 3, 0);
            label2.Name = "label2";
            label2.Size = new Size(21, 20);
            label2.TabIndex = 3;
            label2.Text = "%";
            // 
            // txtPercent
            // 
            txtPercent.Dock = DockStyle.Fill;
            txtPercent.Font = new Font("微软雅黑", 12F);
            txtPercent.Location = new Point(283, 3);
            txtPercent.Name = "txtPercent";
            txtPercent.Size = new Size(74, 29);
            txtPercent.TabIndex = 2;
            txtPercent.Text = "20";
            // 
            // rbtnPriceSuggested
            // 
            rbtnPriceSuggested.AutoSize = true;
            rbtnPriceSuggested.Checked = true;
            rbtnPriceSuggested.Font = new Font("微软雅黑", 10F);
            rbtnPriceSuggested.Location = new Point(3, 4);
            rbtnPriceSuggested.Margin = new Padding(3, 4, 3, 3);
            rbtnPriceSuggested.Name = "rbtnPriceSuggested";
            rbtnPriceSuggested.Size = new Size(125, 24);
            rbtnPriceSuggested.TabIndex = 0;
            rbtnPriceSuggested.TabStop = true;
            rbtnPriceSuggested.Text = "填入建议零售价";
            rbtnPriceSuggested.UseVisualStyleBackColor = true;
            // 
            // chkLoginType
            // 
            chkLoginType.AutoSize = true;
            chkLoginType.Location = new Point(433, 5);
            chkLoginType.Margin = new Padding(3, 5, 3, 3);
            chkLoginType.Name = "chkLoginType";
            chkLoginType.Size = new Size(140, 24);
            chkLoginType.TabIndex = 3;
            chkLoginType.Text = "是否手机扫码登录";
            chkLoginType.UseVisualStyleBackColor = true;
            // 
            // tableLayoutPanel7
            // 
            tableLayoutPanel7.ColumnCount = 11;
            tableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 100F));
            tableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 180F));
            tableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 10F));
            tableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 60F));
            tableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 70F));
            tableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 150F));
            tableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 10F));
            tableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 60F));
            tableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 90F));
            tableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 90F));
            tableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel7.Controls.Add(txtKeywords, 1, 0);
            tableLayoutPanel7.Controls.Add(label4, 0, 0);
            tableLayoutPanel7.Controls.Add(cbbSortBy, 9, 0);
            tableLayoutPanel7.Controls.Add(cbbSortField, 8, 0);
            tableLayoutPanel7.Controls.Add(label6, 7, 0);
            tableLayoutPanel7.Controls.Add(npdPauseTime, 4, 0);
            tableLayoutPanel7.Controls.Add(label11, 3, 0);
            tableLayoutPanel7.Controls.Add(label12, 5, 0);
            tableLayoutPanel7.Dock = DockStyle.Fill;
            tableLayoutPanel7.Font = new Font("微软雅黑", 10F);
            tableLayoutPanel7.Location = new Point(4, 47);
            tableLayoutPanel7.Name = "tableLayoutPanel7";
            tableLayoutPanel7.RowCount = 1;
            tableLayoutPanel7.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tableLayoutPanel7.Size = new Size(841, 36);
            tableLayoutPanel7.TabIndex = 1;
            // 
            // txtKeywords
            // 
            txtKeywords.Dock = DockStyle.Fill;
            txtKeywords.Font = new Font("微软雅黑", 12F);
            txtKeywords.Location = new Point(103, 3);
            txtKeywords.Name = "txtKeywords";
            txtKeywords.Size = new Size(174, 29);
            txtKeywords.TabIndex = 0;
            // 
            // label4
            // 
            label4.AutoSize = true;
            label4.Location = new Point(3, 7);
            label4.Margin = new Padding(3, 7, 3, 0);
            label4.Name = "label4";
            label4.Size = new Size(93, 20);
            label4.TabIndex = 0;
            label4.Text = "搜索关键字：";
            // 
            // cbbSortBy
            // 
            cbbSortBy.Dock = DockStyle.Fill;
            cbbSortBy.DropDownStyle = ComboBoxStyle.DropDownList;
            cbbSortBy.Font = new Font("微软雅黑", 10F);
            cbbSortBy.FormattingEnabled = true;
            cbbSortBy.Location = new Point(733, 3);
            cbbSortBy.Name = "cbbSortBy";
            cbbSortBy.Size = new Size(84, 27);
            cbbSortBy.TabIndex = 3;
            // 
            // cbbSortField
            // 
            cbbSortField.Dock = DockStyle.Fill;
            cbbSortField.DropDownStyle = ComboBoxStyle.DropDownList;
            cbbSortField.Font = new Font("微软雅黑", 10F);
            cbbSortField.FormattingEnabled = true;
            cbbSortField.Location = new Point(643, 3);
            cbbSortField.Name = "cbbSortField";
            cbbSortField.Size = new Size(84, 27);
            cbbSortField.TabIndex = 2;
            // 
            // label6
            // 
            label6.AutoSize = true;
            label6.Dock = DockStyle.Right;
            label6.Location = new Point(586, 7);
            label6.Margin = new Padding(3, 7, 3, 0);
            label6.Name = "label6";
            label6.Size = new Size(51, 29);
            label6.TabIndex = 0;
            label6.Text = "排序：";
            // 
            // npdPauseTime
            // 
            npdPauseTime.Dock = DockStyle.Fill;
            npdPauseTime.Font = new Font("微软雅黑", 12F);
            npdPauseTime.Increment = new decimal(new int[] { 5, 0, 0, 0 });
            npdPauseTime.Location = new Point(353, 3);
            npdPauseTime.Maximum = new decimal(new int[] { 60, 0, 0, 0 });
            npdPauseTime.Name = "npdPauseTime";
            npdPauseTime.Size = new Size(64, 29);
            npdPauseTime.TabIndex = 1;
            // 
            // label11
            // 
            label11.AutoSize = true;
            label11.Dock = DockStyle.Right;
            label11.Location = new Point(310, 7);
            label11.Margin = new Padding(3, 7, 3, 0);
            label11.Name = "label11";
            label11.Size = new Size(37, 29);
            label11.TabIndex = 5;
            label11.Text = "等待";
            // 
            // label12
            // 
            label12.AutoSize = true;
            label12.Location = new Point(423, 7);
            label12.Margin = new Padding(3, 7, 3, 0);
            label12.Name = "label12";
            label12.Size = new Size(138, 20);
            label12.TabIndex = 7;
            label12.Text = "秒让我设置筛选条件,";
            // 
            // tableLayoutPanel8
            // 
            tableLayoutPanel8.ColumnCount = 9;
            tableLayoutPanel8.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 50F));
            tableLayoutPanel8.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 80F));
            tableLayoutPanel8.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 50F));
            tableLayoutPanel8.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 80F));
            tableLayoutPanel8.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 130F));
            tableLayoutPanel8.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 90F));
            tableLayoutPanel8.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 80F));
            tableLayoutPanel8.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 160F));
            tableLayoutPanel8.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel8.Controls.Add(label5, 5, 0);
            tableLayoutPanel8.Controls.Add(label7, 0, 0);
            tableLayoutPanel8.Controls.Add(txtBeginPage, 1, 0);
            tableLayoutPanel8.Controls.Add(label8, 2, 0);
            tableLayoutPanel8.Controls.Add(txtBeginNumber, 3, 0);
            tableLayoutPanel8.Controls.Add(label9, 4, 0);
            tableLayoutPanel8.Controls.Add(txtQuantity, 6, 0);
            tableLayoutPanel8.Controls.Add(label10, 7, 0);
            tableLayoutPanel8.Dock = DockStyle.Fill;
            tableLayoutPanel8.Font = new Font("微软雅黑", 10F);
            tableLayoutPanel8.Location = new Point(4, 90);
            tableLayoutPanel8.Name = "tableLayoutPanel8";
            tableLayoutPanel8.RowCount = 1;
            tableLayoutPanel8.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tableLayoutPanel8.Size = new Size(841, 36);
            tableLayoutPanel8.TabIndex = 2;
            // 
            // label5
            // 
            label5.AutoSize = true;
            label5.Location = new Point(393, 5);
            label5.Margin = new Padding(3, 5, 3, 0);
            label5.Name = "label5";
            label5.Size = new Size(79, 20);
            label5.TabIndex = 0;
            label5.Text = "铺货数量：";
            // 
            // label7
            // 
            label7.AutoSize = true;
            label7.Location = new Point(3, 5);
            label7.Margin = new Padding(3, 5, 3, 0);
            label7.Name = "label7";
            label7.Size = new Size(37, 20);
            label7.TabIndex = 0;
            label7.Text = "从第";
            // 
            // txtBeginPage
            // 
            txtBeginPage.Dock = DockStyle.Fill;
            txtBeginPage.Location = new Point(53, 3);
            txtBeginPage.Name = "txtBeginPage";
            txtBeginPage.Size = new Size(74, 25);
            txtBeginPage.TabIndex = 1;
            txtBeginPage.Text = "1";
            txtBeginPage.TextAlign = HorizontalAlignment.Center;
            // 
            // label8
            // 
            label8.AutoSize = true;
            label8.Location = new Point(133, 5);
            label8.Margin = new Padding(3, 5, 3, 0);
            label8.Name = "label8";
            label8.Size = new Size(37, 20);
            label8.TabIndex = 2;
            label8.Text = "页第";
            // 
            // txtBeginNumber
            // 
            txtBeginNumber.Dock = DockStyle.Fill;
            txtBeginNumber.Location = new Point(183, 3);
            txtBeginNumber.Name = "txtBeginNumber";
            txtBeginNumber.ReadOnly = true;
            txtBeginNumber.Size = new Size(74, 25);
            txtBeginNumber.TabIndex = 3;
            txtBeginNumber.Text = "1";
            txtBeginNumber.TextAlign = HorizontalAlignment.Center;
            // 
            // label9
            // 
            label9.AutoSize = true;
            label9.Location = new Point(263, 5);
            label9.Margin = new Padding(3, 5, 3, 0);
            label9.Name = "label9";
            label9.Size = new Size(121, 20);
            label9.TabIndex = 4;
            label9.Text = "个商品开始铺货，";
            // 
            // txtQuantity
            // 
            txtQuantity.Dock = DockStyle.Fill;
            txtQuantity.Font = new Font("微软雅黑", 10F);
            txtQuantity.Location = new Point(483, 3);
            txtQuantity.Name = "txtQuantity";
            txtQuantity.Size = new Size(74, 25);
            txtQuantity.TabIndex = 2;
            txtQuantity.Text = "0";
            // 
            // label10
            // 
            label10.AutoSize = true;
            label10.Location = new Point(563, 5);
            label10.Margin = new Padding(3, 5, 3, 0);
            label10.Name = "label10";
            label10.Size = new Size(147, 20);
            label10.TabIndex = 5;
            label10.Text = "（0 表示不限制数量）";
            // 
            // tableLayoutPanel4
            // 
            tableLayoutPanel4.ColumnCount = 7;
            tableLayoutPanel4.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            tableLayoutPanel4.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 200F));
            tableLayoutPanel4.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 50F));
            tableLayoutPanel4.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 200F));
            tableLayoutPanel4.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 50F));
            tableLayoutPanel4.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 200F));
            tableLayoutPanel4.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            tableLayoutPanel4.Controls.Add(btnAutoDistribution, 3, 0);
            tableLayoutPanel4.Controls.Add(btnOpenBrowser, 1, 0);
            tableLayoutPanel4.Controls.Add(btnStopDistribution, 5, 0);
            tableLayoutPanel4.Dock = DockStyle.Fill;
            tableLayoutPanel4.Location = new Point(5, 178);
            tableLayoutPanel4.Margin = new Padding(5);
            tableLayoutPanel4.Name = "tableLayoutPanel4";
            tableLayoutPanel4.RowCount = 1;
            tableLayoutPanel4.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tableLayoutPanel4.Size = new Size(839, 53);
            tableLayoutPanel4.TabIndex = 3;
            // 
            // btnAutoDistribution
            // 
            btnAutoDistribution.Dock = DockStyle.Fill;
            btnAutoDistribution.Location = new Point(324, 5);
            btnAutoDistribution.Margin = new Padding(5);
            btnAutoDistribution.Name = "btnAutoDistribution";
            btnAutoDistribution.Size = new Size(190, 43);
            btnAutoDistribution.TabIndex = 1;
            btnAutoDistribution.Text = "自动铺货";
            btnAutoDistribution.UseVisualStyleBackColor = true;
            btnAutoDistribution.Click += btnAutoDistribution_Click;
            // 
            // btnOpenBrowser
            // 
            btnOpenBrowser.Dock = DockStyle.Fill;
            btnOpenBrowser.Location = new Point(74, 5);
            btnOpenBrowser.Margin = new Padding(5);
            btnOpenBrowser.Name = "btnOpenBrowser";
            btnOpenBrowser.Size = new Size(190, 43);
            btnOpenBrowser.TabIndex = 0;
            btnOpenBrowser.Text = "打开抖店登录页面";
            btnOpenBrowser.UseVisualStyleBackColor = true;
            btnOpenBrowser.Click += btnOpenBrowser_Click;
            // 
            // btnStopDistribution
            // 
            btnStopDistribution.Dock = DockStyle.Fill;
            btnStopDistribution.Location = new Point(572, 3);
            btnStopDistribution.Name = "btnStopDistribution";
            btnStopDistribution.Size = new Size(194, 47);
            btnStopDistribution.TabIndex = 2;
            btnStopDistribution.Text = "停止铺货";
            btnStopDistribution.UseVisualStyleBackColor = true;
            btnStopDistribution.Click += btnStopDistribution_Click;
            // 
            // tabControl1
            // 
            tabControl1.Controls.Add(tabPage1);
            tabControl1.Controls.Add(tabPage2);
            tabControl1.Dock = DockStyle.Fill;
            tabControl1.Location = new Point(4, 4);
            tabControl1.Margin = new Padding(3, 3, 3, 20);
            tabControl1.Name = "tabControl1";
            tabControl1.SelectedIndex = 0;
            tabControl1.Size = new Size(835, 384);
            tabControl1.TabIndex = 3;
            // 
            // tabPage1
            // 
            tabPage1.Controls.Add(webBrowser1);
            tabPage1.Location = new Point(4, 30);
            tabPage1.Name = "tabPage1";
            tabPage1.Padding = new Padding(3);
            tabPage1.Size = new Size(827, 350);
            tabPage1.TabIndex = 0;
            tabPage1.Text = "  使用帮助  ";
            tabPage1.UseVisualStyleBackColor = true;
            // 
            // webBrowser1
            // 
            webBrowser1.Dock = DockStyle.Fill;
            webBrowser1.Location = new Point(3, 3);
            webBrowser1.MinimumSize = new Size(20, 20);
            webBrowser1.Name = "webBrowser1";
            webBrowser1.Size = new Size(821, 344);
            webBrowser1.TabIndex = 0;
            // 
            // tabPage2
            // 
            tabPage2.Controls.Add(rtxtLog);
            tabPage2.Location = new Point(4, 30);
            tabPage2.Name = "tabPage2";
            tabPage2.Padding = new Padding(3);
            tabPage2.Size = new Size(835, 358);
            tabPage2.TabIndex = 1;
            tabPage2.Text = "  铺货进度  ";
            tabPage2.UseVisualStyleBackColor = true;
            // 
            // rtxtLog
            // 
            rtxtLog.BackColor = Color.WhiteSmoke;
            rtxtLog.Dock = DockStyle.Fill;
            rtxtLog.Font = new Font("微软雅黑", 10F, FontStyle.Regular, GraphicsUnit.Point, 134);
            rtxtLog.ForeColor = SystemColors.WindowText;
            rtxtLog.Location = new Point(3, 3);
            rtxtLog.Name = "rtxtLog";
            rtxtLog.ReadOnly = true;
            rtxtLog.Size = new Size(829, 352);
            rtxtLog.TabIndex = 3;
            rtxtLog.Text = "";
            // 
            // statusStrip1
            // 
            statusStrip1.AutoSize = false;
            statusStrip1.Font = new Font("微软雅黑", 9F, FontStyle.Regular, GraphicsUnit.Point, 134);
            statusStrip1.Items.AddRange(new ToolStripItem[] { tsslExpireDate, tsslBuy, tsslWebSite, tsslHelp, tsslFeedback, tsslLog, tsslVersion });
            statusStrip1.Location = new Point(0, 631);
            statusStrip1.Name = "statusStrip1";
            statusStrip1.Size = new Size(849, 30);
            statusStrip1.TabIndex = 1;
            statusStrip1.Text = "状态栏";
            // 
            // tsslExpireDate
            // 
            tsslExpireDate.ImageAlign = ContentAlignment.MiddleLeft;
            tsslExpireDate.Name = "tsslExpireDate";
            tsslExpireDate.Size = new Size(254, 25);
            tsslExpireDate.Spring = true;
            tsslExpireDate.Text = "授权状态：未授权";
            tsslExpireDate.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // tsslBuy
            // 
            tsslBuy.AutoSize = false;
            tsslBuy.BorderSides = ToolStripStatusLabelBorderSides.Left;
            tsslBuy.ForeColor = Color.Blue;
            tsslBuy.IsLink = true;
            tsslBuy.LinkBehavior = LinkBehavior.NeverUnderline;
            tsslBuy.Name = "tsslBuy";
            tsslBuy.Size = new Size(100, 25);
            tsslBuy.Text = "购买授权";
            tsslBuy.Click += tsslBuy_Click;
            // 
            // tsslWebSite
            // 
            tsslWebSite.AutoSize = false;
            tsslWebSite.BorderSides = ToolStripStatusLabelBorderSides.Left;
            tsslWebSite.ForeColor = Color.Blue;
            tsslWebSite.IsLink = true;
            tsslWebSite.LinkBehavior = LinkBehavior.NeverUnderline;
            tsslWebSite.Name = "tsslWebSite";
            tsslWebSite.Size = new Size(80, 25);
            tsslWebSite.Text = "官网";
            tsslWebSite.Click += tsslWebSite_Click;
            // 
            // tsslHelp
            // 
            tsslHelp.AutoSize = false;
            tsslHelp.BorderSides = ToolStripStatusLabelBorderSides.Left;
            tsslHelp.IsLink = true;
            tsslHelp.LinkBehavior = LinkBehavior.NeverUnderline;
            tsslHelp.LinkColor = Color.Blue;
            tsslHelp.Name = "tsslHelp";
            tsslHelp.Size = new Size(80, 25);
            tsslHelp.Text = "帮助";
            tsslHelp.Click += tsslHelp_Click;
            // 
            // tsslFeedback
            // 
            tsslFeedback.AutoSize = false;
            tsslFeedback.BorderSides = ToolStripStatusLabelBorderSides.Left;
            tsslFeedback.IsLink = true;
            tsslFeedback.LinkBehavior = LinkBehavior.NeverUnderline;
            tsslFeedback.Name = "tsslFeedback";
            tsslFeedback.Size = new Size(100, 25);
            tsslFeedback.Text = "意见反馈";
            tsslFeedback.Click += tsslFeedback_Click;
            // 
            // tsslLog
            // 
            tsslLog.AutoSize = false;
            tsslLog.BorderSides = ToolStripStatusLabelBorderSides.Left;
            tsslLog.IsLink = true;
            tsslLog.LinkBehavior = LinkBehavior.NeverUnderline;
            tsslLog.Name = "tsslLog";
            tsslLog.Size = new Size(100, 25);
            tsslLog.Text = "查看铺货日志";
            tsslLog.Click += tsslLog_Click;
            // 
            // tsslVersion
            // 
            tsslVersion.AutoSize = false;
            tsslVersion.BorderSides = ToolStripStatusLabelBorderSides.Left;
            tsslVersion.Name = "tsslVersion";
            tsslVersion.Size = new Size(120, 25);
            tsslVersion.Text = "版本号：1.0.0.0";
            // 
            // timer1
            // 
            timer1.Enabled = true;
            timer1.Interval = 900000;
            timer1.Tick += timer1_Tick;
            // 
            // tableLayoutPanel9
            // 
            tableLayoutPanel9.CellBorderStyle = TableLayoutPanelCellBorderStyle.Single;
            tableLayoutPanel9.ColumnCount = 1;
            tableLayoutPanel9.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            tableLayoutPanel9.Controls.Add(tabControl1, 0, 0);
            tableLayoutPanel9.Dock = DockStyle.Fill;
            tableLayoutPanel9.Location = new Point(3, 239);
            tableLayoutPanel9.Name = "tableLayoutPanel9";
            tableLayoutPanel9.RowCount = 1;
            tableLayoutPanel9.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            tableLayoutPanel9.Size = new Size(843, 409);
            tableLayoutPanel9.TabIndex = 3;
            // 
            // FormMain
            // 
            AutoScaleDimensions = new SizeF(10F, 21F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(849, 661);
            Controls.Add(statusStrip1);
            Controls.Add(tableLayoutPanel1);
            Font = new Font("微软雅黑", 12F, FontStyle.Regular, GraphicsUnit.Point, 134);
            Icon = (Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            Margin = new Padding(5);
            MinimumSize = new Size(860, 600);
            Name = "FormMain";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "抖店自动铺货助手";
            FormClosing += FormMain_FormClosing;
            Load += FormMain_Load;
            Shown += FormMain_Shown;
            KeyUp += FormMain_KeyUp;
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel2.ResumeLayout(false);
            tableLayoutPanel3.ResumeLayout(false);
            tableLayoutPanel5.ResumeLayout(false);
            tableLayoutPanel5.PerformLayout();
            tableLayoutPanel6.ResumeLayout(false);
            tableLayoutPanel6.PerformLayout();
            tableLayoutPanel7.ResumeLayout(false);
            tableLayoutPanel7.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)npdPauseTime).EndInit();
            tableLayoutPanel8.ResumeLayout(false);
            tableLayoutPanel8.PerformLayout();
            tableLayoutPanel4.ResumeLayout(false);
            tabControl1.ResumeLayout(false);
            tabPage1.ResumeLayout(false);
            tabPage2.ResumeLayout(false);
            statusStrip1.ResumeLayout(false);
            statusStrip1.PerformLayout();
            tableLayoutPanel9.ResumeLayout(false);
            ResumeLayout(false);
        }

        #endregion

        private TableLayoutPanel tableLayoutPanel1;
        private Button btnOpenBrowser;
        private Button btnAutoDistribution;
        private TableLayoutPanel tableLayoutPanel2;
        private TableLayoutPanel tableLayoutPanel3;
        private RichTextBox rtxtLog;
        private TableLayoutPanel tableLayoutPanel4;
        private TableLayoutPanel tableLayoutPanel5;
        private Label label1;
        private TextBox txtSupplier;
        private TableLayoutPanel tableLayoutPanel6;
        private RadioButton rbtnPricePercent;
        private RadioButton rbtnPriceSuggested;
        private TextBox txtPercent;
        private Label label2;
        private Label label3;
        private ComboBox cbbBrowser;
        private ToolStripStatusLabel tsslBuy;
        private ToolStripStatusLabel tsslVersion;
        private ToolStripStatusLabel tsslExpireDate;
        private StatusStrip statusStrip1;
        private System.Windows.Forms.Timer timer1;
        private ToolStripStatusLabel tsslWebSite;
        private TableLayoutPanel tableLayoutPanel7;
        private Label label4;
        private TextBox txtKeywords;
        private ComboBox cbbSortField;
        private ComboBox cbbSortBy;
        private Label label5;
        private Label label6;
        private TextBox txtQuantity;
        private ToolStripStatusLabel tsslHelp;
        private ToolStripStatusLabel tsslLog;
        private ToolStripStatusLabel tsslFeedback;
        private Button btnStopDistribution;
        private TableLayoutPanel tableLayoutPanel8;
        private Label label7;
        private TextBox txtBeginPage;
        private Label label8;
        private TextBox txtBeginNumber;
        private Label label9;
        private Label label10;
        private CheckBox chkLoginType;
        private Label label11;
        private Label label12;
        private NumericUpDown npdPauseTime;
        private TabControl tabControl1;
        private TabPage tabPage1;
        private TabPage tabPage2;
        private WebBrowser webBrowser1;
        private TableLayoutPanel tableLayoutPanel9;
    }
}
