/*
 * Keeps a local video's chapter positions in a sorted, duplicate-free observable list and loads or
 * saves them as a text file in the local playlist's chapter folder. The playlist is reached
 * through the play info's parent item's parent. Without it, the object can still be built empty,
 * but reading or writing throws. AddChapter maintains the ordering that GetPrevChapter and
 * GetNextChapter rely on.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Text;
using TORVATRA.Error;

namespace TORVATRA.Player.Data.Local
{
    /// <summary>
    /// ローカル動画のチャプター情報。
    /// チャプターフォルダの「動画名.chp」に、1行に1つ再生地点（TimeSpanの"c"書式）を書きます。
    /// </summary>
    public class LocalChapterInfo : IChapterInfo
    {
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Chapter, MinorCode.VOD, ProcessType.IChapterInfo);

        /// <summary>
        /// チャプター情報のコンストラクタ
        /// </summary>
        /// <param name="playInfo">対象の再生情報（親アイテムの親がローカルプレイリスト）</param>
        /// <param name="isRead">チャプターファイルを読み込むか。false なら空のチャプターで始めます。</param>
        public LocalChapterInfo(IPlayInfo playInfo, bool isRead)
        {
            if (playInfo == null) { throw new ArgumentNullAssert("playInfo", 0, _errorType); }
            this.PlayInfo = playInfo;
            this.Item = new ObservableCollection<ChapterItem>();

            // A missing link, or a grandparent that is not ILocalPlaylist, leaves playlist,
            // FileName and FileFullPath null.
            this.playlist = playInfo.Parent == null ? null : playInfo.Parent.Parent as ILocalPlaylist;
            if (this.playlist != null)
            {
                this.FileName = playInfo.Parent.Name + ".chp";
                // Plain concatenation, so ChapterPath must already end with a separator.
                this.FileFullPath = this.playlist.ChapterPath + this.FileName;
            }
            // Returning before the playlist check lets callers create an empty, unsaved chapter
            // set for items without a local playlist.
            if (!isRead) { return; }

            if (this.playlist == null) { throw new CommonError("Local playlist is nothing.", _errorType, CommonType.ArgumentType); }
            try
            {
                // A missing chapter file is not an error: the list simply stays empty.
                if (!this.playlist.File.FileExists(this.FileFullPath)) { return; }
                string text = Encoding.UTF8.GetString(this.playlist.File.ReadFile(this.FileFullPath));
                // Splitting on both CR and LF with empty entries removed accepts CRLF or LF
                // endings and skips blank lines.
                foreach (string line in text.Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    // Lines go through AddChapter, so their order and duplicates in the file do
                    // not matter; a line not in the "c" form (90 s is "00:01:30") throws and is
                    // wrapped below.
                    AddChapter(TimeSpan.ParseExact(line.Trim(), "c", CultureInfo.InvariantCulture));
                }
            }
            catch (Exception e)
            {
                throw new CommonError("Chapter file read failed.", e, _errorType, CommonType.FileReadFailed, this.FileFullPath);
            }
        }

        /// <summary>対象の再生情報</summary>
        public IPlayInfo PlayInfo { get; private set; }

        /// <summary>再生地点順のチャプターリスト</summary>
        public IList<ChapterItem> Item { get; private set; }

        /// <summary>ファイル名（本体）</summary>
        public string FileName { get; private set; }

        /// <summary>ファイル名（フルパス）</summary>
        public string FileFullPath { get; private set; }

        /// <summary>チャプターファイルを書き込みます。</summary>
        public void WriteChapter()
        {
            if (this.playlist == null) { throw new CommonError("Local playlist is nothing.", _errorType, CommonType.ArgumentType); }
            try
            {
                // Each position is written with a CRLF terminator; an empty list writes an empty
                // file.
                string text = string.Concat(Item.Select(n => n.Time.ToString("c", CultureInfo.InvariantCulture) + "\r\n"));
                this.playlist.File.WriteFile(this.FileFullPath, Encoding.UTF8.GetBytes(text));
            }
            catch (Exception e)
            {
                throw new CommonError("Chapter file write failed.", e, _errorType, CommonType.FileWriteFailed, this.FileFullPath);
            }
        }

        /// <summary>再生地点順の位置へチャプターを追加します。同じ地点が既にあれば追加しません。</summary>
        public void AddChapter(TimeSpan position)
        {
            if (Item.Any(n => n.Time == position)) { return; }
            // Because the list is sorted, counting earlier times gives the insert index: with 10 s
            // and 30 s present, 20 s goes to index 1.
            int index = Item.Count(n => n.Time < position);
            Item.Insert(index, new ChapterItem(position));
        }

        /// <summary>チャプターから削除します。</summary>
        public void RemoveChapter(ChapterItem chapterItem)
        {
            // Removal is by reference, since ChapterItem does not override Equals.
            Item.Remove(chapterItem);
        }

        /// <summary>指定ポジション以前で最も後のチャプター（無ければ null）</summary>
        public ChapterItem GetPrevChapter(TimeSpan position)
        {
            // Uses <=, so a chapter exactly at the position counts as previous, while
            // GetNextChapter needs a strictly later time.
            return Item.LastOrDefault(n => n.Time <= position);
        }

        /// <summary>指定ポジションより後で最も前のチャプター（無ければ null）</summary>
        public ChapterItem GetNextChapter(TimeSpan position)
        {
            return Item.FirstOrDefault(n => n.Time > position);
        }

        private readonly ILocalPlaylist playlist;
    }
}
