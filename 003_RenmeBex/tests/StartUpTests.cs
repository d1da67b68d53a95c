/*
 * Starts FormMain the way the program does and checks start-up, the status-bar links, the log
 * viewer and the daily licence recheck. Folder prepares the working folder plus DouDian.config and
 * config.ini, and Open shows the form and waits until it has gone away or set psToday1. Get and
 * Set reach FormMain's private instance fields by name, and BrowserTests uses them too. The
 * licence server named in DouDian.config refuses every request, and TimeOffset shifts the date the
 * time server answers.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using DalroVel.Tests;
using Xunit;
using static DalroVel.Tests.Ui;

namespace RenmeBex.Tests
{
    /// <summary>
    /// RenmeBex.exe's start-up, links, log viewer and date timer through FormMain, against the
    /// update, licence and time stand-ins (stubs/StandIns).
    /// </summary>
    public class StartUpTests
    {
        /// <summary>
        /// Both files live in the directory of the test binaries, not in the new folder, so every
        /// test overwrites the same copies.
        /// </summary>
        static readonly string psAppConfigFile = AppContext.BaseDirectory + "DouDian.config";
        static readonly string psIniFile = AppContext.BaseDirectory + "config.ini";
        const string psBuyUrl = "http://127.0.0.1:8702/pay/order.aspx";

        /// <summary>A folder like the one RenmeBex.exe runs in, made current, its config and the config.ini the build ships beside the exe.</summary>
        internal static string Folder(bool bConfig = true)
        {
            string sDir = NewFolder();
            Environment.CurrentDirectory = sDir;
            // The config.ini from the build output replaces whatever copy is already there.
            File.Copy(Path.Combine(Repo, "003_RenmeBex", "src", "bin", "Debug", "net48", "config.ini"), psIniFile, true);
            // Deleted first so that Folder(false) leaves no DouDian.config; R1 then finds it
            // written back with an empty SlsUrl.
            File.Delete(psAppConfigFile);
            if (bConfig)
            {
                File.WriteAllText(psAppConfigFile, "<QualanixDouDian><BuyUrl>" + psBuyUrl + "</BuyUrl><SlsUrl>http://127.0.0.1:8702/sls/key.aspx</SlsUrl><Tips>提示</Tips></QualanixDouDian>");
            }
            return sDir;
        }

        /// <summary>Starts FormMain as the program does; the library's registration form is closed by the user.</summary>
        internal static FormMain Open()
        {
            var f = new FormMain();
            f.Show();
            // The form counts as ready once it has been disposed or hidden, which happens when
            // start-up closes it, or once psToday1 is no longer empty.
            Assert.True(Ui.WaitFor(() => f.IsDisposed || !f.Visible || (string)Get(f, "psToday1") != ""));
            return f;
        }

        /// <summary>
        /// Searches the whole control tree for statusStrip1 and takes its item by name; a form
        /// without that strip throws.
        /// </summary>
        internal static ToolStripItem Item(Form f, string sName) => ((StatusStrip)f.Controls.Find("statusStrip1", true)[0]).Items[sName];
        /// <summary>
        /// Only private instance fields are found. A wrong name gives null here, so Get and Set
        /// then throw NullReferenceException.
        /// </summary>
        internal static FieldInfo Field(string sName) => typeof(FormMain).GetField(sName, BindingFlags.NonPublic | BindingFlags.Instance);
        internal static object Get(FormMain f, string sName) => Field(sName).GetValue(f);
        internal static void Set(FormMain f, string sName, object oValue) => Field(sName).SetValue(f, oValue);

        /// <summary>
        /// Asks the time server to move the date it answers by iDays; R1 sets it back to 0 in a
        /// finally.
        /// </summary>
        static void TimeOffset(int iDays) => new WebClient().DownloadString("http://license.vendor.example/server/time/offset?days=" + iDays);

        [Fact]
        public void R1_StartUp_UpdatesOrLoadsConfigAndIniAndIsRefusedByTheLicenceServer()
        {
            Ui.RunRegistered(u =>
            {
                string sDir = Folder();
                // An update config at version 1.0.0, pointing at the update server's Update.xml,
                // together with Update.exe copied from a command script, makes start-up close the
                // form. The test then waits for MultiApp.log to appear.
                File.WriteAllText(Path.Combine(sDir, "Config.cfg"), "<Config><Update><Version>1.0.0</Version><NewUpdateConfigFile>http://127.0.0.1:8701/Update.xml</NewUpdateConfigFile></Update></Config>");
                File.Copy(Path.Combine(Repo, "stubs", "MultiApp", "MultiApp.cmd"), Path.Combine(sDir, "Update.exe"));
                using (var f = Open()) Assert.True(Ui.WaitFor(() => f.IsDisposed || !f.Visible));
                Assert.True(Ui.WaitFor(() => File.Exists(Path.Combine(sDir, "MultiApp.log"))));

                // Without DouDian.config the program writes one itself with an empty SlsUrl, and
                // the sort boxes still start with their caption items.
                Folder(false);
                using (var f = Open())
                {
                    Assert.Contains("<SlsUrl></SlsUrl>", File.ReadAllText(psAppConfigFile));
                    Assert.Equal(new[] { "排序字段", "销量", "价格", "上架时间", "排序方式", "升序", "降序" },
                        Find<ComboBox>(f, "cbbSortField").Items.Cast<string>().Concat(Find<ComboBox>(f, "cbbSortBy").Items.Cast<string>()).ToArray());
                }

                Folder();
                // Out-of-range or unreadable values fall back: pausetime 99 shows 0, empty sortby
                // shows the caption 排序方式, beginpage x shows 1 and quantity abc shows 0.
                // Beginnumber 3 is kept.
                File.WriteAllText(psIniFile, "[qualanix]\nsuplier=12345\nbrowser=Chrome\nkeywords=茶杯\npausetime=99\nsortfield=价格\nsortby=\n" +
                                             "beginpage=x\nbeginnumber=3\nquantity=abc\nprice=Percent\npercent=15\nlogintype=1\n");
                using (var f = Open())
                {
                    Assert.Equal(psBuyUrl, Get(f, "psBuyUrl"));
                    Assert.Equal("http://127.0.0.1:8702/sls/key.aspx", Get(f, "psSlsUrl"));
                    Assert.Equal(new[] { "12345", "Chrome", "茶杯", "0", "价格", "排序方式", "1", "3", "0", "15" },
                        new[] { "txtSupplier", "cbbBrowser", "txtKeywords", "npdPauseTime", "cbbSortField", "cbbSortBy", "txtBeginPage", "txtBeginNumber", "txtQuantity", "txtPercent" }
                            .Select(s => Find<Control>(f, s).Text).ToArray());
                    Assert.True(Find<RadioButton>(f, "rbtnPricePercent").Checked);
                    Assert.True(Find<CheckBox>(f, "chkLoginType").Checked);
                    // On a correct date the check records today and, once refused, leaves the
                    // licence off without a date dialog.
                    Assert.Equal(DateTime.Today.ToString("yyyy-MM-dd"), Get(f, "psToday1"));
                    Assert.False((bool)Get(f, "pbRegister"));
                    Assert.Equal("授权状态：未授权", Item(f, "tsslExpireDate").Text);
                    Assert.DoesNotContain(u.Dialogs, s => s.Contains("系统日期"));
                }

                // One day ahead makes the check report a wrong system date and leave psSN empty;
                // the finally restores offset 0 for the other tests.
                TimeOffset(1);
                try
                {
                    using (var f = Open())
                    {
                        Assert.Contains("您的系统日期可能不正确，请调整成正确的日期后再试。", u.Dialogs);
                        Assert.Equal("", Get(f, "psSN"));
                        Assert.False((bool)Get(f, "pbRegister"));
                    }
                }
                finally
                {
                    TimeOffset(0);
                }
            });
        }

        [Fact]
        public void R5_LinksOpenBuyWithCodeAndSerial_WebSite_Help_Feedback()
        {
            Ui.RunRegistered(u =>
            {
                Folder();
                using (var f = Open())
                {
                    Ui.Opened.Clear();
                    foreach (string s in new[] { "tsslBuy", "tsslWebSite", "tsslHelp", "tsslFeedback" }) Item(f, s).PerformClick();
                    var gen = (DalroVel.GF)Get(f, "gen");
                    string sPwd = (string)Get(f, "psPwd");
                    // The buy link carries psMarker and psSN, each passed through EnDes with
                    // psPwd, as the code and sn query values, in click order with the other three
                    // URLs.
                    string sCode = "code=" + gen.EnDes((string)Get(f, "psMarker"), sPwd, false) + "&sn=" + gen.EnDes((string)Get(f, "psSN"), sPwd, false);
                    Assert.Equal(new[] { psBuyUrl + "?" + sCode, (string)Get(f, "psWebSiteUrl"), (string)Get(f, "psHelp2Url"), (string)Get(f, "psFeedbackUrl") }, Ui.Opened.ToArray());
                    Assert.NotEqual("", Get(f, "psSN"));
                }
            });
        }

        [Fact]
        public void R6_LogViewerShowsThePuHuoLog()
        {
            Ui.RunRegistered(u =>
            {
                Folder();
                using (var f = Open())
                {
                    // PuHuoLogFile is used with its backslashes turned to forward slashes, and the
                    // file is deleted so the viewer shows the no-log message.
                    File.Delete(Local.PuHuoLogFile.Replace('\\', '/'));
                    Item(f, "tsslLog").PerformClick();
                    // The last FormLog in Application.OpenForms is taken as the one just opened.
                    var oLog = Application.OpenForms.OfType<FormLog>().Last();
                    Assert.Equal("还没有铺货日志。", Find<RichTextBox>(oLog, "rtxtLog").Text);
                    oLog.Close();
                    Set(f, "pbRegister", true);
                    // A licensed run with no browser open only logs a hint, which the viewer then
                    // shows from the log file.
                    Find<Button>(f, "btnAutoDistribution").PerformClick();
                    Item(f, "tsslLog").PerformClick();
                    oLog = Application.OpenForms.OfType<FormLog>().Last();
                    Assert.Contains("请先选择正确的浏览器，再打开抖店登录页面并登录，然后点自动铺货。", Find<RichTextBox>(oLog, "rtxtLog").Text);
                    oLog.Close();
                }
            });
        }

        [Fact]
        public void R7_TimerRerunsTheLicenceCheckWhenTheDateChanged()
        {
            Ui.RunRegistered(u =>
            {
                Folder();
                using (var f = Open())
                {
                    // timer1_Tick is private, so it is called by reflection with a null sender.
                    MethodInfo miTick = typeof(FormMain).GetMethod("timer1_Tick", BindingFlags.NonPublic | BindingFlags.Instance);
                    Set(f, "pbRegister", true);
                    miTick.Invoke(f, new object[] { null, EventArgs.Empty });
                    Assert.True((bool)Get(f, "pbRegister"));
                    // An old psToday1 makes the next tick rerun the licence check, which the
                    // refusing server turns off, and store today's date again.
                    Set(f, "psToday1", "2000-01-01");
                    miTick.Invoke(f, new object[] { null, EventArgs.Empty });
                    Assert.False((bool)Get(f, "pbRegister"));
                    Assert.Equal(DateTime.Today.ToString("yyyy-MM-dd"), Get(f, "psToday1"));
                }
            });
        }
    }
}
