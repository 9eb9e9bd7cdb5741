namespace TORVATRA.Player.Settings
{
    /// <summary>
    /// ローカルのファイルパスに関する設定情報です
    /// </summary>
    public interface ILocalFolderPathSettings
    {
        /// <summary>
        /// プレイリストファイル格納先のパスを取得します
        /// </summary>
        string Playlist { get; }

        /// <summary>
        /// SamiDataファイル(字幕)の格納先のパスを取得します。
        /// </summary>
        string Subtitle { get; }

        /// <summary>
        /// チャプターデータ格納のパスを取得します。
        /// </summary>
        string Chapter { get; }

        /// <summary>
        /// ログファイル格納先を取る
        /// </summary>
        string Log { get; }
    }
}
