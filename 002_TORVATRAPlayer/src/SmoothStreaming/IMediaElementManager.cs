using TORVATRA.Player.Data;
using System;

namespace TORVATRA.Player.SmoothStreaming
{
    /// <summary>
    /// メディアエレメントを操作するインターフェース
    /// </summary>
    public interface IMediaElementManager
    {
        /// <summary>
        /// 再生情報を指定する
        /// </summary>
        /// <param name="info">再生情報</param>
        void SetPlayInfo(IPlayInfo info = null);

        /// <summary>
        /// 再生情報を使って、スムスト再生先を変える
        /// </summary>
        void ChangePlayUrl();


        /// <summary>
        /// 再生する
        /// </summary>
        void Play();
        /// <summary>
        /// 一時停止する
        /// </summary>
        void Pause();
        /// <summary>
        /// 停止する
        /// </summary>
        void Stop();

        /// <summary>
        /// 状態が返される
        /// </summary>
        int CurrentState { get; }
        bool CanPause { get; }

        double Volume { get; set; }
        TimeSpan Position { get; set; }
        TimeSpan Duration { get; }

        bool IsPlaying { get; }
        bool IsStopped { get; }
        bool IsPaused { get; }
        bool IsOpening { get; }
        bool IsOpen { get; }

        String FilePath { get; }

        IPlayInfo PlayInfo { get; }

        void ClearSource();

        /// <summary>
        /// ビデオの横幅を返す
        /// </summary>
        int NaturalVideoWidth { get; }
        /// <summary>
        /// ビデオの高さを返す
        /// </summary>
        int NaturalVideoHeight { get; }
    }
}
