/*
 * Holds the operating system kind and its major, minor and build numbers in a static instance.
 * Instance stays null until Initialize is called, and each call replaces it.
 */
namespace TORVATRA.Environment
{
    /// <summary>
    /// 実行中のOSの種類と版。起動時に Initialize で設定します。
    /// </summary>
    public class OSVersion
    {
        /// <summary>
        /// WindowsNT has the same value as Windows, and OSX the same as mac, so those pairs compare
        /// equal and either name may print for them.
        /// </summary>
        public enum Type
        {
            Windows,
            WindowsNT = Windows,
            mac,
            OSX = mac,
            Linux,
        }

        public static void Initialize(Type os, int major, int minor, int build)
        {
            OSVersion.Instance = new OSVersion(os, major, minor, build);
        }

        public static OSVersion Instance { get; private set; }

        private OSVersion(Type os, int major, int minor, int build)
        {
            this.OSValue = os;
            this.Major = major;
            this.Minor = minor;
            this.Build = build;
        }

        public Type OSValue { get; private set; }
        public int Major { get; private set; }
        public int Minor { get; private set; }
        public int Build { get; private set; }
    }
}
