/*
 * Emulated playlist over a local folder. The constructor stores a file-access interface and two
 * folder paths, and MakePlaylist rebuilds the item list from the .wmv files in the playlist
 * folder. MakePlaylist first makes sure the playlist and chapter folders exist, creating them when
 * absent. It then clears the list, lists and sorts the files, and adds one LocalPlaylistItem per
 * file with a running Index from 0. Item is an ObservableCollection exposed as an IList, so each
 * clear and add raises change notifications for bound views.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using TORVATRA.File;
using TORVATRA.Log;
using TORVATRA.Error;

namespace TORVATRA.Player.Data.Local
{
    /// <summary>
    /// prpgエミュレーションプレイリストクラス
    /// </summary>
    public class LocalPlaylist : ILocalPlaylist
    {
        private static Logger log = new Logger(typeof(LocalPlaylist));
        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.Local, TORVATRA.Error.MinorCode.VOD, TORVATRA.Error.ProcessType.CreatePlaylist);

        /// <summary>
        /// 再生リストコンストラクタ
        /// </summary>
        /// <param name="file">ファイル系インタフェース</param>
        /// <param name="playlistPath">ローカルプレイリストファイルの格納パス</param>
        /// <param name="chapterPath">ローカルチャプターファイルの格納パス</param>
        /// <exception cref="TORVATRA.Error.ArgumentNullAssert">
        /// file or playlistPath or chapterPath is null.
        /// </exception>
        /// <exception cref="TORVATRA.Error.ArgumentEmptyAssert">
        /// playlistPath or chapterPath is empty.
        /// </exception>
        public LocalPlaylist(IFile file, string playlistPath, string chapterPath)
        {
            // Argument positions 0, 1 and 2 in the errors refer to file, playlistPath and
            // chapterPath.
            if (file == null) { throw new Error.ArgumentNullAssert("file", 0, _errorType); }
            if (playlistPath == null) { throw new Error.ArgumentNullAssert("playlistPath", 1, _errorType); }
            if (String.IsNullOrWhiteSpace(playlistPath)) { throw new Error.ArgumentEmptyAssert("playlistPath", 1, _errorType); }
            if (chapterPath == null) { throw new Error.ArgumentNullAssert("chapterPath", 2, _errorType); }
            if (String.IsNullOrWhiteSpace(chapterPath)) { throw new Error.ArgumentEmptyAssert("chapterPath", 2, _errorType); }

            // The collection exists from construction, so Item is empty rather than null until
            // MakePlaylist runs.
            this.Item = new ObservableCollection<IPlaylistItem>();

            this.File = file;
            this.PlaylistPath = playlistPath;
            this.ChapterPath = chapterPath;
        }

        /// <summary>
        /// プレイリスト作成 
        /// </summary>
        public void MakePlaylist()
        {
            //プレイリストフォルダの存在確認。
            //無い場合は、プレイリストフォルダを作る
            try
            {
                // Each folder step wraps any failure in its own CommonError code, No1 for the
                // playlist folder and No2 for the chapter folder, so a caller can tell which
                // folder failed.
                if (!this.File.DirectoryExists(this.PlaylistPath))
                {
                    this.File.CreateDirectory(this.PlaylistPath);
                }
            }
            catch (Exception e)
            {
                throw new CommonError("Playlist folder create failed.", e, _errorType, CommonType.No1);
            }

            //チャプターフォルダの存在確認。
            //無い場合は、チャプターフォルダを作る
            try
            {
                if (!this.File.DirectoryExists(ChapterPath))
                {
                    this.File.CreateDirectory(ChapterPath);
                }
            }
            catch (Exception e)
            {
                throw new CommonError("Chapter folder create failed.", e, _errorType, CommonType.No2);
            }

            try
            {
                //プレイリスト削除
                ClearPlaylist();

                //プレイリストフォルダの存在確認。
                //ある場合は、wmvファイルの有無を確認する。
                IList<string> files = this.File.GetFileNames(this.PlaylistPath, "*.wmv");

                //wmvファイルなし。
                if(files.Count == 0)
                {
                    // With no .wmv files the list stays empty, since it was cleared just above;
                    // the search pattern lists only .wmv files.
                    return;
                }

                //ファイルの並び替え
                List<string> sortedFiles = new List<string>(files);
                // List.Sort uses the default culture-sensitive string comparison, and this sorted
                // order decides each item's Index.
                sortedFiles.Sort();
                files = sortedFiles;


                // プレイリスト作成
                int index = 0;
                // Items are added in sorted order with Index 0, 1, 2 and so on, so a folder
                // holding b.wmv and a.wmv gives a.wmv Index 0 and b.wmv Index 1.
                foreach (string wmvPath in files)
                {
                    // The folder path and the returned file name are joined by plain
                    // concatenation, with no separator added.
                    LocalPlaylistItem item = new LocalPlaylistItem(this, this.PlaylistPath + wmvPath);
                    item.Index = index++;

                    Item.Add(item);
                }

            }
            catch (CommonError)
            {
                // A CommonError from item or chapter construction passes through unchanged and
                // keeps its own code; anything else, including a listing failure in IFile, becomes
                // code No3. Because the list was cleared first, a failure partway through leaves
                // only the items added so far.
                throw;
            }
            catch (Exception e)
            {
                throw new CommonError("playlist create failed.", e, _errorType, CommonType.No3);
            }
        }

        /// <summary>
        /// プレイリストクリア
        /// </summary>
        public void ClearPlaylist()
        {
            // MakePlaylist also calls this before adding items, so rebuilding never duplicates
            // entries.
            this.Item.Clear();
        }

        /// <summary>
        /// プレイリスト名を取得する
        /// </summary>
        public string Name { get { return "Local"; } }

        /// <summary>
        /// プレイリストの再生コンテンツ一覧
        /// </summary>
        public IList<IPlaylistItem> Item { get; private set; }

        /// <summary>
        /// ファイル系インタフェース。
        /// </summary>
        public IFile File { get; private set; }

        /// <summary>
        /// ローカルプレイリストのフォルダ（機器依存注意） 
        /// </summary>
        public string PlaylistPath { get; private set; }

        /// <summary>
        /// ローカルチャプターのフォルダ（機器依存注意） 
        /// </summary>
        public string ChapterPath { get; private set; }
    }
}
