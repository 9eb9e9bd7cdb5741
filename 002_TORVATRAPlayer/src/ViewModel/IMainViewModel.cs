using TORVATRA.Common;
using TORVATRA.Player.SmoothStreaming;
using System;

namespace TORVATRA.Player.ViewModel
{
    /// <summary>
    /// メインビューモデルのインターフェース
    /// </summary>
    public interface IMainViewModel
    {
        /// <summary>
        /// 再生命令
        /// </summary>
        Command PlayCommand { get; }
        /// <summary>
        /// 停止命令
        /// </summary>
        Command PauseCommand { get; }
        //再生用エレメントを読み込んだこと
        Command MediaLoadedCommand { get; }
        //オープンしたこと
        Command MediaOpenedCommand { get; }
        //終端に達したこと
        Command MediaEndedCommand { get; }
        //状態が変更されたとき
        Command CurrentStateChangedCommand { get; }
        /// <summary>
        /// 表示するタイトル
        /// </summary>
        String Title { get; }
        /// <summary>
        /// 今のタイムコード
        /// </summary>
        String CurrentTime { get; }
        /// <summary>
        /// 総再生時間
        /// </summary>
        String TotalTime { get; }
        /// <summary>
        /// スライダーで弄ってる間の値
        /// </summary>
        double PositionValue { get; set; }
        /// <summary>
        /// 最大値
        /// </summary>
        double PositionMaximun { get; }

        /// <summary>
        /// メディアエレメント
        /// </summary>
        IMediaElementManager MediaElement { get; }
    }
}
