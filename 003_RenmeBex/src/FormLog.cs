/*
 * Shows the log file at Local.PuHuoLogFile in a read-only box that fills an 800×500 window,
 * reading it once each time the form loads.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace RenmeBex
{
    /// <summary>
    /// 铺货日志：显示铺货日志文件 Local.PuHuoLogFile 的内容
    /// </summary>
    public partial class FormLog : Form
    {
        private RichTextBox rtxtLog;

        public FormLog()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            rtxtLog = new RichTextBox();
            SuspendLayout();
            rtxtLog.Dock = DockStyle.Fill;
            rtxtLog.Font = new Font("微软雅黑", 10F);
            rtxtLog.Name = "rtxtLog";
            rtxtLog.ReadOnly = true;
            ClientSize = new Size(800, 500);
            Controls.Add(rtxtLog);
            Name = "FormLog";
            StartPosition = FormStartPosition.CenterParent;
            Text = "铺货日志";
            Load += FormLog_Load;
            ResumeLayout(false);
        }

        private void FormLog_Load(object sender, EventArgs e)
        {
            try
            {
                // A missing file gives a fixed message, and any read error is shown in the box
                // instead of being thrown.
                if (File.Exists(Local.PuHuoLogFile))
                {
                    rtxtLog.Text = File.ReadAllText(Local.PuHuoLogFile);
                }
                else
                {
                    rtxtLog.Text = "还没有铺货日志。";
                }
            }
            catch (Exception ex)
            {
                rtxtLog.Text = "读取铺货日志时出错：" + ex.Message;
            }
        }
    }
}
