namespace TORVATRA.Error
{
    /// <summary>
    /// エラーの発生位置を担当するエラー番号を示す列挙型。
    /// </summary>
    public enum MinorCode : int
    {
        /// <summary>
        /// 動画と字幕の双方に関係するエラーであることを示す
        /// </summary>
        Common = 1,
        /// <summary>
        /// 字幕しかないコンテンツ特有のエラーであることを示す
        /// </summary>
        OnlyST,
        /// <summary>
        /// ダウンロードしか出来ないコンテンツ特有のエラーであることを示す
        /// </summary>
        OnlyDL,
        /// <summary>
        /// 見本しか再生出来ないコンテンツ特有のエラーであることを示す
        /// </summary>
        OnlySample,
        /// <summary>
        /// ストリーミングかつWMVのコンテンツ特有のエラーであることを示す
        /// </summary>
        STWMV,
        /// <summary>
        /// ストリーミングかつSSのコンテンツ特有のエラーであることを示す
        /// </summary>
        STSS,
        /// <summary>
        /// ダウンロードかつWMVのコンテンツ特有のエラーであることを示す
        /// </summary>
        DLWMV,
        /// <summary>
        /// ダウンロードかつSSのコンテンツ特有のエラーであることを示す
        /// </summary>
        DLSS,
        /// <summary>
        /// <see cref="MajorCode.Playlist"/>に関する、以上の分類のどれにも属さないエラーであることを示す。
        /// </summary>
        Other,
        /// <summary>
        /// 初期化処理で起きたエラーであることを示す
        /// </summary>
        Initialize,
        /// <summary>
        /// 設定で起きたエラーであることを示す
        /// </summary>
        Settings,
        /// <summary>
        /// Modelで起きたエラーであることを示す
        /// </summary>
        Model,
        /// <summary>
        /// ビデオオンデマンドのコンテンツ特有のエラーであることを示す
        /// </summary>
        VOD,
        /// <summary>
        /// ストリーミングのコンテンツ特有のエラーであることを示す
        /// </summary>
        Streaming,
        /// <summary>
        /// プロモーション動画特有のエラーであることを示す
        /// </summary>
        Promotion,
        /// <summary>
        /// LOD Live特有のエラーであることを示す
        /// </summary>
        AKB48GroupLODLive,
    }
}
