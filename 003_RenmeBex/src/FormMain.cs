/*
 * Drives a browser through Selenium to copy supplier products into the user's store.
 * btnOpenBrowser_Click starts the chosen driver and opens the login page.
 * btnAutoDistribution_Click, gated by the licence flag pbRegister, starts a worker thread that
 * hands PuHuo back to the UI thread. PuHuo checks the form, opens a supplier, search or listing
 * page, works out the page count, then clicks through each product's distribution, pricing and
 * publishing screens while switching browser windows. At startup FormMain_Shown checks for
 * updates, loads URL and INI settings, then runs the licence check in LoadSystem, which timer1
 * repeats when the date changes. btnStopDistribution_Click sets a flag that PuHuo polls.
 */
using IniParser;
using IniParser.Model;
using OpenQA.Selenium;
using OpenQA.Selenium.Chrome;
using OpenQA.Selenium.Edge;
using OpenQA.Selenium.Firefox;
using OpenQA.Selenium.IE;
using OpenQA.Selenium.Support.UI;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using DalroVel;

namespace RenmeBex
{
    public partial class FormMain : Form
    {
        #region "初始化变量"
        private string psTitle = "抖店自动铺货助手";
        /// <summary>
        /// XML file holding optional overrides for psBuyUrl and psSlsUrl; LoadConfig creates an
        /// empty template here when it is missing.
        /// </summary>
        private string psAppConfigFile = AppContext.BaseDirectory + "DouDian.config";//程序配置文件
        /// <summary>
        /// Relative path, so CheckUpdate resolves it against the process working directory rather
        /// than AppContext.BaseDirectory like the other two files.
        /// </summary>
        private string psUpdateConfigFile = "Config.cfg";//更新配置文件
        private readonly QualanixXML poXML = new QualanixXML();//**********DalroVel.dll*********
        private readonly GF gen = new GF(-0x10000, "GF_LICENSE_KEY_PLACEHOLDER");
        private readonly QualanixException poEx = new QualanixException("DouDian");
        /// <summary>
        /// Receives every line passed to DisplayLog; LoadSystem copies its AppPath and LogFile into
        /// Local so other code can find the log.
        /// </summary>
        public readonly QualanixException poPuHuoLog = new QualanixException("PuHuo");
        /// <summary>
        /// Licence gate read by btnAutoDistribution_Click; only LoadSystem sets it true, and
        /// CheckDate clears it before re-running LoadSystem.
        /// </summary>
        private bool pbRegister = false;
        private string psBuyUrl = "http://license.vendor.example/pay/alipay/sls/order.aspx";//默认购买授权的地址
        private string psSlsUrl = "http://license.vendor.example/sls/key.aspx";//取授权信息的地址
        private string psTimeUrl = "http://license.vendor.example/server/time/date.aspx";//取服务器时间
        private string psMarker = "";
        /// <summary>
        /// Set in LoadSystem from gen.Luck1 and psMarker, then sent with psMarker to the licence
        /// and buy URLs; the licence reply must echo it back.
        /// </summary>
        private string psSN = "";
        private string psPwd = "";
        /// <summary>
        /// Third field of the licence reply; shown in tsslExpireDate and compared against psToday1.
        /// </summary>
        private string psExpireDate = "";
        /// <summary>
        /// Despite the trailing note, LoadSystem fills this from the psTimeUrl response, and
        /// CheckDate compares it with psToday2.
        /// </summary>
        private string psToday1 = "";//yyyy-MM-dd 本地间
        /// <summary>
        /// Written only by CheckDate, from gen.FmtDate with an empty input; LoadSystem declares a
        /// local of the same name and leaves this field alone.
        /// </summary>
        private string psToday2 = "";//yyyy-MM-dd 服务器时间
        /// <summary>
        /// Filled from Application.ProductVersion in LoadConfig and sent to the licence server by
        /// LoadSystem, so LoadConfig must run first.
        /// </summary>
        private string psVersion = "";

        /// <summary>
        /// Created by LoadDriver(BrowseType) and shared by every element lookup; null until a
        /// browser has been started.
        /// </summary>
        private IWebDriver oDriver;
        private string psSupplier = "";//供应商ID或名称
        private string psKeywords = "";//
        /// <summary>
        /// PuHuo overwrites these three from the text boxes on each run, after validating them.
        /// </summary>
        private int piBeginPage=1;//铺货开始页面
        private int piBeginNumber=1;//铺货开始产品
        private int piQuantity=0;//需要铺货的数量
        private string psSortField = "";//排序字段
        private string psSortBy = "";//排序方式
        private PriceType piPriceType = PriceType.Percent;//价格策略
        private double pdPercent = 20.0;//加价比例
        /// <summary>
        /// Set to 1 in PuHuo when chkLoginType is checked; btnOpenBrowser_Click reads the check box
        /// itself.
        /// </summary>
        private int piLoginType = 0;//0:普通密码登录1:手机扫码登录
        /// <summary>
        /// Index in WindowHandles of the window that shows the product listing: 0 normally, 1 after
        /// PuHuo enters a supplier shop that opens in a new window. Product pages are expected at
        /// this index plus one and plus two.
        /// </summary>
        private int piWindowHandles = 0;
        private string psDouDian_LoginUrl = "https://fxg.jinritemai.com/login/common";//抖店登录页面
        private string psDouDian_SourceUrl = "https://fxg.jinritemai.com/ffa/distribution-selected/?from=ddpc.menu";//进源头好货页面
        /// <summary>
        /// The supplier ID typed by the user is appended directly to the end of this string.
        /// </summary>
        private string psDouDian_SupplierUrl = "https://fxg.jinritemai.com/ffa/distribution-selected/shopDetail?from=no_from-shopDetail&supplierId=";//进供应商页面
        private string psDouDian_SearchUrl = "https://fxg.jinritemai.com/ffa/distribution-selected/search?searchKey=";//进搜索页面
        /// <summary>
        /// Set by btnStopDistribution_Click and cleared by AutoPuHuo; PuHuo checks it before each
        /// page and each product, so the current product finishes first.
        /// </summary>
        private bool pbExitPuHuo = false;//是否退出铺货
        private string psWebSiteUrl = "http://www.vendor.example/go.aspx?id=DouDianAssistant.OfficialWebsite";//官方网站
        private string psHelp1Url = "http://www.vendor.example/go.aspx?id=DouDianAssistant.Help1";//帮助说明
        private string psHelp2Url = "http://www.vendor.example/go.aspx?id=DouDianAssistant.Help2";//帮助说明
        private string psFeedbackUrl = "http://www.vendor.example/go.aspx?id=DouDianAssistant.Feedback";//意见反馈
        /// <summary>
        /// INI file read by ReadConfig and fully rewritten by WriteConfig.
        /// </summary>
        private string psConfigFile = AppContext.BaseDirectory + "config.ini"; //配置文件
        #endregion

        public FormMain()
        {
            InitializeComponent();
        }
        #region "一般方法"
        /// <summary>
        /// Returns true for null, empty or whitespace-only text; callers use it so that a field of
        /// spaces counts as blank.
        /// </summary>
        private bool IsNullOrEmpty(string sStr)
        {
            try
            {
                if (string.IsNullOrEmpty(sStr))
                {
                    return true;
                }
                if (string.IsNullOrWhiteSpace(sStr))
                {
                    return true;
                }
                return false;
            }
            catch (Exception)
            {
                return false;
            }
        }
        /// <summary>
        /// Accepts any text that double.TryParse takes under the current culture, so 2.5 or 1e3
        /// count as numeric. Callers that need a whole number follow up with int.TryParse or
        /// int.Parse.
        /// </summary>
        public bool IsNumeric(string sNumeric)
        {
            try
            {
                double nd;
                if (double.TryParse(sNumeric, out nd))
                {
                    return true;
                }
                return false;
            }
            catch (Exception)
            {
                return false;
            }
        }
        public bool FileExist(string sFile)
        {
            try
            {
                if (System.IO.File.Exists(sFile))
                {
                    return true;
                }
                return false;
            }
            catch (Exception)
            {
                return false;
            }
        }
        #region "选择元素"
        /// <summary>
        /// Maps to the Selenium By strategies in GetElements and GetElement; the numeric values are
        /// not read anywhere here.
        /// </summary>
        private enum SelectorType
        {
            ClassName = 1,
            CssSelector = 2,
            Id = 3,
            Name = 4,
            LinkText = 5,
            PartialLinkText = 6,
            TagName = 7,
            XPath = 8,
        }
        /// <summary>
        /// Returns every match for the selector, or null when nothing is found or the lookup fails.
        /// PuHuo treats null as "no such elements on this page".
        /// </summary>
        private IReadOnlyList<IWebElement> GetElements(SelectorType oSelector, string sValue)
        {
            try
            {
                IReadOnlyList<IWebElement> oElement;
                switch (oSelector)
                {
                    case SelectorType.ClassName:
                        oElement = oDriver.FindElements(By.ClassName(sValue));
                        break;
                    case SelectorType.CssSelector:
                        oElement = oDriver.FindElements(By.CssSelector(sValue));
                        break;
                    case SelectorType.Id:
                        oElement = oDriver.FindElements(By.Id(sValue));
                        break;
                    case SelectorType.Name:
                        oElement = oDriver.FindElements(By.Name(sValue));
                        break;
                    case SelectorType.LinkText:
                        oElement = oDriver.FindElements(By.LinkText(sValue));
                        break;
                    case SelectorType.PartialLinkText:
                        oElement = oDriver.FindElements(By.PartialLinkText(sValue));
                        break;
                    case SelectorType.TagName:
                        oElement = oDriver.FindElements(By.TagName(sValue));
                        break;
                    case SelectorType.XPath:
                        oElement = oDriver.FindElements(By.XPath(sValue));
                        break;
                    // Any other enum value returns null without touching the driver.
                    default:
                        return null;
                }
                // The wait tests the list already fetched above. A non-empty list returns at once;
                // an empty one times out after 10 seconds, is logged by SaveEvent without a
                // dialog, and yields null.
                WebDriverWait oWait = new WebDriverWait(oDriver, TimeSpan.FromSeconds(10));
                try
                {
                    oWait.Until(d => oElement.Any());
                    return oElement;
                }
                catch (Exception)
                {
                    poEx.SaveEvent("GetElements", "识别所有元素时出错：" + sValue);
                    return null;
                }
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "GetElements", "识别所有元素时出错：" + sValue);
                return null;
            }
        }
        /// <summary>
        /// Returns the first match or null. With bWait it also waits up to 10 seconds for the
        /// element to be displayed, so a hidden element gives null too. Every caller in PuHuo
        /// branches on null instead of catching.
        /// </summary>
        private IWebElement GetElement(SelectorType oSelector, string sValue, bool bWait = false)
        {
            try
            {
                IWebElement oElement;
                switch (oSelector)
                {
                    case SelectorType.ClassName:
                        // FindElement throws NoSuchElementException when nothing matches. After
                        // btnOpenBrowser_Click sets a 5-second implicit wait, it first retries for
                        // up to that long.
                        oElement = oDriver.FindElement(By.ClassName(sValue));
                        break;
                    case SelectorType.CssSelector:
                        oElement = oDriver.FindElement(By.CssSelector(sValue));
                        break;
                    case SelectorType.Id:
                        oElement = oDriver.FindElement(By.Id(sValue));
                        break;
                    case SelectorType.Name:
                        oElement = oDriver.FindElement(By.Name(sValue));
                        break;
                    case SelectorType.LinkText:
                        oElement = oDriver.FindElement(By.LinkText(sValue));
                        break;
                    case SelectorType.PartialLinkText:
                        oElement = oDriver.FindElement(By.PartialLinkText(sValue));
                        break;
                    case SelectorType.TagName:
                        oElement = oDriver.FindElement(By.TagName(sValue));
                        break;
                    case SelectorType.XPath:
                        oElement = oDriver.FindElement(By.XPath(sValue));
                        break;
                    default:
                        return null;
                }
                // A found but hidden element returns immediately when bWait is false, which the
                // pagination and restriction checks in PuHuo rely on.
                if (bWait)
                {
                    WebDriverWait oWait = new WebDriverWait(oDriver, TimeSpan.FromSeconds(10));
                    try
                    {
                        oWait.Until(d => oElement.Displayed);
                        return oElement;
                    }
                    catch (Exception)
                    {
                        poEx.SaveEvent("GetElements", "识别元素时出错：" + sValue);
                        return null;
                    }
                }
                return oElement;
            }
            catch (NoSuchElementException)//元素不存在时只记录，不弹窗
            {
                poEx.SaveEvent("GetElement", "识别元素时出错：" + sValue);
                return null;
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "GetElement", "识别元素时出错：" + sValue);
                return null;
            }
        }
        #endregion
        /// <summary>
        /// Appends one log line to rtxtLog and to the poPuHuoLog file. PuHuo, AutoPuHuo and
        /// LoadDriver call it, partly from the worker thread.
        /// </summary>
        private void DisplayLog(string sLog, bool bNewLine = true)
        {
            try
            {
                // BeginInvoke marshals the UI update onto the form's thread without blocking, so
                // calls from the worker thread appear in the order they were made.
                rtxtLog.BeginInvoke(new MethodInvoker(delegate ()//按调用顺序排队显示
                {
                    rtxtLog.AppendText(sLog);
                    if (bNewLine)
                    {
                        rtxtLog.AppendText("\n");
                    }
                    rtxtLog.ScrollToCaret();
                }));
                // The file write happens right away on the caller's thread, before the queued UI
                // append runs.
                poPuHuoLog.Save(sLog);
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "DisplayLog", "显示日志信息时出错");
            }
        }

        #endregion
        #region "配置信息"
        /// <summary>
        /// Reads the product version and the optional BuyUrl and SlsUrl overrides. An empty element
        /// keeps the default in the field.
        /// </summary>
        private void LoadConfig()
        {
            try
            {
                psVersion = Application.ProductVersion;
                // Called from FormMain_Shown before LoadSystem, which sends psVersion and posts to
                // psSlsUrl.
                tsslVersion.Text = "版本: " + psVersion;
                if (System.IO.File.Exists(psAppConfigFile))
                {
                    string sValue = "";
                    sValue = poXML.GetXmlElement(psAppConfigFile, "/QualanixDouDian/BuyUrl").Trim();
                    if (!IsNullOrEmpty(sValue))
                    {
                        psBuyUrl = sValue;
                    }
                    sValue = poXML.GetXmlElement(psAppConfigFile, "/QualanixDouDian/SlsUrl").Trim();
                    if (!IsNullOrEmpty(sValue))
                    {
                        psSlsUrl = sValue;
                    }
                }
                else
                {
                    // With no file, a skeleton with empty BuyUrl and SlsUrl is written, so the
                    // next start finds it but still uses the built-in URLs.
                    poXML.CreateXML(psAppConfigFile, "<QualanixDouDian><BuyUrl></BuyUrl><SlsUrl></SlsUrl><Tips>提示</Tips></QualanixDouDian>", false, false);
                }
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "LoadConfig", "加载配置信息时出错");
            }
        }

        /// <summary>
        /// Copies the saved settings from config.ini into the form controls. If the file is absent,
        /// nothing runs, the controls keep their designer defaults, and the sort combo boxes stay
        /// without items.
        /// </summary>
        private void ReadConfig()
        {
            try
            {
                // All keys live in the [qualanix] section, and the supplier key is spelled
                // suplier; WriteConfig uses the same spellings, and both must change together.
                if (gen.FileExist(psConfigFile))
                {
                    //获取配置信息保存类
                    FileIniDataParser parser = new FileIniDataParser();
                    //读取Config.ini文件的内容
                    IniData oData = parser.ReadFile(psConfigFile, System.Text.Encoding.UTF8);//与 WriteConfig 写入的编码一致
                    //获取[qualanix]下面的配置值
                    string sSupplier = oData["qualanix"]["suplier"];
                    //将获取到的值显示在页面文本框中
                    txtSupplier.Text = sSupplier;
                    string sBrowser = oData["qualanix"]["browser"];
                    cbbBrowser.Text = sBrowser;
                    string sKeywords = oData["qualanix"]["keywords"];
                    txtKeywords.Text = sKeywords;
                    // The pause box starts at 0, and a saved value replaces it only when it parses
                    // and lies in 0..60, the designer range of npdPauseTime.
                    int iPauseTime = 0;
                    npdPauseTime.Text = "0";
                    string sPauseTime = oData["qualanix"]["pausetime"];
                    if (IsNumeric(sPauseTime))
                    {
                        iPauseTime = int.Parse(sPauseTime);
                        if (iPauseTime >= 0 && iPauseTime <= 60)
                        {
                            npdPauseTime.Text = sPauseTime;
                        }
                    }
                    // The sort choices are filled here, with the first item acting as a "not
                    // chosen" label that PuHuo recognises by its text.
                    cbbSortField.Items.Clear();
                    cbbSortField.Items.Add("排序字段");
                    cbbSortField.Items.Add("销量");
                    cbbSortField.Items.Add("价格");
                    cbbSortField.Items.Add("上架时间");
                    string sSortField = oData["qualanix"]["sortfield"];
                    // A blank saved value selects that label, so PuHuo skips sorting.
                    if(IsNullOrEmpty(sSortField)){
                        cbbSortField.Text = cbbSortField.Items[0].ToString();
                    }
                    else
                    {
                        cbbSortField.Text = sSortField;
                    }
                    cbbSortBy.Items.Clear();
                    cbbSortBy.Items.Add("排序方式");
                    cbbSortBy.Items.Add("升序");
                    cbbSortBy.Items.Add("降序");
                    string sSortBy = oData["qualanix"]["sortby"];
                    if (IsNullOrEmpty(sSortBy))
                    {
                        cbbSortBy.Text = cbbSortBy.Items[0].ToString();
                    }
                    else
                    {
                        cbbSortBy.Text = sSortBy;
                    }
                    // Non-numeric values fall back to page 1, item 1 and quantity 0, where 0 means
                    // no limit.
                    string sBeginPage = oData["qualanix"]["beginpage"];
                    if (!IsNumeric(sBeginPage))
                    {
                        sBeginPage = "1";
                    }
                    txtBeginPage.Text = sBeginPage;
                    string sBeginNumber = oData["qualanix"]["beginnumber"];
                    if (!IsNumeric(sBeginNumber))
                    {
                        sBeginNumber = "1";
                    }
                    txtBeginNumber.Text = sBeginNumber;
                    string sQuantity = oData["qualanix"]["quantity"];
                    if (!IsNumeric(sQuantity))
                    {
                        sQuantity = "0";
                    }
                    txtQuantity.Text = sQuantity;
                    string sPriceType = oData["qualanix"]["price"];
                    // Only the exact text Percent selects the mark-up option; a missing or other
                    // value selects the suggested retail price.
                    if (sPriceType == "Percent")
                    {
                        rbtnPricePercent.Checked = true;
                    }
                    else
                    {
                        rbtnPriceSuggested.Checked = true;
                    }
                    string sPercent = oData["qualanix"]["percent"];
                    // A non-numeric saved percent leaves the designer default of 20 in txtPercent.
                    if (IsNumeric(sPercent))
                    {
                        txtPercent.Text = sPercent;
                    }
                    string sLogInType = oData["qualanix"]["logintype"];
                    if (sLogInType == "1")
                    {
                        chkLoginType.Checked = true;
                    }
                    else
                    {
                        chkLoginType.Checked = false;
                    }
                }
            }
            catch (Exception ex)
            {
                DisplayLog("读取配置信息时出错：" + ex.Message);
                poEx.Show(ex, "ReadConfig", "读取配置信息时出错");
            }
        }

        /// <summary>
        /// Saves the current control values to config.ini in the format ReadConfig expects;
        /// btnOpenBrowser_Click calls it after the browser opens.
        /// </summary>
        private void WriteConfig()
        {
            try
            {
                FileIniDataParser parser = new FileIniDataParser();
                // A fresh IniData is written each time, so keys not set below are dropped from the
                // file.
                IniData oData = new IniData();
                oData["qualanix"]["suplier"] = txtSupplier.Text;
                oData["qualanix"]["browser"] = cbbBrowser.Text;
                oData["qualanix"]["keywords"] = txtKeywords.Text;
                oData["qualanix"]["pausetime"] = npdPauseTime.Text;
                oData["qualanix"]["sortfield"] = cbbSortField.Text;
                oData["qualanix"]["sortby"] = cbbSortBy.Text;
                oData["qualanix"]["beginpage"] = txtBeginPage.Text;
                oData["qualanix"]["beginnumber"] = txtBeginNumber.Text;
                oData["qualanix"]["quantity"] = txtQuantity.Text;
                if (rbtnPricePercent.Checked)
                {
                    oData["qualanix"]["price"] = "Percent";
                }
                else
                {
                    oData["qualanix"]["price"] = "Suggested";
                }
                // A non-numeric percent is omitted rather than saved, so the next ReadConfig keeps
                // the designer default.
                if (IsNumeric(txtPercent.Text))
                {
                    oData["qualanix"]["percent"] = txtPercent.Text;
                }
                if (chkLoginType.Checked)
                {
                    oData["qualanix"]["logintype"] = "1";
                }
                else
                {
                    oData["qualanix"]["logintype"] = "0";
                }
                parser.WriteFile(psConfigFile, oData);
            }
            catch (Exception ex)
            {
                DisplayLog("保存配置信息时出错：" + ex.Message);
                poEx.Show(ex, "WriteConfig()", "保存配置信息时出错");
            }
        }

        #endregion

        #region "检测更新"
        /// <summary>
        /// Returns true when a newer version is advertised, and FormMain_Shown then closes the
        /// form. The remote version is read from the URL stored in the local Config.cfg.
        /// </summary>
        private bool CheckUpdate()
        {
            try
            {
                if (System.IO.File.Exists(psUpdateConfigFile))
                {
                    var sLocalVersion = poXML.GetXmlElement(psUpdateConfigFile, "/Config/Update/Version");
                    var sNewConfigUrl = poXML.GetXmlElement(psUpdateConfigFile, "/Config/Update/NewUpdateConfigFile");
                    // The t value is the current time to the second, so each request string
                    // differs.
                    var sNewVersion = poXML.GetXmlElement(gen.UrlAddParameter(sNewConfigUrl, "t=" + DateTime.Now.ToString("yyyyMMddHHmmss"), false), "/Config/Update/Version");
                    // Versions are compared by containment, not order. An empty remote version is
                    // contained in any string, so no update is reported.
                    if (!sLocalVersion.Contains(sNewVersion))
                    {
                        string sUpdateApp = "Update.exe";
                        if (System.IO.File.Exists(sUpdateApp))
                        {
                            System.Diagnostics.Process.Start(sUpdateApp);
                        }
                        // True is returned whether or not Update.exe exists beside the working
                        // directory, so the form closes either way.
                        return true;
                    }
                }
                return false;
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "CheckUpdate", "检测新版本时出错");
                return false;
            }
        }
        #endregion

        #region "初始化系统"
        /// <summary>
        /// 初始化系统
        /// </summary>
        private void LoadSystem()
        {
            // Sets pbRegister from a date check and a licence reply, then loads the help page.
            // FormMain_Shown calls it once, and CheckDate calls it again when the date moves on.
            try
            {
                // Exposes the log locations through Local for code outside this form.
                Local.AppPath = poPuHuoLog.AppPath();
                Local.PuHuoLogFile = poPuHuoLog.LogFile();
                string psTime2 = gen.HttpGetData(psTimeUrl, "t=" + DateTime.Now.ToString("yyyyMMddHHmmss"), false);
                // The second argument to gen.DeDes joins a fixed prefix with today's MMdd, so it
                // changes each day; the result is formatted as YYYY-MM-DD and kept in psToday1.
                psToday1 = gen.FmtDate(gen.DeDes(psTime2, "DES_KEY_PREFIX" + System.DateTime.Today.ToString("MMdd"), false), false, "YYYY-MM-DD");
                string psToday2 = gen.FmtDate("", true, "YYYY-MM-DD");
                // A mismatch between the server-derived date and gen.FmtDate's date is reported as
                // a wrong system date; the method returns before contacting the licence URL or
                // loading the help page.
                if (psToday1 != psToday2)
                {
                    MessageBox.Show("您的系统日期可能不正确，请调整成正确的日期后再试。", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    pbRegister = false;
                    return;
                }
                // These values, together with psSN, are reused by Buy to build the purchase link.
                psMarker = "PRODUCT_CODE_PLACEHOLDER";
                psPwd = "SLS_PASSWORD_PLACEHOLDER";
                psSN = gen.Luck1(9, "", psMarker);
                string psResult = "";
                string psEnMarker = gen.EnDes(psMarker, psPwd, false);
                string psEnSN = gen.EnDes(psSN, psPwd, false);
                string psEnVersion = gen.EnDes(psVersion, psPwd, false);
                // Code, serial and version are each passed through gen.EnDes with psPwd before
                // posting; a timestamp is appended as in CheckUpdate.
                psResult = gen.HttpPostData(psSlsUrl, "code=" + psEnMarker + "&sn=" + psEnSN + "&v=" + psEnVersion + "&t=" + DateTime.Now.ToString("yyyyMMddHHmmss"), false);
                if (!IsNullOrEmpty(psResult))
                {
                    // Replies shorter than 16 characters are rejected without further processing.
                    if (psResult.Length >= 16)
                    {
                        // Uses the same daily-varying second argument as the date reply above.
                        string psResult1 = gen.DeDes(psResult, "DES_KEY_PREFIX" + System.DateTime.Today.ToString("MMdd"), false);
                        if (!IsNullOrEmpty(psResult1))
                        {
                            // The reply is semicolon-separated: marker;serial;expiry, with an
                            // optional fourth field that replaces psBuyUrl. A two-field reply
                            // carries only a buy URL in its second field.
                            string[] pdResults = psResult1.Split(';');
                            if (pdResults.Length >= 3)
                            {
                                // The first two fields must echo exactly what was sent; otherwise
                                // the licence is refused even though the expiry is still shown.
                                if (pdResults[0] == psMarker && pdResults[1] == psSN)
                                {
                                    psExpireDate = pdResults[2];
                                    tsslExpireDate.Text = "授权到期：" + psExpireDate;
                                    // Licensed when the expiry is on or after the server-derived
                                    // date, so the last day still counts. A field DateTime.Parse
                                    // cannot read throws into the outer catch.
                                    if (DateTime.Compare(DateTime.Parse(psExpireDate), DateTime.Parse(psToday1)) >= 0)
                                    {
                                        pbRegister = true;
                                    }
                                    else
                                    {
                                        pbRegister = false;
                                    }
                                }
                                else
                                {
                                    pbRegister = false;
                                }
                                if (pdResults.Length >= 4)
                                {
                                    psBuyUrl = pdResults[3];
                                }
                            }
                            else if (pdResults.Length == 2)
                            {
                                // This branch changes only psBuyUrl, so pbRegister keeps its
                                // earlier value, which is false at start-up and after CheckDate.
                                psBuyUrl = pdResults[1];
                            }
                            else
                            {
                                pbRegister = false;
                            }
                        }
                        else
                        {
                            pbRegister = false;
                        }
                    }
                    else
                    {
                        pbRegister = false;
                    }
                }
                else
                {
                    pbRegister = false;
                }
                // A failed help page shows its own error but does not affect the licence result
                // above.
                try
                {
                    webBrowser1.Navigate(psHelp1Url);
                }
                catch (Exception ex)
                {
                    poEx.Show(ex, "LoadSystem", "加载使用帮助页面时出错");
                }
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "LoadSystem", "初始化软件时出错");
            }
        }
        #endregion

        #region "打开网站，如果需要购买授权则打开授权网址"
        /// <summary>
        /// Opens psBuyUrl, possibly replaced by LoadConfig or the licence reply, with the encoded
        /// marker and serial added so the purchase can be linked to this machine's serial.
        /// </summary>
        private void Buy()
        {
            try
            {
                string psUrl = gen.UrlAddParameter(psBuyUrl, "code=" + gen.EnDes(psMarker, psPwd, false) + "&sn=" + gen.EnDes(psSN, psPwd, false));
                System.Diagnostics.Process.Start(psUrl);
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "Buy()", "打开授权网站时出错");
            }
        }
        #endregion

        #region "打开官方主页"
        /// <summary>
        /// 打开官方主页
        /// </summary>
        private void OpenWebSite()
        {
            // Process.Start with a URL hands it to the system's default handler; any failure is
            // reported through poEx.
            try
            {
                System.Diagnostics.Process.Start(psWebSiteUrl);
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "OpenWebSite()", "打开官方网站时出错");
            }
        }
        #endregion

        #region "抖店铺货"
        /// <summary>
        /// Chosen in PuHuo from the two radio buttons and used when filling in prices.
        /// </summary>
        private enum PriceType
        {
            Percent = 1,
            Suggested = 2
        }
        /// <summary>
        /// Runs on the UI thread via AutoPuHuo. Each early exit clears pbIsPuHuoing so another run
        /// can start. The steps are: check inputs, open the product list, optionally search and
        /// sort, derive the page count, then process products page by page.
        /// </summary>
        private async Task PuHuo()
        {
            try
            {
                //供应商ID或名称****************************
                psSupplier = txtSupplier.Text.Trim();
                psKeywords = txtKeywords.Text.Trim();
                // Both blank means the whole listing; the user must confirm before continuing.
                if (IsNullOrEmpty(psSupplier) && IsNullOrEmpty(psKeywords))
                {
                    Activate();
                    if (MessageBox.Show("您既没有填写供应商，也没有填写搜索关键字，这样会导致商品页是源头好货的所有商品，我们不建议您这样操作，请确认是否要继续。", psTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                    {
                        pbIsPuHuoing = false;
                        return;
                    }
                }
                
                // Each numeric field is checked twice: IsNumeric, then int.TryParse into the
                // field. Text like 2.5 passes the first and fails the second, so it gets the same
                // error.
                string strBeginPage = txtBeginPage.Text.Trim();//铺货开始页面**************
                if (IsNumeric(strBeginPage))
                {
                    if (!int.TryParse(strBeginPage, out piBeginPage))
                    {
                        Activate();
                        MessageBox.Show("请填写正确的页码（第几页）", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        pbIsPuHuoing = false;
                        return ;
                    }
                    // Page and start item must be at least 1.
                    if (piBeginPage <= 0)
                    {
                        Activate();
                        MessageBox.Show("请填写正确的页码（第几页）", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        pbIsPuHuoing = false;
                        return ;
                    }
                }
                else
                {
                    Activate();
                    MessageBox.Show("请填写正确的页码（第几页）", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    pbIsPuHuoing = false;
                    return;
                }
                string strBeginNumber = txtBeginNumber.Text.Trim();//铺货开始产品编号
                if (IsNumeric(strBeginNumber))
                {
                    if (!int.TryParse(strBeginNumber, out piBeginNumber))
                    {
                        Activate();
                        MessageBox.Show("请填写正确的开始数量（第几个商品开始）", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        pbIsPuHuoing = false;
                        return;
                    }
                    if (piBeginNumber <= 0)
                    {
                        Activate();
                        MessageBox.Show("请填写正确的开始数量（第几个商品开始）", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        pbIsPuHuoing = false;
                        return;
                    }
                }
                else
                {
                    Activate();
                    MessageBox.Show("请填写正确的开始数量（第几个商品开始）", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    pbIsPuHuoing = false;
                    return;
                }
                string strQuantity = txtQuantity.Text.Trim();//铺货的数量
                if (IsNumeric(strQuantity))
                {
                    if (!int.TryParse(strQuantity, out piQuantity))
                    {
                        Activate();
                        MessageBox.Show("请填写正确的铺货数量", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        pbIsPuHuoing = false;
                        return;
                    }
                    // Quantity may be 0, which later means every product found.
                    if (piQuantity < 0)
                    {
                        Activate();
                        MessageBox.Show("请填写正确的铺货数量", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        pbIsPuHuoing = false;
                        return;
                    }
                }
                else
                {
                    Activate();
                    MessageBox.Show("请填写正确的铺货数量", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    pbIsPuHuoing = false;
                    return;
                }
                
                // The "not chosen" label from ReadConfig maps to no sort. An empty combo, when
                // config.ini was missing, also ends up empty and skips sorting.
                string strSortField = cbbSortField.Text;//排序字段
                if (strSortField == "排序字段")
                {
                    psSortField = "";
                }
                else
                {
                    psSortField = cbbSortField.Text;
                }
                // A sort field without a direction is rejected, while the direction is ignored
                // when there is no field.
                if (!string.IsNullOrEmpty(psSortField))
                {
                    if (string.Compare(cbbSortBy.Text, "排序方式") == 0)
                    {
                        Activate();
                        MessageBox.Show("请选择排序方式", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        pbIsPuHuoing = false;
                        return;
                    }
                    else
                    {
                        psSortBy = cbbSortBy.Text;
                    }
                }
                else
                {
                    psSortBy = "";
                }
                if (rbtnPricePercent.Checked)//加价比例*************
                {
                    piPriceType = PriceType.Percent;
                    string strPercent = txtPercent.Text.Trim();
                    if (!double.TryParse(strPercent, out pdPercent))
                    {
                        Activate();
                        MessageBox.Show("请填写正确的加价比例", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        pbIsPuHuoing = false;
                        return;
                    }
                }
                else
                {
                    piPriceType = PriceType.Suggested;
                }
                // piLoginType is set here but not reset to 0 when the box is unchecked later.
                if (chkLoginType.Checked)
                {
                    piLoginType = 1;
                }
                IWebElement oElement;
                // No supplier opens the general listing; a numeric supplier is treated as an ID
                // and opened directly; any other text goes through the search page to find the
                // shop by name.
                if (IsNullOrEmpty(psSupplier))//打开源头好货铺货页面
                {
                    oDriver.Navigate().GoToUrl(psDouDian_SourceUrl);
                    DisplayLog("进入源头好货页面");
                    await Task.Delay(6000);
                    // Dismisses a notice popup if one appears within the 10-second wait, then
                    // carries on either way.
                    oElement = GetElement(SelectorType.XPath, "//button[@type=\"button\"]/span[text()=\"我知道了\"]", true);
                    if (oElement != null)
                    {
                        oElement.Click();
                        await Task.Delay(500);
                    }

                }
                else if(IsNumeric(psSupplier))//指定供应商ID
                {
                    oDriver.Navigate().GoToUrl(psDouDian_SupplierUrl + psSupplier);
                    DisplayLog("进入供应商店铺：" + psSupplier);
                    await Task.Delay(6000);
                }
                else//指定供应商名称
                {
                    oDriver.Navigate().GoToUrl(psDouDian_SearchUrl + psSupplier);
                    await Task.Delay(5000);
                    oElement = GetElement(SelectorType.XPath, "//button[@type=\"button\"]/span[text()=\"我知道了\"]", true);
                    if (oElement != null)
                    {
                        oElement.Click();
                        await Task.Delay(500);
                    }
                    // Switches the search results to the shop tab. If that tab is missing, the
                    // code continues on the search page with whatever products it shows.
                    oElement = GetElement(SelectorType.XPath, "//div[@class=\"auxo-tabs-tab\"]/div[@role=\"tab\"]/span[text()=\"店铺\"]", true);
                    if (oElement != null)
                    {
                        oElement.Click();
                        await Task.Delay(3000);
                        oElement = GetElement(SelectorType.XPath, "//button[@type=\"button\"]/span[text()=\"进店\"]", true);
                        if(oElement != null)
                        {
                            DisplayLog("找到供应商：" + psSupplier + "，并进入店铺。");
                            // Entering the shop opens a new window, so from here on the listing
                            // window is at index 1 of WindowHandles.
                            piWindowHandles = 1;
                            oElement.Click();
                            await Task.Delay(5000);
                        }
                        else
                        {
                            DisplayLog("没有找到供应商：" + psSupplier);
                            pbIsPuHuoing = false;
                            return;
                        }
                        // The newest handle is taken as the shop window opened by the click above.
                        IList<string> oHandles = new List<string>(oDriver.WindowHandles);
                        oDriver.SwitchTo().Window(oHandles[oHandles.Count - 1]);
                        await Task.Delay(500);
                    }
                }

                // Keyword search uses the SearchKey box of the current page and is skipped
                // silently if that box is not found.
                if (!IsNullOrEmpty(psKeywords))  //选择关键字**********************
                {
                    oElement = GetElement(SelectorType.Id, "SearchKey", true);
                    if (oElement != null)
                    {
                        oElement.SendKeys(psKeywords);
                        oElement.SendKeys(OpenQA.Selenium.Keys.Enter);
                        DisplayLog("搜索关键词：" + psKeywords + "。");
                        await Task.Delay(3000);
                    }
                }
                // Gives the user this many seconds to set extra filters by hand in the browser
                // before counting products.
                string strPauseTime = npdPauseTime.Text;//页面加载等待时间
                if (IsNumeric(strPauseTime))
                {
                    int iPauseTime = int.Parse(strPauseTime);
                    if (iPauseTime > 0)
                    {
                        await Task.Delay(iPauseTime * 1000);
                    }
                }
                if (!IsNullOrEmpty(psSortField) && !IsNullOrEmpty(psSortBy))
                {
                    // The code clicks once, then clicks a second time for 升序 on 销量 and 上架时间 but
                    // for 降序 on 价格, so the first click is assumed to give the other order for
                    // each.
                    switch (psSortField)
                    {
                        case "销量":
                            oElement = GetElement(SelectorType.XPath, "//button/span[text()=\"销量\"]", true);
                            if (oElement == null)
                            {
                                break;
                            }
                            oElement.Click();
                            await Task.Delay(2000);
                            if (string.Compare(psSortBy, "升序") == 0)
                            {
                                oElement.Click(); await Task.Delay(2000);
                            }
                            break;
                        case "价格":
                            oElement = GetElement(SelectorType.XPath, "//button/span[text()=\"价格\"]", true);
                            if (oElement == null)
                            {
                                break;
                            }
                            oElement.Click();
                            await Task.Delay(2000);
                            if (string.Compare(psSortBy, "降序") == 0)
                            {
                                oElement.Click();await Task.Delay(2000);
                            }
                            break;
                        case "上架时间":
                            oElement = GetElement(SelectorType.XPath, "//button/span[text()=\"上架时间\"]", true);
                            if (oElement == null)
                            {
                                break;
                            }
                            oElement.Click();
                            await Task.Delay(2000);
                            if (string.Compare(psSortBy, "升序") == 0)
                            {
                                oElement.Click();
                                await Task.Delay(2000);
                            }
                            break;
                    }

                }

                //取产品总数量
                int iTotal = 0;
                int iEach = 0;
                // Reads the total-count text from the pager; if the pager is absent, iTotal stays
                // 0 and the per-page lookup below decides.
                oElement = GetElement(SelectorType.XPath, "//ul[@class=\"auxo-pagination\"]/li[@class=\"auxo-pagination-total-text\"]", true);
                if (oElement != null)
                {
                    // Strips the words and spaces around the number, so 共 128 个 becomes 128; any
                    // other leftover text fails the parse and ends the run.
                    string sTotal = oElement.Text.Replace("共", "").Replace("个", "").Replace(" ", "");
                    if (int.TryParse(sTotal, out iTotal))
                    {
                        DisplayLog(string.Format("找到 {0} 个产品。", iTotal));
                    }
                    else
                    {
                        DisplayLog("没有找到正确的产品数量，退出铺货。");
                        pbIsPuHuoing = false;
                        return;
                    }
                }

                // Looked up without bWait, so a present but hidden page-size selector still
                // counts.
                oElement = GetElement(SelectorType.XPath, "//ul[@class=\"auxo-pagination\"]/li[@class=\"auxo-pagination-options\"]/div/div[@class=\"auxo-select-selector\"]/span[@class=\"auxo-select-selection-item\"]");
                if (oElement != null)
                {
                    // Text such as 20 条/页 becomes 20.
                    string sEach = oElement.Text.Replace("条/页", "").Replace(" ", "");
                    if (int.TryParse(sEach, out iEach))
                    {
                        DisplayLog(string.Format("每页 {0} 个产品。", iEach));
                    }
                    else
                    {
                        DisplayLog("无法识别分页信息，退出铺货。");
                        pbIsPuHuoing = false;
                        return;
                    }
                    // Without a total, the count is estimated from the last numbered page: 20 per
                    // page and a last page titled 7 gives 140, an upper bound since the last page
                    // may be partial.
                    if (iTotal == 0)
                    {
                        IReadOnlyList<IWebElement> oElements = GetElements(SelectorType.XPath, "//ul[@class=\"auxo-pagination\"]/li[contains(@class,\"auxo-pagination-item\")]");
                        if (oElements != null && oElements.Count > 0)
                        {
                            int iLastPage = 1;
                            IWebElement oLastPage = oElements.Last();
                            if (IsNumeric(oLastPage.GetAttribute("title")))
                            {
                                iLastPage = int.Parse(oLastPage.GetAttribute("title"));
                            }
                            iTotal = iEach * iLastPage;
                        }
                    }
                }
                else if (iTotal > 0)
                {
                    // A total but no page-size selector is treated as one page holding everything.
                    iEach = iTotal;
                }
                else
                {
                    DisplayLog("没有找到正确的分页信息，退出铺货。");
                    pbIsPuHuoing = false;
                    return;
                }
                // Either value still zero means the page could not be read, so the run stops
                // before dividing.
                if (iTotal == 0 || iEach == 0)
                {
                    DisplayLog("没有找到正确的产品数量或分页信息，退出铺货。");
                    pbIsPuHuoing = false;
                    return;
                }
                // Rounds up so a partial last page counts: 95 products at 20 per page gives 4.75,
                // then 5 pages, and a start page of 6 is refused below.
                decimal iPages = Math.Ceiling((decimal)iTotal / iEach);
                if (iPages < piBeginPage)
                {
                    MessageBox.Show(string.Format("您设置的开始页为：{0}，当前找到的商品总页数为：{1}，开始页不能大于总页数", piBeginPage, iPages), psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    pbIsPuHuoing = false;
                    return;
                }
                // iTotal becomes the stop point for iCount, not a product count. Quantity 0 means
                // all found products.
                if (piQuantity == 0)
                {
                    piQuantity = iTotal;
                }
                else
                {
                    if (iTotal >= piQuantity)
                    {
                        // Quantity 10 from start item 3 gives iTotal 12; iCount starts at 2, so
                        // items 3 to 12 are handled, ten in all. When fewer products than
                        // requested exist, the quantity shrinks instead and iTotal stays as found.
                        iTotal = piQuantity + piBeginNumber - 1;//计数从开始编号之前的产品算起
                    }
                    else
                    {
                        piQuantity = iTotal;
                    }
                }
                // Minimised so the browser window stays in front while it is driven.
                WindowState = FormWindowState.Minimized;
                // iCount numbers products from the run's start, counting across pages; on a later
                // start page, item 1 of that page is logged as product 1 onward, not by its
                // absolute position.
                int iCount = piBeginNumber-1;//从第几个产品开始铺货
                for (int iPage = piBeginPage; iPage <= iPages; iPage++)
                {
                    //开始铺货
                    if (pbExitPuHuo)
                    {
                        DisplayLog("收到停止铺货指令，铺货中止。");
                        pbIsPuHuoing = false;
                        return ;
                    }
                    if(iCount > iTotal)
                    {
                        DisplayLog("铺货结束。");
                        pbIsPuHuoing = false;
                        return ;
                    }
                    // Page 1 is already showing, so only later pages are reached by typing the
                    // page number into the quick-jump box.
                    if (iPage > 1)
                    {
                        oElement = GetElement(SelectorType.XPath, "//div[@class=\"auxo-pagination-options-quick-jumper\"]/input[@type=\"text\"]");
                        if (oElement != null)
                        {
                            oElement.SendKeys(iPage.ToString());
                            //模拟Enter来提交表单，跳页到指定页数
                            oElement.SendKeys(OpenQA.Selenium.Keys.Enter);
                            DisplayLog(string.Format("跳转至第 {0} 页。", iPage));
                            await Task.Delay(3000);
                        }
                    }

                    // Only buttons inside the card list container are collected; a page without
                    // any is skipped, and the count does not move.
                    IReadOnlyList<IWebElement> oButtons = GetElements(SelectorType.XPath, "//*[@id=\"card_list_scroll_container\"]//button/span[text()=\"去铺货\"]");
                    if (oButtons == null)//本页没有找到去铺货按钮
                    {
                        continue;
                    }
                    // Only the start page skips the items before the start number; later pages
                    // begin at their first button.
                    foreach (IWebElement oButton in oButtons.Skip(iPage == piBeginPage ? piBeginNumber - 1 : 0))//开始页跳过开始编号之前的产品
                    {
                        try
                        {
                            if(pbExitPuHuo)
                            {
                                DisplayLog("收到停止铺货指令，铺货中止。");
                                pbIsPuHuoing = false;
                                return;
                            }
                            // Counted before any skip, so already-distributed and failed products
                            // still use up the quantity.
                            iCount += 1;
                            if (iCount > iTotal)
                            {
                                DisplayLog("铺货结束。");
                                pbIsPuHuoing = false;
                                return;
                            }
                            IList<string> oWindowHandles = new List<string>(oDriver.WindowHandles);
                            // Closes every window above the listing window, newest first,
                            // including those left by the previous product, then returns to the
                            // listing. Without this, the fixed window indexes used below would
                            // point at stale pages.
                            for (int iHandle = oDriver.WindowHandles.Count - 1; iHandle > piWindowHandles; iHandle--)
                            {
                                oDriver.SwitchTo().Window(oWindowHandles[iHandle]);
                                await Task.Delay(100);
                                oDriver.Close();
                            }
                            oDriver.SwitchTo().Window(oWindowHandles[piWindowHandles]);
                            await Task.Delay(500);
                            //判断是否已铺货
                            try
                            {
                                // Two levels up from the button is taken as the product card. A
                                // 取消收藏 button there marks a product already handled. When it is
                                // absent, FindElement throws, the empty catch swallows it, and
                                // processing goes on.
                                IWebElement fatherElement = oButton.FindElement(By.XPath("../.."));
                                IWebElement sonElement = fatherElement.FindElement(By.XPath(".//button/span[text()=\"取消收藏\"]"));
                                if (sonElement.Text == "取消收藏")
                                {
                                    DisplayLog(string.Format("第 {0} 页，第 {1} 个产品已铺货，无需重复铺货，跳过。", iPage, iCount));
                                    continue;
                                }
                            }catch (Exception)
                            {
                            }
                            DisplayLog(string.Format("铺货：第 {0} 页，第 {1} 个产品。" , iPage , iCount));
                            oButton.Click();
                            await Task.Delay(1000);
                            oWindowHandles = new List<string>(oDriver.WindowHandles);
                            // The click is expected to open the product page as the next window
                            // after the listing; if it did not appear within a second, the product
                            // is counted as failed.
                            if (oWindowHandles.Count >= 2 + piWindowHandles)
                            {
                                oDriver.SwitchTo().Window(oWindowHandles[1 + piWindowHandles]);
                                DisplayLog(string.Format("第 {0}/{1} 个产品铺货中...", iCount, iTotal));
                            }
                            else
                            {
                                DisplayLog(string.Format("第 {0}/{1} 个产品铺货失败，可能未正确打开此产品的铺货页面。", iCount, iTotal));
                                continue;
                            }
                            // This click is optional; the next step decides success through 新建商品.
                            oElement = GetElement(SelectorType.XPath, "//button/span[text()=\"立即铺货\"]", true);
                            if (oElement != null)
                            {
                                oElement.Click();
                                await Task.Delay(2000);
                            }
                            oElement = GetElement(SelectorType.XPath, "//button/span[text()=\"新建商品\"]", true);
                            if (oElement != null)
                            {
                                oElement.Click();
                                await Task.Delay(3000);
                                //2022-09-05发现由于没有相关资质，点新建商品后不能打开编辑窗口。。。
                                oWindowHandles = new List<string>(oDriver.WindowHandles);
                                // 新建商品 should open the editor as a third window; without it the
                                // product is logged as failed and skipped.
                                if (oWindowHandles.Count >= 3 + piWindowHandles)
                                {
                                    oDriver.SwitchTo().Window(oWindowHandles[2 + piWindowHandles]);
                                }
                                else
                                {
                                    DisplayLog(string.Format("第 {0} 个产品铺货失败，可能没有相关资质经营此类商品或需联系供应商提出合作。", iCount));
                                    continue;
                                }
                            }
                            else
                            {
                                DisplayLog(string.Format("第 {0} 个产品铺货失败，请确认是否与供应商建立合作或拥有相关资质。", iCount));
                                continue;
                            }
                            // Looked up without bWait. A visible restriction notice ends the whole
                            // run, not just this product, since every later product would hit it
                            // too.
                            oElement = GetElement(SelectorType.XPath, "//*[text()=\"当前已被限制发品\"]");
                            if(oElement != null)
                            {
                                DisplayLog("当前已被限制发品，铺货任务已取消，请先解除限制再来铺货。");
                                pbIsPuHuoing = false;
                                return;
                            }
                            // Opens the price and stock tab by its element id before looking for
                            // pricing controls.
                            oElement = GetElement(SelectorType.XPath, "//*[@id=\"rc-tabs-0-tab-价格库存\"]", true);
                            if (oElement != null)
                            {
                                oElement.Click();
                                await Task.Delay(500);
                            }
                            // When the bulk 自定义价格 option exists, the mark-up or suggested price is
                            // chosen once and applied with 批量设置; otherwise the else branch fills
                            // each row.
                            oElement = GetElement(SelectorType.XPath, "//span[@title=\"自定义价格\"]", true);
                            if (oElement != null)
                            {
                                ((IJavaScriptExecutor)oDriver).ExecuteScript("arguments[0].scrollIntoView();", oElement);
                                oElement.Click();
                                await Task.Delay(500);
                                    if (piPriceType == PriceType.Percent)//按加价比例
                                    {
                                        oElement = GetElement(SelectorType.XPath, "//div[@label=\"按供货价加价\"]", true);
                                        if (oElement != null)
                                        {
                                            oElement.Click(); await Task.Delay(500);
                                        }
                                        oElement = GetElement(SelectorType.XPath, "//input[@placeholder=\"加价比例\"]", true);
                                        if (oElement != null)
                                        {
                                            // The percentage is typed as pdPercent's default
                                            // string form; the page does the price arithmetic in
                                            // this path.
                                            oElement.SendKeys(pdPercent.ToString());
                                            await Task.Delay(500);
                                        }
                                    }
                                    else
                                    {
                                        oElement = GetElement(SelectorType.XPath, "//div[@label=\"填入建议零售价\"]", true);
                                        if (oElement != null)
                                        {
                                            oElement.Click(); await Task.Delay(500);
                                        }
                                    }
                                   oElement = GetElement(SelectorType.XPath, "//button/span[text()=\"批量设置\"]", true);
                                    if (oElement != null)
                                    {
                                        oElement.Click();
                                        await Task.Delay(500);
                                    }
                            }
                            else
                            {
                                //逐行设置
                                //定位所有的 供货价格 元素
                                IReadOnlyList<IWebElement> oPrices = GetElements(SelectorType.ClassName, "attr-column-field_supply_price");
                                // Per-row pricing gathers three parallel lists: supply prices,
                                // suggested retail prices and number inputs. Row counts of the
                                // first two must match and at least one input must exist.
                                IList<IWebElement> oList1 = new List<IWebElement>(oPrices);
                                //定位所有的 零售价格 元素
                                IReadOnlyList<IWebElement> oSuggestedPrices = GetElements(SelectorType.ClassName, "attr-column-field_retail_price");
                                IList<IWebElement> oList2 = new List<IWebElement>(oSuggestedPrices);
                                //定位所有的类元素
                                IReadOnlyList<IWebElement> oInputs = GetElements(SelectorType.ClassName, "ecom-g-input-number-input");
                                IList<IWebElement> oList3 = new List<IWebElement>(oInputs);
                                //逐行取价格信息
                                int iTotal1 = oList1.Count;
                                if (iTotal1 > 0 && oList2.Count == iTotal1 && oList3.Count > 0)
                                {
                                    string sPrice,sSuggestedPrice;
                                    double dPrice = 0.0;
                                    double dSuggestedPrice = 0;
                                    double dPriceNew = 0.0;
                                    // Row 0 of the price lists is skipped, and row i writes into
                                    // input i-1, so the inputs are one position behind the price
                                    // cells.
                                    for (int i = 1; i < iTotal1; i++)
                                    {
                                        dPriceNew = 0.0;
                                        sPrice = oList1[i].Text.Trim();//供应价
                                        if (double.TryParse(sPrice, out dPrice))
                                        {
                                            if (piPriceType == PriceType.Percent)//按加价比例
                                            {
                                                // Supply price times one plus the percentage,
                                                // rounded to two places: 50 at 20% gives 60, and
                                                // 19.99 at 15% gives 22.9885, then 22.99.
                                                dPriceNew = Math.Round(dPrice * (1 + pdPercent / 100), 2);
                                            }
                                            else
                                            {
                                                sSuggestedPrice = oList2[i].Text.Trim();//建议零售价
                                                if (double.TryParse(sSuggestedPrice, out dSuggestedPrice))
                                                {
                                                    dPriceNew = dSuggestedPrice;
                                                }
                                            }
                                            // A zero result, from an unreadable suggested price,
                                            // leaves that input untouched.
                                            if (dPriceNew > 0)
                                            {
                                                oList3[i - 1].SendKeys(dPriceNew.ToString());
                                            }
                                        }
                                        else
                                        {
                                            DisplayLog(string.Format("第 {0} 个产品铺货失败，没有识别到商品对应的供货价格信息。", iCount));
                                        }
                                    }
                                }
                                else
                                {
                                    DisplayLog(string.Format("第 {0} 个产品铺货失败，没有识别到相关价格信息。", iCount));
                                    continue;
                                }
                            }
                            // Publishing continues even when this button is missing; the success
                            // text check below then reports failure.
                            oElement = GetElement(SelectorType.XPath, "//button/span[text()=\"发布商品\"]", true);
                            if (oElement != null)
                            {
                                oElement.Click();
                                await Task.Delay(3000);
                            }
                            try
                            {
                                // A confirmation dialog may follow publishing; if it appears, the
                                // "publish without changes" choice is taken.
                                oElement = GetElement(SelectorType.Id, "rcDialogTitle0", true);
                                if (oElement != null)
                                {
                                    oElement = GetElement(SelectorType.XPath, "//button/div/div[text()=\"不修改，继续发布\"]", true);
                                    if (oElement != null)
                                    {
                                        oElement.Click();
                                        await Task.Delay(3000);
                                    }
                                }
                            }catch(Exception)
                            {
                            }
                            //检测发布出现的问题。。。
                            try
                            {
                                // Checked without bWait, relying only on the implicit wait.
                                // Success pauses 1 second and failure 5 seconds before the
                                // driver's input state is reset for the next product.
                                oElement = GetElement(SelectorType.XPath, "//div[contains(text(),\"商品提交成功\")]", false);
                                if (oElement != null)
                                {
                                    DisplayLog(string.Format("第 {0}/{1} 个产品铺货完成。", iCount, iTotal));
                                    await Task.Delay(1000);
                                }
                                else
                                {
                                    DisplayLog(string.Format("第 {0}/{1} 个产品铺货失败。",iCount, iTotal));
                                    await Task.Delay(5000);
                                }
                            }catch(Exception)
                            {

                            }
                            ((WebDriver)oDriver).ResetInputState();
                        }catch(Exception ex)
                            {
                            // Failures in one product are logged and reported, then the loop moves
                            // to the next button; the quantity printed is piQuantity, while iTotal
                            // is the stop point.
                            DisplayLog(string.Format("铺货：第 {0} 页，第 {1}/{2} 个产品时出错。", iPage, iCount, piQuantity));
                            poEx.Show(ex, "PuHuo", string.Format("铺货：第 {0} 页，第 {1} 个产品时出错", iPage, iCount));
                        }
                        
                    }
                }
                // Reached when every page has been walked without hitting the count limit.
                pbIsPuHuoing = false;
            }
            catch (Exception ex)
            {
                DisplayLog("自动铺货时出错 Message：" + ex.Message);
                pbIsPuHuoing = false;
            }
        }
        /// <summary>
        /// Thread body started by btnAutoDistribution_Click. It resets the browser to one window
        /// and the stop flag, then hands PuHuo to the UI thread.
        /// </summary>
        private void AutoPuHuo()
        {
            try
            {
                if (pbIsPuHuoing)
                {
                    DisplayLog("已在铺货中，任务未完成前请不要重复操作。");
                    return;
                }
                pbIsPuHuoing = true;//检查后立即置位，连续点击时第二个线程不会通过检查
                // Cleared here so a stop from an earlier run does not end this one at once.
                pbExitPuHuo = false;
                try
                {
                    // Closes every window but the first, so PuHuo starts from index 0 in its
                    // window arithmetic.
                    IList<string> oWindowHandles = new List<string>(oDriver.WindowHandles);
                    for (int iWindowHandles = oDriver.WindowHandles.Count - 1; iWindowHandles > 0; iWindowHandles--)
                    {
                        oDriver.SwitchTo().Window(oWindowHandles[iWindowHandles]);
                        Thread.Sleep(500);
                        oDriver.Close();
                    }
                    oDriver.SwitchTo().Window(oWindowHandles[0]);
                    piWindowHandles = 0;//只剩第一个窗口
                }
                catch (Exception)
                {
                    // The run still goes ahead after this message; PuHuo's own catch handles a
                    // driver that cannot navigate.
                    DisplayLog("可能浏览器没有正常打开，请尝试先打开抖店登录页面，或者重启程序。");
                }
                // Invoke runs the lambda on the UI thread and returns to this thread at PuHuo's
                // first await. The rest continues on the UI thread after each delay, which lets
                // PuHuo read controls and show message boxes.
                this.Invoke(new Action(async () =>
                {
                    await PuHuo();
                    // Runs after PuHuo finishes on any path, including early returns, and brings
                    // the form back from minimised.
                    DisplayLog("此次铺货已结束。");
                    WindowState = FormWindowState.Normal;
                }));
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "AutoPuHuo", "自动铺货时出错");
            }
        }
        #endregion

        #region "打开指定浏览器"
        /// <summary>
        /// Built by LoadDriver() from the browser combo text; the numeric values are not read.
        /// </summary>
        private enum BrowseType
        {
            Chrome = 1,
            Edge = 2,
            Safari = 3,
            Firefox = 4,
            IE = 5
        }
        /// <summary>
        /// Creates the driver for the chosen browser and stores it in oDriver. It returns true once
        /// the switch ends without an exception and false after reporting one.
        /// </summary>
        private bool LoadDriver(BrowseType oBrowse)
        {
            try
            {
                switch (oBrowse)
                {
                    case BrowseType.Chrome:
                        DisplayLog("正在尝试加载Chrome浏览器驱动...");
                        DisplayLog("如果超过1分钟仍然未启动浏览器，请强制结束此程序，并重新打开，再选择其它浏览器...");
                        var oChromeDriverService = ChromeDriverService.CreateDefaultService();
                        oChromeDriverService.HideCommandPromptWindow = true;
                        var oChromeOptions = new ChromeOptions();
                        // Chrome and Edge get the same options: start maximised, drop the
                        // enable-automation switch, block site notifications, and turn off the
                        // password manager and autofill prompts through profile preferences.
                        oChromeOptions.AddArgument("start-maximized");
                        oChromeOptions.AddExcludedArgument("enable-automation");
                        oChromeOptions.AddArgument("--disable-notifications");
                        oChromeOptions.AddUserProfilePreference("credentials_enable_service", false);
                        oChromeOptions.AddUserProfilePreference("profile.password_manager_enabled", false);
                        oChromeOptions.AddUserProfilePreference("autofill.profile.enabled", false);
                        // Creating the driver starts the service process and a browser, which can
                        // block for a long time; hence the one-minute advice logged above.
                        oDriver = new ChromeDriver(oChromeDriverService, oChromeOptions);
                        DisplayLog("Chrome浏览器已启动。");
                        break;
                    case BrowseType.Edge:
                        DisplayLog("正在尝试加载Edge浏览器驱动...");
                        DisplayLog("如果超过1分钟仍然未启动浏览器，请强制结束此程序，并重新打开，再选择其它浏览器...");
                        var oEdgeDriverService = EdgeDriverService.CreateDefaultService();
                        oEdgeDriverService.HideCommandPromptWindow = true;
                        var oEdgeOptions = new EdgeOptions();
                        oEdgeOptions.AddArgument("start-maximized");
                        oEdgeOptions.AddExcludedArgument("enable-automation");
                        oEdgeOptions.AddArgument("--disable-notifications");
                        oEdgeOptions.AddUserProfilePreference("credentials_enable_service", false);
                        oEdgeOptions.AddUserProfilePreference("profile.password_manager_enabled", false);
                        oEdgeOptions.AddUserProfilePreference("autofill.profile.enabled", false);
                        oDriver = new EdgeDriver(oEdgeDriverService, oEdgeOptions);
                        DisplayLog("Edge浏览器已启动。");
                        break;
                    // Safari and IE use default options apart from hiding the service console;
                    // Firefox gets only start-maximized.
                    case BrowseType.Safari:
                        DisplayLog("正在尝试加载Safari浏览器驱动...");
                        DisplayLog("如果超过1分钟仍然未启动浏览器，请强制结束此程序，并重新打开，再选择其它浏览器...");
                        var oSafariDriverService = OpenQA.Selenium.Safari.SafariDriverService.CreateDefaultService();
                        oSafariDriverService.HideCommandPromptWindow = true;
                        var oSafariOptions = new OpenQA.Selenium.Safari.SafariOptions();
                        oDriver = new OpenQA.Selenium.Safari.SafariDriver(oSafariDriverService, oSafariOptions);
                        DisplayLog("Safari浏览器已启动。");
                        break;
                    case BrowseType.Firefox:
                        DisplayLog("正在尝试加载Firefox浏览器驱动...");
                        DisplayLog("如果超过1分钟仍然未启动浏览器，请强制结束此程序，并重新打开，再选择其它浏览器...");
                        var oFirefoxDriverService = FirefoxDriverService.CreateDefaultService();
                        oFirefoxDriverService.HideCommandPromptWindow = true;
                        var oFirefoxOptions = new FirefoxOptions();
                        oFirefoxOptions.AddArgument("start-maximized");
                        oDriver = new FirefoxDriver(oFirefoxDriverService, oFirefoxOptions);
                        DisplayLog("Firefox浏览器已启动。");
                        break;
                    case BrowseType.IE:
                        DisplayLog("正在尝试加载IE浏览器驱动...");
                        DisplayLog("如果超过1分钟仍然未启动浏览器，请强制结束此程序，并重新打开，再选择其它浏览器...");
                        var oIEDriverService = InternetExplorerDriverService.CreateDefaultService();
                        oIEDriverService.HideCommandPromptWindow = true;
                        var oIEOptions = new InternetExplorerOptions();
                        oDriver = new InternetExplorerDriver(oIEDriverService, oIEOptions);
                        DisplayLog("IE浏览器已启动。");
                        break;
                }
                return true;
            }
            catch (Exception ex)
            {
                // Appended directly, not through DisplayLog, so this message goes to rtxtLog but
                // not to the PuHuo log file.
                rtxtLog.AppendText("加载浏览器驱动时出错，请确认您的电脑是否已安装相应浏览器。");
                poEx.Show(ex, "LoadDriver()", "加载浏览器驱动时出错");
                return false;
            }
        }

        #endregion


        /// <summary>
        /// 使用线程加载浏览器驱动
        /// </summary>
        private void LoadDriver()
        {
            // Maps the combo text to a BrowseType and starts that driver. An empty selection or
            // unknown text shows a dialog and leaves oDriver as it was.
            BrowseType oBrowserType;
            try
            {
                string sBrowserType = cbbBrowser.Text.Trim();
                if (sBrowserType.Length == 0)
                {
                    MessageBox.Show("请先选择浏览器", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                if (sBrowserType == "Chrome")
                {
                    oBrowserType = BrowseType.Chrome;
                }
                else if (sBrowserType == "Edge")
                {
                    oBrowserType = BrowseType.Edge;
                }
                else if (sBrowserType == "Safari")
                {
                    oBrowserType = BrowseType.Safari;
                }
                else if (sBrowserType == "Firefox")
                {
                    oBrowserType = BrowseType.Firefox;
                }
                else if (sBrowserType == "IE")
                {
                    oBrowserType = BrowseType.IE;
                }
                else
                {
                    MessageBox.Show("请先选择正确的浏览器", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                // Called from btnOpenBrowser_Click on the UI thread, so Invoke runs
                // LoadDriver(BrowseType) synchronously before returning.
                this.Invoke(new Action(() =>
                {
                    LoadDriver(oBrowserType);
                }));
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "LoadDriver()", "加载浏览器驱动时出错");
            }
        }

        /// <summary>
        /// True from AutoPuHuo's check until PuHuo exits; btnStopDistribution_Click reads it to
        /// decide whether a stop makes sense.
        /// </summary>
        private bool pbIsPuHuoing;//是否正在铺货

        private void FormMain_Load(object sender, EventArgs e)
        {
            this.Text = psTitle;
        }

        /// <summary>
        /// Start-up order matters. An update closes the form before anything else. LoadConfig sets
        /// psVersion and may replace psSlsUrl, and both are needed by LoadSystem. ReadConfig only
        /// fills the controls.
        /// </summary>
        private void FormMain_Shown(object sender, EventArgs e)
        {
            try
            {
                if (CheckUpdate())
                {
                    Close();
                    return;
                }
                LoadConfig();
                ReadConfig();
                LoadSystem();//读取服务器的文件,需要加载程序版本**********************
            }
            catch (Exception ex)
            {
                DisplayLog("显示主窗体时出错：" + ex.Message);
                poEx.Show(ex, "FormMain_Shown", "显示主窗体时出错");
            }
        }

        /// <summary>
        /// Close shuts the current window; Quit in the finally block then ends the session and the
        /// driver process, and is attempted even if Close failed.
        /// </summary>
        private void FormMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                if (oDriver!=null)
                {
                    oDriver.Close();
                }
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "FormMain_FormClosing", "退出程序时出错");
            }
            finally
            {
                try
                {
                    if (oDriver != null)
                    {
                        oDriver.Quit();
                    }
                }
                catch (Exception) { }
            }
        }

        private void FormMain_KeyUp(object sender, KeyEventArgs e)
        {
        }
        /// <summary>
        /// 打开抖店登录页面
        /// </summary>
        private void btnOpenBrowser_Click(object sender, EventArgs e)
        {
            // Switches to the progress tab, index 1, so driver start-up messages are visible.
            try
            {
                if (tabControl1.TabCount > 1)
                {
                    tabControl1.SelectTab(1);
                }
                LoadDriver();
                if (oDriver != null)
                {
                    oDriver.Navigate().GoToUrl(psDouDian_LoginUrl);
                    // This 5-second implicit wait then applies to every FindElement and
                    // FindElements call, including the lookups inside GetElement and GetElements.
                    oDriver.Manage().Timeouts().ImplicitWait =  TimeSpan.FromSeconds(5);//等待时间
                    WindowState = FormWindowState.Minimized;
                    if (chkLoginType.Checked)
                    {
                        // With QR login chosen, the login mode switcher on the page is clicked
                        // once to change the login form.
                        IWebElement oElement = GetElement(SelectorType.XPath, "//div[@class=\"login-switcher--cell\"]");
                        if (oElement != null)
                        {
                            oElement.Click();
                        }
                    }
                    // Settings are saved only after a browser is running, so a failed start leaves
                    // config.ini unchanged.
                    WriteConfig();
                }
                else
                {
                    DisplayLog("浏览器未正常打开。");
                }
            }
            catch (Exception ex)
            {
                DisplayLog("打开浏览器并进入抖店登录页面时出错，浏览器未正常打开。");
                poEx.Show(ex, "btnOpenBrowser_Click", "打开浏览器并进入抖店登录页面时出错");
            }
        }

        private void btnAutoDistribution_Click(object sender, EventArgs e)
        {
            try
            {
                if (tabControl1.TabCount > 1)
                {
                    tabControl1.SelectTab(1);
                }
                // The licence must be valid and a browser must exist before a run can start;
                // without a licence, the purchase page opens.
                if (pbRegister)
                {
                    if (oDriver != null)
                    {
                        //开启线程执行铺货***************************
                        Thread thPuHuo = new Thread(AutoPuHuo);
                        // The work starts on a new thread so this handler returns at once; the
                        // thread itself hands PuHuo back to this form's thread.
                        thPuHuo.Start();
                    }
                    else
                    {
                        DisplayLog("请先选择正确的浏览器，再打开抖店登录页面并登录，然后点自动铺货。");
                        return;
                    }
                }
                else
                {
                    MessageBox.Show("本App为付费软件，请先购买授权。", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    Buy();
                }
            }
            catch (Exception ex)
            {
                DisplayLog("准备进入铺货页面时出错：" + ex.Message);
                poEx.Show(ex, "btnAutoDistribution_Click", "准备进入铺货页面时出错");
            }
        }

        private void tsslBuy_Click(object sender, EventArgs e)
        {
            Buy();
        }

        private void tsslWebSite_Click(object sender, EventArgs e)
        {
            try
            {
                OpenWebSite();
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Fires every 900000 ms, that is 15 minutes, as set in the designer.
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e)
        {
            try
            {
                CheckDate();
            }
            catch (Exception)
            {

            }
        }
        /// <summary>
        /// When the date from gen.FmtDate no longer matches psToday1, for example after midnight,
        /// the licence is cleared and re-checked by LoadSystem. After a failed date check in
        /// LoadSystem, the mismatch persists, so each tick retries.
        /// </summary>
        private void CheckDate()
        {
            try
            {
                psToday2 = gen.FmtDate("", true, "YYYY-MM-DD");
                if (psToday1 != psToday2)
                {
                    pbRegister = false;
                    LoadSystem();
                }
            }
            catch (Exception)
            {

            }
        }

        private void tsslHelp_Click(object sender, EventArgs e)
        {
            try
            {
                System.Diagnostics.Process.Start(psHelp2Url);
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "tsslHelp_Click()", "打开帮助链接时出错");
            }
        }

        private void tsslFeedback_Click(object sender, EventArgs e)
        {
            try
            {
                System.Diagnostics.Process.Start(psFeedbackUrl);
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "tsslFeedback_Click()", "打开反馈链接时出错");
            }
        }

        /// <summary>
        /// Each click opens a new non-modal FormLog window.
        /// </summary>
        private void tsslLog_Click(object sender, EventArgs e)
        {
            try
            {
                FormLog formLog = new FormLog();
                formLog.Show();
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "tsslLog_Click()", "打开日志信息时出错");
            }
        }

        private void btnStopDistribution_Click(object sender, EventArgs e)
        {
            try
            {
                if (tabControl1.TabCount > 1)
                {
                    tabControl1.SelectTab(1);
                }
                // Only sets the flag; PuHuo stops at its next check, before the next product or
                // page.
                if (pbIsPuHuoing)
                {
                    pbExitPuHuo = true;
                    DisplayLog("停止铺货指令已收到，完成当前商品铺货即将停止铺货。");
                }
                else
                {
                    MessageBox.Show("还未开始铺货或铺货已结束，无需停止铺货。", psTitle);
                }
            }
            catch (Exception ex)
            {
                poEx.Show(ex, "btnStopDistribution_Click()", "停止铺货时出错");
            }
        }
    }
}
