/*
 * Holds the browser's user agent in a static instance. Instance stays null until Initialize is
 * called, and each call replaces it.
 */
namespace TORVATRA.Environment
{
    /// <summary>
    /// 実行中のブラウザ。ブラウザ上での起動時に Initialize で設定します。
    /// </summary>
    public class BrowserVersion
    {
        public static void Initialize(string userAgent)
        {
            BrowserVersion.Instance = new BrowserVersion(userAgent);
        }

        public static BrowserVersion Instance { get; private set; }

        /// <summary>
        /// The constructor is private, so Initialize is the only way to create an instance.
        /// </summary>
        private BrowserVersion(string userAgent)
        {
            this.UserAgent = userAgent;
        }

        public string UserAgent { get; private set; }
    }
}
