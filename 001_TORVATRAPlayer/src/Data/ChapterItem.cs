/*
 * Holds one chapter position, an hours-minutes-seconds display string for it, and a user-settable
 * delete flag.
 */
using System;

namespace TORVATRA.Player.Data
{
    /// <summary>
    /// チャプター項目
    /// </summary>
    public class ChapterItem
    {
        /// <summary>
        /// チャプター項目のコンストラクタ
        /// </summary>
        /// <param name="time">チャプターの再生地点</param>
        public ChapterItem(TimeSpan time)
        {
            this.Time = time;
        }

        /// <summary>チャプターの再生地点</summary>
        public TimeSpan Time { get; private set; }

        /// <summary>表示用の再生地点（時:分:秒）</summary>
        public string DispTime
        {
            // Hours come from TotalHours, so they do not wrap at a day: 26 h 5 min 3.7 s shows as
            // "26:05:03", with the fraction dropped.
            get { return string.Format("{0:00}:{1:00}:{2:00}", (int)Time.TotalHours, Time.Minutes, Time.Seconds); }
        }

        /// <summary>削除対象としてチェックされているか</summary>
        public bool IsDelete { get; set; }
    }
}
