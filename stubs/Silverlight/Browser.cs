// Stand-in for Silverlight's browser bridge (System.Windows.Browser): the page's window, which only
// records the script calls made on it, and HttpUtility, which encodes for real.
using System;
using System.Collections.Generic;

namespace System.Windows.Browser
{
    public static class HtmlPage
    {
        private static readonly HtmlWindow window = new HtmlWindow();
        private static readonly BrowserInformation browserInformation = new BrowserInformation();
        public static HtmlWindow Window { get { return window; } }
        public static BrowserInformation BrowserInformation { get { return browserInformation; } }
    }

    /// <summary>The page's window: there is no page here, so each call is only recorded.</summary>
    public class HtmlWindow
    {
        public HtmlWindow() { Calls = new List<string>(); }
        public List<string> Calls { get; private set; }

        public object Invoke(string name, params object[] args)
        {
            Calls.Add(name + "(" + string.Join(", ", args) + ")");
            return null;
        }

        public object Eval(string code)
        {
            Calls.Add(code);
            return null;
        }
    }

    public class BrowserInformation
    {
        public string UserAgent { get { return "Mozilla/5.0 (X11; Linux x86_64)"; } }
    }

    public static class HttpUtility
    {
        public static string UrlEncode(string s) { return s == null ? null : Uri.EscapeDataString(s); }
        public static string UrlDecode(string s) { return s == null ? null : Uri.UnescapeDataString(s.Replace('+', ' ')); }
        public static string HtmlDecode(string s) { return System.Net.WebUtility.HtmlDecode(s); }
    }
}
