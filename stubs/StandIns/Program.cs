// Stand-in for the outside servers the programs call, all on this machine (see README):
//   update server  http://127.0.0.1:8701/          static files of stubs/update (config and files)
//   licence server http://127.0.0.1:8702/          always refuses
//   time server    http://license.vendor.example/server/time/   (a hosts entry points the name here)
// Usage: mono StandIns.exe <folder served by the update server>
using System;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Threading;

namespace StandIns
{
    public static class Program
    {
        static int piDayOffset = 0;

        public static void Main(string[] args)
        {
            string sRoot = Path.GetFullPath(args.Length > 0 ? args[0] : ".");
            Serve("http://127.0.0.1:8701/", c => UpdateServer(c, sRoot));
            Serve("http://127.0.0.1:8702/", c => Answer(c, "unregistered"));
            Serve("http://license.vendor.example:80/server/time/", TimeServer);
            Console.WriteLine("stand-ins running");
            Thread.Sleep(Timeout.Infinite);
        }

        static void Serve(string sPrefix, Action<HttpListenerContext> fnHandle)
        {
            var oListener = new HttpListener();
            oListener.Prefixes.Add(sPrefix);
            try { oListener.Start(); }
            catch (Exception ex) { Console.WriteLine(sPrefix + " not served: " + ex.Message); return; }
            new Thread(() =>
            {
                while (true)
                {
                    var c = oListener.GetContext();
                    try { fnHandle(c); } catch (Exception ex) { Console.WriteLine(ex.Message); }
                    c.Response.Close();
                }
            }) { IsBackground = true }.Start();
        }

        static void Answer(HttpListenerContext c, string sText)
        {
            byte[] b = Encoding.UTF8.GetBytes(sText);
            c.Response.OutputStream.Write(b, 0, b.Length);
        }

        // Files below the root, by path; the query string is ignored.
        static void UpdateServer(HttpListenerContext c, string sRoot)
        {
            string sFile = Path.GetFullPath(Path.Combine(sRoot, Uri.UnescapeDataString(c.Request.Url.AbsolutePath).TrimStart('/')));
            if (!sFile.StartsWith(sRoot) || !File.Exists(sFile)) { c.Response.StatusCode = 404; return; }
            byte[] b = File.ReadAllBytes(sFile);
            c.Response.ContentLength64 = b.Length;
            c.Response.OutputStream.Write(b, 0, b.Length);
        }

        // date.aspx answers today's date (yyyy-MM-dd), DES-encrypted as the program expects: key and IV
        // are the first 8 characters of "DES_KEY_PREFIX" + MMdd, the answer is upper-case hex.
        // offset?days=N moves the answered date by N days, for tests.
        static void TimeServer(HttpListenerContext c)
        {
            if (c.Request.Url.AbsolutePath.EndsWith("/offset"))
            {
                piDayOffset = int.Parse(c.Request.QueryString["days"] ?? "0");
                Answer(c, piDayOffset.ToString());
                return;
            }
            string sKey = ("DES_KEY_PREFIX" + DateTime.Today.ToString("MMdd")).Substring(0, 8);
            var oDes = new DESCryptoServiceProvider { Key = Encoding.ASCII.GetBytes(sKey), IV = Encoding.ASCII.GetBytes(sKey) };
            byte[] bPlain = Encoding.Default.GetBytes(DateTime.Today.AddDays(piDayOffset).ToString("yyyy-MM-dd"));
            byte[] bCipher = oDes.CreateEncryptor().TransformFinalBlock(bPlain, 0, bPlain.Length);
            Answer(c, BitConverter.ToString(bCipher).Replace("-", ""));
        }
    }
}
