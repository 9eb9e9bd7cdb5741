using System;

namespace TORVATRA.Player.Settings
{
    /// <summary>
    /// ローカルのパスを返すインターフェース
    /// </summary>
    public interface ILocalFolderPathSettings
    {
        /// <summary>
        /// プレイリスト置き場
        /// </summary>
        String Playlist { get; }
        /// <summary>
        /// 字幕置き場
        /// </summary>
        String Subtitle { get; }
        /// <summary>
        /// チャプター置き場
        /// </summary>
        String Chapter { get; }
        /// <summary>
        /// ログ置き場
        /// </summary>
        String Log { get; }
    }
}
