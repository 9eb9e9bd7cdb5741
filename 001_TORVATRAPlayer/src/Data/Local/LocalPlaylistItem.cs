/*
 * One entry of the local playlist, built from a video file path. It derives a display name from
 * the file name without folder or extension, a short name of at most 20 characters plus "...", and
 * a LocalPlayInfo for playback. Index starts at 0 and is set afterwards by the owning playlist.
 * IsPlay changes are reported through a static callback shared by all items.
 */
using System;
using System.Linq;
using System.Security.Cryptography;
using TORVATRA.Log;
using TORVATRA.Util;
using TORVATRA.Error;
using TORVATRA.Environment;
using TORVATRA.File;

namespace TORVATRA.Player.Data.Local
{
    /// <summary>
    /// prpgエミュレーションプレイリストアイテムクラス
    /// </summary>
    public class LocalPlaylistItem : IPlaylistItem
    {
        /// <summary>
        /// Longest ShortName kept before "..." is appended; a 25-character name becomes its first
        /// 20 characters plus "...", 23 characters in all.
        /// </summary>
        static readonly int DEFINE_OMIT_TITLE_LETTER = 20;

        private static Logger log = new Logger(typeof(LocalPlaylistItem));
        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.Local, TORVATRA.Error.MinorCode.VOD, TORVATRA.Error.ProcessType.CreatePlaylistItem);

        /// <summary>
        /// 再生リストアイテムコンストラクタ
        /// </summary>
        /// <param name="parent">ローカルプレイリスト</param>
        /// <param name="fileFullPath">ローカルプレイリストのファイルフルパス</param>
        /// <exception cref="TORVATRA.Error.ArgumentNullAssert">
        /// parent or fileFullPath is null.
        /// </exception>
        /// <exception cref="TORVATRA.Error.ArgumentEmptyAssert">
        /// fileFullPath is empty.
        /// </exception>
        /// <exception cref="TORVATRA.Error.ArgumentAssert">
        /// 引数がエラーです。（拡張子がwmv又はdmvではない）
        /// </exception>
        public LocalPlaylistItem(IPlaylist parent, string fileFullPath)
        {
            if (parent == null) { throw new Error.ArgumentNullAssert("parent", 0, _errorType); }
            if (fileFullPath == null) { throw new Error.ArgumentNullAssert("fileFullPath", 1, _errorType); }
            if (String.IsNullOrWhiteSpace(fileFullPath)) { throw new Error.ArgumentEmptyAssert("fileFullPath", 1, _errorType); }
            if (!fileFullPath.HasExtension(".wmv", ".dmv")) { throw new Error.ArgumentAssert("fileFullPath file extention", 1, _errorType, Error.CommonType.ArgumentError); }

            // Num becomes the index just after the last backslash, or after the last slash when
            // there is no backslash. With neither it is 1 + (-1) = 0, so the name starts at the
            // beginning.
            int Num = 1;
            if (fileFullPath.LastIndexOf('\\') == -1)
            {
                Num += fileFullPath.LastIndexOf('/');
            }
            else
            {
                Num += fileFullPath.LastIndexOf('\\'); 
            }

            //拡張子の位置
            int SubtractionIndex = fileFullPath.LastIndexOf('.');

            this.Index = 0;
            // The extension check guarantees a '.', so the name runs from Num up to it. For
            // "C:\play\song.wmv" the last backslash is at 7 and the '.' at 12, giving Substring(8,
            // 4) = "song".
            this.Name = fileFullPath.Substring(Num, SubtractionIndex - Num);
            this.ShortName = this.Name;
            if (this.ShortName.Length > DEFINE_OMIT_TITLE_LETTER)
            {
                this.ShortName = this.ShortName.Substring(0, DEFINE_OMIT_TITLE_LETTER) + "...";
            }


            // Setting IsPlay here already invokes PlayChackChangedProc, before Parent and PlayInfo
            // are assigned.
            this.IsPlay = true;
            this.Parent = parent;

            log.Debug("index    :" + this.Index);
            log.Debug("name     :" + this.Name);
            log.Debug("IsPlay   :" + this.IsPlay);
            // Created last because LocalPlayInfo receives this item as its parent and repeats the
            // path checks.
            this.PlayInfo = new LocalPlayInfo(this, fileFullPath);
        }

        /// <summary>
        /// 再生リストの番号 
        /// </summary>
        public int Index { get; set; }

        /// <summary>
        /// ファイル名
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// 短縮ファイル名
        /// </summary>
        public string ShortName { get; private set; }

        /// <summary>
        /// 再生情報を取得する。
        /// </summary>
        public IPlayInfo PlayInfo { get; set; }

        /// <summary>
        /// Backing field for IsPlay, used because the setter also logs and fires the callback.
        /// </summary>
        private bool _isPlay;
        /// <summary>
        /// 再生可能状況を取得･設定する
        /// </summary>
        public bool IsPlay
        {
            get
            {
                return this._isPlay;
            }
            set
            {
                this._isPlay = value;
                log.Debug(String.Format("再生有無変更 flag={0} name={1}", this._isPlay, this.Name));
                // The callback is static, so one handler serves every LocalPlaylistItem. It fires
                // on every set, even when the value does not change, and its return value is
                // ignored.
                if (LocalPlaylistItem.PlayChackChangedProc != null)
                {
                    LocalPlaylistItem.PlayChackChangedProc();
                }
            }
        }

        /// <summary>
        /// 親プレイリスト
        /// </summary>
        public IPlaylist Parent { get; private set; }


        /// <summary>
        /// Only the setter is public, so outside code can register a handler but cannot read it
        /// back.
        /// </summary>
        static public Func<object> PlayChackChangedProc { private get; set; }
        
    }
}
