using System;

using TORVATRA.Log;
using TORVATRA.Error;
using System.Windows;

using System.Windows.Controls;



using TORVATRA.Player.Data;

namespace TORVATRA.Player.SmoothStreaming
{
    /// <summary>
    /// メディアエレメントマネージャーインターフェース
    /// </summary>
    public interface IMediaElementManager
    {
        /// <summary>
        /// 再生情報を設定します。
        /// </summary>
        void SetPlayInfo(IPlayInfo info = null);

        /// <summary>
        /// UrlをSetして
        /// Playの状態にする
        /// </summary>
        void ChangePlayUrl();

        /// <summary>
        /// 再生
        /// </summary>
        void Play();

        /// <summary>
        /// 一時停止
        /// </summary>
        void Pause();

        /// <summary>
        /// 停止
        /// </summary>
        void Stop();

        /// <summary>
        /// 現在のステートを取得します。
        /// </summary>
        int CurrentState { get; }

        /// <summary>
        /// pause ステートに行けるかどうか
        /// </summary>
        bool CanPause { get; }

        /// <summary>
        /// 音量
        /// </summary>
        double Volume { get; set; }

        /// <summary>
        /// 現在の再生位置
        /// </summary>
        TimeSpan Position { get; set; }

        /// <summary>
        /// 最大時間を取得
        /// </summary>
        TimeSpan Duration { get; }

        /// <summary>
        /// 再生中の判定
        /// </summary>
        bool IsPlaying { get; }

        /// <summary>
        /// 停止判定
        /// </summary>
        bool IsStopped { get; }

        /// <summary>
        /// 一時停止判定
        /// </summary>
        bool IsPaused { get; }

        /// <summary>
        /// オープン中の状態を示す
        /// </summary>
        bool IsOpening { get; }

        /// <summary>
        /// 開かれている状態を示す
        /// </summary>
        bool IsOpen { get; }

        /// <summary>
        /// 再生中のファイルパス
        /// </summary>
        String FilePath { get; }

        /// <summary>
        /// 再生中のPlayInfo
        /// </summary>
        IPlayInfo PlayInfo { get; }

        /// <summary>
        /// レンタル等ファイルがない時に使う
        /// 再生中だったら止めてソースをクリアする
        /// </summary>
        void ClearSource();

        /// <summary>
        /// ビデオの本来の幅を返す
        /// IsOpenでないときに例外となる。
        /// </summary>
        int NaturalVideoWidth { get; }

        /// <summary>
        /// ビデオの本来の高さを返す
        /// IsOpenでないときに例外となる。 
        /// </summary>
        int NaturalVideoHeight { get; }

        /// <summary>
        /// 現在の表示幅
        /// </summary>
        double ActualWidth { get; }

        /// <summary>
        /// 現在の表示高さ
        /// </summary>
        double ActualHeight { get; }
    }
}
