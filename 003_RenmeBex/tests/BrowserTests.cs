/*
 * Drives FormMain's browser jobs end to end. Each test prepares a folder, fills the form through
 * its named controls and opens Chrome on the shop's login page. Product lists are posted to the
 * shop's /api/products before a run, and what was listed is read back from /api/published as JSON.
 * Private FormMain fields are read and written by reflection through StartUpTests' Get and Set.
 * This lets pbRegister be forced true to get past the licence check, and lets pbIsPuHuoing be
 * polled to tell when a run starts and ends.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Windows.Forms;
using DalroVel.Tests;
using OpenQA.Selenium;
using Xunit;
using static DalroVel.Tests.Ui;
using static RenmeBex.Tests.StartUpTests;

namespace RenmeBex.Tests
{
    /// <summary>
    /// RenmeBex.exe's browser jobs through FormMain: Chromium (chromium-driver) against the shop
    /// stand-in (stubs/shop), which the browser reaches through the hosts entry of stubs/start.sh.
    /// </summary>
    public class BrowserTests
    {
        /// <summary>
        /// Base URL for both the browser checks and the Shop calls; the login page lands on its
        /// /login/common path.
        /// </summary>
        const string psShop = "https://fxg.jinritemai.com";

        /// <summary>
        /// With no JSON it GETs sPath and returns the body; otherwise it POSTs the JSON
        /// (WebClient.UploadString's default method) and returns the reply, both as UTF-8.
        /// </summary>
        static string Shop(string sPath, string sJson = null)
        {
            ServicePointManager.ServerCertificateValidationCallback = (s, c, ch, e) => true;
            using (var oClient = new WebClient { Encoding = Encoding.UTF8 })
            {
                return sJson == null ? oClient.DownloadString(psShop + sPath) : oClient.UploadString(psShop + sPath, sJson);
            }
        }

        /// <summary>Opens the program, fills the form and opens the browser on the shop's login page.</summary>
        static FormMain OpenBrowser(string sSupplier, string sQuantity, bool bScanLogin = false)
        {
            var f = Open();
            Find<ComboBox>(f, "cbbBrowser").SelectedItem = "Chrome";
            Find<TextBox>(f, "txtSupplier").Text = sSupplier;
            Find<TextBox>(f, "txtQuantity").Text = sQuantity;
            Find<RadioButton>(f, "rbtnPricePercent").Checked = true;
            // Pricing by 15 percent is what the expected prices in R3 and R4 are worked from: each
            // listed price is the first SKU value times 1.15.
            Find<TextBox>(f, "txtPercent").Text = "15";
            // Checked means scan login, so R2 expects the switcher to read 扫码登录 and the ini to
            // hold logintype = 1.
            Find<CheckBox>(f, "chkLoginType").Checked = bScanLogin;
            Find<Button>(f, "btnOpenBrowser").PerformClick();
            return f;
        }

        static string Log(Form f) => Find<RichTextBox>(f, "rtxtLog").Text;

        /// <summary>Clicks 自动铺货 and waits until the run has started and ended.</summary>
        static void Distribute(FormMain f)
        {
            Find<Button>(f, "btnAutoDistribution").PerformClick();
            // The flag must first turn true within 60 s, so a run that never starts fails here
            // instead of passing the next wait at once.
            Assert.True(Ui.WaitFor(() => (bool)Get(f, "pbIsPuHuoing"), 60));
            // Up to 600 s for the run itself; the closing log line, which ends in a newline, gets
            // its own 5 s wait after the flag clears.
            Assert.True(Ui.WaitFor(() => !(bool)Get(f, "pbIsPuHuoing"), 600));
            Assert.True(Ui.WaitFor(() => Log(f).EndsWith("此次铺货已结束。\n"), 5));
        }

        [Fact]
        public void R2_OpenBrowser_OpensTheShopLoginPageAndWritesTheIni_OrAsksForABrowser()
        {
            Ui.RunRegistered(u =>
            {
                Folder();
                using (var f = Open())
                {
                    // With no browser chosen, opening is refused with a dialog; with Firefox the
                    // driver fails to load and oDriver stays null.
                    Find<Button>(f, "btnOpenBrowser").PerformClick();
                    Assert.Equal("请先选择浏览器", u.Dialogs.Last());
                    Find<ComboBox>(f, "cbbBrowser").SelectedItem = "Firefox";
                    Find<Button>(f, "btnOpenBrowser").PerformClick();
                    Assert.Contains("错误提示: 加载浏览器驱动时出错", u.Dialogs.Last());
                    Assert.Null(Get(f, "oDriver"));
                    f.Close();
                }
                using (var f = OpenBrowser("1002", "2", true))
                {
                    var oDriver = (IWebDriver)Get(f, "oDriver");
                    // Chrome lands on the login page, and the scan-login box leaves the switcher
                    // reading 扫码登录.
                    Assert.Equal(psShop + "/login/common", oDriver.Url);
                    Assert.Equal("扫码登录", oDriver.FindElement(By.ClassName("login-switcher--cell")).Text);
                    // Opening the browser writes the form's settings into config.ini beside the
                    // test binaries, and each key = value pair must be found in it.
                    string sIni = File.ReadAllText(AppContext.BaseDirectory + "config.ini");
                    foreach (string s in new[] { "suplier = 1002", "browser = Chrome", "quantity = 2", "price = Percent", "percent = 15", "logintype = 1" })
                        Assert.Contains(s, sIni);
                    f.Close();
                }
            });
        }

        /// <summary>
        /// Builds one product as JSON for /api/products. The id also sets the sales count and the
        /// day, and each SKU is a pair whose first value is the price the listing is raised from.
        /// </summary>
        static string Product(int iId, string sTitle, bool bListed, bool bBatch, string sSkus) =>
            "{\"id\":" + iId + ",\"title\":\"" + sTitle + "\",\"supplier\":\"2001\",\"supplierName\":\"测试供应商\",\"sales\":" + iId +
            ",\"date\":\"2026-12-0" + iId + "\",\"listed\":" + (bListed ? "true" : "false") + ",\"batch\":" + (bBatch ? "true" : "false") + ",\"skus\":" + sSkus + "}";

        [Fact]
        public void R3_AutoDistribution_RefusedWithoutLicence_ListsAtTheRaisedSupplyPriceBehindIt()
        {
            Ui.RunRegistered(u =>
            {
                Folder();
                using (var f = Open())
                {
                    Ui.Opened.Clear();
                    Find<Button>(f, "btnAutoDistribution").PerformClick();
                    Assert.Equal("本App为付费软件，请先购买授权。", u.Dialogs.Last());
                    // Without a licence the run is refused, and the buy page is opened with a code
                    // query.
                    Assert.StartsWith("http://127.0.0.1:8702/pay/order.aspx?code=", Ui.Opened.Single());
                    f.Close();
                }
                // Product 2 is already listed and must be skipped; products 1 and 3 differ in the
                // batch flag, and both list every SKU.
                Shop("/api/products", "[" + Product(1, "批量价商品", false, true, "[[10.0,19.9],[12.4,22.9]]") + "," +
                                            Product(2, "已铺货商品", true, true, "[[5.0,9.0]]") + "," +
                                            Product(3, "逐行价商品", false, false, "[[20.0,35.0],[8.8,15.0]]") + "]");
                using (var f = OpenBrowser("2001", "3"))
                {
                    // Forced true by reflection so the run gets past the licence check.
                    Set(f, "pbRegister", true);
                    int iDialogs = u.Dialogs.Count;
                    Distribute(f);
                    // No new dialog may appear during a licensed run.
                    Assert.Equal(iDialogs, u.Dialogs.Count);
                    // At 15 percent: 10.0×1.15 = 11.5, 12.4×1.15 = 14.26, 20.0×1.15 = 23 and
                    // 8.8×1.15 = 10.12, written without trailing zeros; product 2 is absent.
                    Assert.Equal("[{\"id\": 1, \"title\": \"批量价商品\", \"prices\": [\"11.5\", \"14.26\"]}, " +
                                 "{\"id\": 3, \"title\": \"逐行价商品\", \"prices\": [\"23\", \"10.12\"]}]", Shop("/api/published"));
                    // Not asserted here; the Contains checks below fail if the line never shows.
                    Ui.WaitFor(() => Log(f).Contains("第 3/3 个产品铺货完成。"), 5);
                    // Three products are found on a page of four. The log counts completed
                    // products out of three and names the skipped one by page and position.
                    foreach (string s in new[] { "进入供应商店铺：2001", "找到 3 个产品。", "每页 4 个产品。", "第 1/3 个产品铺货完成。",
                                                 "第 1 页，第 2 个产品已铺货，无需重复铺货，跳过。", "第 3/3 个产品铺货完成。" })
                        Assert.Contains(s, Log(f));
                    f.Close();
                }
            });
        }

        [Fact]
        public void R4_Stop_EndsARunBySupplierNameAfterTheCurrentProduct_ARunByIdFollowsFromTheBeginNumber()
        {
            Ui.RunRegistered(u =>
            {
                Folder();
                Shop("/api/products", "[" + Product(1, "商品一", false, true, "[[10.0,19.9]]") + "," + Product(2, "商品二", false, true, "[[20.0,30.0]]") + "," +
                                            Product(3, "商品三", false, true, "[[30.0,40.0]]") + "]");
                // Here the supplier is given by its name, matching supplierName in the product
                // JSON, and the quantity as 0.
                using (var f = OpenBrowser("测试供应商", "0"))
                {
                    Find<Button>(f, "btnStopDistribution").PerformClick();
                    Assert.Equal("还未开始铺货或铺货已结束，无需停止铺货。", u.Dialogs.Last());
                    Set(f, "pbRegister", true);
                    Find<Button>(f, "btnAutoDistribution").PerformClick();
                    Assert.True(Ui.WaitFor(() => Log(f).Contains("第 1/3 个产品铺货中..."), 120));
                    // Stop is pressed while product 1 is in progress, and the run still finishes
                    // that product. So exactly 商品一 is published, at 10.0×1.15 = 11.5.
                    Find<Button>(f, "btnStopDistribution").PerformClick();
                    Assert.True(Ui.WaitFor(() => !(bool)Get(f, "pbIsPuHuoing"), 300));
                    Assert.True(Ui.WaitFor(() => Log(f).Contains("收到停止铺货指令，铺货中止。"), 5));
                    Assert.Equal("[{\"id\": 1, \"title\": \"商品一\", \"prices\": [\"11.5\"]}]", Shop("/api/published"));
                    Find<TextBox>(f, "txtSupplier").Text = "2001";
                    // Begin number 2 with quantity 2 takes products 2 and 3, which are appended
                    // after product 1 at 20.0×1.15 = 23 and 30.0×1.15 = 34.5.
                    Find<TextBox>(f, "txtBeginNumber").Text = "2";
                    Find<TextBox>(f, "txtQuantity").Text = "2";
                    Distribute(f);
                    Assert.Equal("[{\"id\": 1, \"title\": \"商品一\", \"prices\": [\"11.5\"]}, {\"id\": 2, \"title\": \"商品二\", \"prices\": [\"23\"]}, {\"id\": 3, \"title\": \"商品三\", \"prices\": [\"34.5\"]}]", Shop("/api/published"));
                    f.Close();
                }
            });
        }
    }
}
