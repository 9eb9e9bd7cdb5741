/*
 * Enum-like struct built like MajorCode: a private constructor limits values to the static
 * readonly fields, and the wrapped int is read through an explicit conversion. It is a separate
 * type from MajorCode, so MajorCode.Other and MinorCode.Other, both 9, cannot be swapped without a
 * cast. Top-level fields take 1 to 39, with Sample as an alias, and the nested PlayerSL class
 * holds 50 to 52. As with MajorCode, no == operator exists; compare with (int) casts or Equals.
 */
namespace TORVATRA.Error
{
    /// <summary>
    /// エラーの発生位置を担当するエラー番号を示す列挙型。
    /// </summary>
    public struct MinorCode
    {
        /// <summary>
        /// default(MinorCode) wraps 0, which matches none of the named fields, so an unassigned
        /// MinorCode can be told apart from every defined code.
        /// </summary>
        private readonly int value;

        /// <summary>
        /// This constructor is private and cannot be called from outside, so any new code has to be
        /// added as a field in this struct.
        /// </summary>
        private MinorCode(int value) { this.value = value; }

        /// <summary>
        /// For example, (int)MinorCode.STSS gives 6. There is no implicit conversion, so passing a
        /// MinorCode where an int is expected needs this cast.
        /// </summary>
        public static explicit operator int(MinorCode code) { return code.value; }

        /// <summary>
        /// 動画と字幕の双方に関係するエラーであることを示す
        /// </summary>
        public static readonly MinorCode Common = new MinorCode(1);
        /// <summary>
        /// 字幕しかないコンテンツ特有のエラーであることを示す
        /// </summary>
        public static readonly MinorCode OnlyST = new MinorCode(2);
        /// <summary>
        /// ダウンロードしか出来ないコンテンツ特有のエラーであることを示す
        /// </summary>
        public static readonly MinorCode OnlyDL = new MinorCode(3);
        /// <summary>
        /// 見本しか再生出来ないコンテンツ特有のエラーであることを示す
        /// </summary>
        public static readonly MinorCode OnlySample = new MinorCode(4);
        /// <summary>
        /// ストリーミングかつWMVのコンテンツ特有のエラーであることを示す
        /// </summary>
        public static readonly MinorCode STWMV = new MinorCode(5);
        /// <summary>
        /// ストリーミングかつSSのコンテンツ特有のエラーであることを示す
        /// </summary>
        public static readonly MinorCode STSS = new MinorCode(6);
        /// <summary>
        /// ダウンロードかつWMVのコンテンツ特有のエラーであることを示す
        /// </summary>
        public static readonly MinorCode DLWMV = new MinorCode(7);
        /// <summary>
        /// ダウンロードかつSSのコンテンツ特有のエラーであることを示す
        /// </summary>
        public static readonly MinorCode DLSS = new MinorCode(8);
        /// <summary>
        /// <see cref="MajorCode.Playlist"/>に関する、以上の分類のどれにも属さないエラーであることを示す。
        /// </summary>
        public static readonly MinorCode Other = new MinorCode(9);
        /// <summary>
        /// 初期化処理で起きたエラーであることを示す
        /// </summary>
        public static readonly MinorCode Initialize = new MinorCode(10);
        /// <summary>
        /// 設定で起きたエラーであることを示す
        /// </summary>
        public static readonly MinorCode Settings = new MinorCode(11);
        /// <summary>
        /// Modelで起きたエラーであることを示す
        /// </summary>
        public static readonly MinorCode Model = new MinorCode(12);
        /// <summary>
        /// ビデオオンデマンドのコンテンツ特有のエラーであることを示す
        /// </summary>
        public static readonly MinorCode VOD = new MinorCode(13);
        /// <summary>
        /// ストリーミングのコンテンツ特有のエラーであることを示す
        /// </summary>
        public static readonly MinorCode Streaming = new MinorCode(14);
        /// <summary>
        /// プロモーション動画特有のエラーであることを示す
        /// </summary>
        public static readonly MinorCode Promotion = new MinorCode(15);
        /// <summary>
        /// LOD Live特有のエラーであることを示す
        /// </summary>
        public static readonly MinorCode AKB48GroupLODLive = new MinorCode(16);

        /// <summary>
        /// Values from here continue after AKB48GroupLODLive (16) without gaps up to 39, while
        /// Sample reuses 4 instead of taking a new number.
        /// </summary>
        public static readonly MinorCode API = new MinorCode(17);
        public static readonly MinorCode COMMUNICATION = new MinorCode(18);
        public static readonly MinorCode GETLICENSEUID_SUBTITLES_FAILED = new MinorCode(19);
        public static readonly MinorCode GetItemInfo1 = new MinorCode(20);
        public static readonly MinorCode ID17 = new MinorCode(21);
        /// <summary>
        /// LoginViewModel here is 22, a different value from PlayerSL.LoginViewModel (51), so the
        /// two do not compare equal.
        /// </summary>
        public static readonly MinorCode LoginViewModel = new MinorCode(22);
        public static readonly MinorCode MODEL_BROWSER = new MinorCode(23);
        public static readonly MinorCode MODEL_COMMON = new MinorCode(24);
        public static readonly MinorCode MODEL_LOCAL = new MinorCode(25);
        public static readonly MinorCode OtherProcess = new MinorCode(26);
        public static readonly MinorCode PMM = new MinorCode(27);
        public static readonly MinorCode PlayListViewModel = new MinorCode(28);
        public static readonly MinorCode PlayListViewModelOnline = new MinorCode(29);
        public static readonly MinorCode PlayerBrowserIF = new MinorCode(30);
        public static readonly MinorCode PlayerContenerIF = new MinorCode(31);
        /// <summary>
        /// Initialized from OnlySample, which is declared above, so it holds 4. Static initializers
        /// run in textual order, and an alias placed before its target would copy 0.
        /// </summary>
        public static readonly MinorCode Sample = OnlySample;
        public static readonly MinorCode SettingViewModel = new MinorCode(32);
        public static readonly MinorCode ViewModel = new MinorCode(33);
        public static readonly MinorCode ViewModel_MainBrowserViewModel = new MinorCode(34);
        public static readonly MinorCode ViewModel_MainLocalViewModel = new MinorCode(35);
        public static readonly MinorCode WelcomeViewModel = new MinorCode(36);
        public static readonly MinorCode ZZZEMPTY = new MinorCode(37);
        public static readonly MinorCode DataBinding = new MinorCode(38);
        public static readonly MinorCode ParamansControl = new MinorCode(39);

        /// <summary>
        /// Silverlightプレーヤーの各ViewModelで起きたエラーであることを示す
        /// </summary>
        public static class PlayerSL
        {
            /// <summary>
            /// Accessed as MinorCode.PlayerSL.MainViewModel; the nested class lets names that
            /// repeat top-level ones, such as LoginViewModel, carry other numbers.
            /// </summary>
            public static readonly MinorCode MainViewModel = new MinorCode(50);
            public static readonly MinorCode LoginViewModel = new MinorCode(51);
            public static readonly MinorCode InformationViewModel = new MinorCode(52);
        }
    }
}
