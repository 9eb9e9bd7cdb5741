using System;

using TORVATRA.Common;
using TORVATRA.Player.SmoothStreaming;

namespace TORVATRA.Player.ViewModel
{
    /// <summary>
    /// ビューモデルを統括するクラスのインターフェースを示します。
    /// </summary>
    public interface IMainViewModel
    {
        /// <summary>
        /// 再生コマンド
        /// </summary>
        Command PlayCommand { get; }

        /// <summary>
        /// 一時停止コマンド
        /// </summary>
        Command PauseCommand { get; }

        /// <summary>
        /// メディアロードコマンド
        /// </summary>
        Command MediaLoadedCommand { get; }

        /// <summary>
        /// メディアオープンコマンド
        /// </summary>
        Command MediaOpenedCommand { get; }

        /// <summary>
        /// メディア終了コマンド
        /// </summary>
        Command MediaEndedCommand { get; }

        /// <summary>
        /// メディアステートチェンジコマンド
        /// </summary>
        Command CurrentStateChangedCommand { get; }

        /// <summary>
        /// タイトル
        /// </summary>
        String Title { get; }

        /// <summary>
        /// カレントタイム
        /// </summary>
        String CurrentTime { get; }

        /// <summary>
        /// トータルタイム
        /// </summary>
        String TotalTime { get; }

        /// <summary>
        /// ポジション
        /// </summary>
        double PositionValue { get; set; }

        /// <summary>
        /// 再生中の動画の長さ
        /// </summary>
        double PositionMaximun { get; }

        /// <summary>
        /// メディアエレメントマネージャー
        /// </summary>
        IMediaElementManager MediaElement { get; }
    }
}
