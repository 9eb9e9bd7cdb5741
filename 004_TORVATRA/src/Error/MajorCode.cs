/*
 * Enum-like struct whose only named values are the static readonly fields below, because the
 * constructor is private. Each field wraps an int that callers read through the explicit int
 * conversion. No equality operators are defined, so == does not compile on two MajorCode values;
 * compare them with (int) casts or with Equals, which compares the wrapped field. Some fields are
 * aliases that hold another field's value, and the nested OH class adds one more value.
 */
namespace TORVATRA.Error
{
    /// <summary>
    /// エラーの提示を担当するエラー名を示す列挙型
    /// </summary>
    public struct MajorCode
    {
        /// <summary>
        /// default(MajorCode) and new MajorCode() both hold 0 here, the same number as Initialize.
        /// </summary>
        private readonly int value;

        private MajorCode(int value) { this.value = value; }

        /// <summary>
        /// The conversion is explicit only: (int)MajorCode.Play gives 6, and there is no conversion
        /// back from int.
        /// </summary>
        public static explicit operator int(MajorCode code) { return code.value; }

        /// <summary>
        /// 初期化処理に関するエラーであることを示す
        /// </summary>
        public static readonly MajorCode Initialize = new MajorCode(0);
        /// <summary>
        /// WebAPIの呼び出しに関するエラーであることを示す
        /// </summary>
        public static readonly MajorCode WebAPI = new MajorCode(1);
        /// <summary>
        /// 再生リストに関するエラーであることを示す
        /// </summary>
        public static readonly MajorCode Playlist = new MajorCode(2);
        /// <summary>
        /// チャプターに関するエラーであることを示す
        /// </summary>
        public static readonly MajorCode Chapter = new MajorCode(3);
        /// <summary>
        /// 操作に関するエラーであることを示す
        /// </summary>
        public static readonly MajorCode Operation = new MajorCode(4);
        /// <summary>
        /// 設定に関するエラーであることを示す
        /// </summary>
        public static readonly MajorCode Setting = new MajorCode(5);
        /// <summary>
        /// 再生に関するエラーであることを示す
        /// </summary>
        public static readonly MajorCode Play = new MajorCode(6);
        /// <summary>
        /// ライセンスに関するエラーであることを示す
        /// </summary>
        public static readonly MajorCode License = new MajorCode(7);
        /// <summary>
        /// 実行に関するエラーであることを示す
        /// </summary>
        public static readonly MajorCode Execute = new MajorCode(8);
        /// <summary>
        /// その他のエラーであることを示す
        /// </summary>
        public static readonly MajorCode Other = new MajorCode(9);
        /// <summary>
        /// Webサーバとの連携に関するエラーであることを示す
        /// </summary>
        public static readonly MajorCode WWW = new MajorCode(10);
        /// <summary>
        /// ローカル再生に関するエラーであることを示す
        /// </summary>
        public static readonly MajorCode Local = new MajorCode(11);
        /// <summary>
        /// プレーヤーに関するエラーであることを示す
        /// </summary>
        public static readonly MajorCode Player = new MajorCode(12);

        public static readonly MajorCode CONTROL = new MajorCode(13);
        public static readonly MajorCode Error_Api = new MajorCode(14);
        public static readonly MajorCode GUI = new MajorCode(15);
        /// <summary>
        /// Static initializers run in textual order, so this alias copies License (7) only because
        /// License is declared above it. Placed above License, it would copy 0.
        /// </summary>
        public static readonly MajorCode LICENSE = License;
        public static readonly MajorCode Logic_Control = new MajorCode(16);
        public static readonly MajorCode Logic_Media = new MajorCode(17);
        public static readonly MajorCode MediaElementIF = new MajorCode(18);
        public static readonly MajorCode PLAYER = Player;
        public static readonly MajorCode PMM = new MajorCode(19);
        public static readonly MajorCode ProgramError = new MajorCode(20);
        public static readonly MajorCode SLError = new MajorCode(21);
        public static readonly MajorCode UI = new MajorCode(22);
        public static readonly MajorCode ViewModel = new MajorCode(23);
        /// <summary>
        /// Controler holds CONTROL's value 13, so the two compare equal.
        /// </summary>
        public static readonly MajorCode Controler = CONTROL;
        public static readonly MajorCode Settings = new MajorCode(24);
        public static readonly MajorCode Game = new MajorCode(25);

        /// <summary>
        /// 基盤部のエラーであることを示す
        /// </summary>
        public static class OH
        {
            /// <summary>
            /// Reached as MajorCode.OH.Core with value 30; no field is assigned the values 26 to
            /// 29.
            /// </summary>
            public static readonly MajorCode Core = new MajorCode(30);
        }
    }
}
