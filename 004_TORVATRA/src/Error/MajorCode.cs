namespace TORVATRA.Error
{
    /// <summary>
    /// エラーの提示を担当するエラー名を示す列挙型
    /// </summary>
    public enum MajorCode : int
    {
        /// <summary>
        /// 初期化処理に関するエラーであることを示す
        /// </summary>
        Initialize = 0,
        /// <summary>
        /// WebAPIの呼び出しに関するエラーであることを示す
        /// </summary>
        WebAPI = 1,
        /// <summary>
        /// 再生リストに関するエラーであることを示す
        /// </summary>
        Playlist = 2,
        /// <summary>
        /// チャプターに関するエラーであることを示す
        /// </summary>
        Chapter = 3,
        /// <summary>
        /// 操作に関するエラーであることを示す
        /// </summary>
        Operation = 4,
        /// <summary>
        /// 設定に関するエラーであることを示す
        /// </summary>
        Setting = 5,
        /// <summary>
        /// 再生に関するエラーであることを示す
        /// </summary>
        Play = 6,
        /// <summary>
        /// ライセンスに関するエラーであることを示す
        /// </summary>
        License = 7,
        /// <summary>
        /// 実行に関するエラーであることを示す
        /// </summary>
        Execute = 8,
        /// <summary>
        /// その他のエラーであることを示す
        /// </summary>
        Other = 9,
        /// <summary>
        /// Webサーバとの連携に関するエラーであることを示す
        /// </summary>
        WWW = 10,
        /// <summary>
        /// ローカル再生に関するエラーであることを示す
        /// </summary>
        Local = 11,
        /// <summary>
        /// プレーヤーに関するエラーであることを示す
        /// </summary>
        Player = 12,
    }
}
