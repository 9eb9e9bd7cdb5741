/*
 * Builds the playback info for one local video file. The path is validated and wrapped in a single
 * LocalPlayUri, which is both the selected URI and the only entry of PlayUris, and the info is
 * linked to its parent playlist item. Chapter information is then created from this instance. If
 * that first attempt throws a CommonError, the error is logged and the chapter is rebuilt with its
 * flag set to false, so construction still succeeds.
 */
using System;
using System.Security.Cryptography;
using System.Collections.Generic;
using TORVATRA.Log;
using TORVATRA.Util;
using TORVATRA.Error;
using TORVATRA.Environment;

namespace TORVATRA.Player.Data.Local
{
    /// <summary>
    /// LocalLive用動画再生情報相当
    /// </summary>
    public class LocalPlayInfo : IPlayInfo
    {
        /// <summary>
        /// Static logger shared by every instance; it records the URI dump and the chapter failure.
        /// </summary>
        private static Logger log = new Logger(typeof(LocalPlayInfo));
        /// <summary>
        /// Error category attached to every argument error this constructor throws.
        /// </summary>
        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.Local, TORVATRA.Error.MinorCode.VOD, TORVATRA.Error.ProcessType.URINuvLodSetting);

        /// <summary>
        /// 再生ファイル情報のコンストラクタ
        /// </summary>
        /// <param name="parent">親プレイリストアイテム</param>
        /// <param name="fileFullPath">ローカルプレイリストの再生ファイルフルパス</param>
        /// <exception cref="TORVATRA.Error.ArgumentNullAssert">
        /// parent or fileFullPath is null.
        /// </exception>
        /// <exception cref="TORVATRA.Error.ArgumentEmptyAssert">
        /// fileFullPath is empty.
        /// </exception>
        /// <exception cref="TORVATRA.Error.ArgumentAssert">
        /// 引数がエラーです。（拡張子がwmv又はdmvではない）
        /// </exception>
        public LocalPlayInfo(IPlaylistItem parent, string fileFullPath)
        {
            if (parent == null) { throw new Error.ArgumentNullAssert("parent", 0, _errorType); }
            if (fileFullPath == null) { throw new Error.ArgumentNullAssert("fileFullPath", 1, _errorType); }
            if (String.IsNullOrWhiteSpace(fileFullPath)) { throw new Error.ArgumentEmptyAssert("fileFullPath", 1, _errorType); }
            // Only .wmv or .dmv pass the extension test; position 1 in the error refers to
            // fileFullPath.
            if (!fileFullPath.HasExtension(".wmv", ".dmv")) { throw new Error.ArgumentAssert("fileFullPath file extention", 1, _errorType, Error.CommonType.ArgumentError); }

            //アイテム設定
            this.SelectPlayUri = new LocalPlayUri(fileFullPath);
            // After construction the list holds exactly one entry, the same object as
            // SelectPlayUri.
            this.PlayUris = new List<IPlayUri>();
            this.PlayUris.Add(this.SelectPlayUri);
            this.Parent = parent;

            foreach (IPlayUri n in this.PlayUris)
            {
                log.Debug("url      :" + n.Url.OriginalString);
            }

            try
            {
                // LocalChapterInfo receives this instance, so it is created last, after the URI
                // list and Parent are in place.
                this.Chapter = new LocalChapterInfo(this, true);
            }
            catch (Error.CommonError ex)
            {
                log.Error("チャプター読み込みエラー", ex);

                // Only CommonError leads to this fallback. Any other exception from the first
                // attempt leaves the constructor, and a failure in this second attempt is not
                // caught.
                this.Chapter = new LocalChapterInfo(this, false);
            }
        }

        /// <summary>
        /// 再生に使用するURI
        /// </summary>
        public IPlayUri SelectPlayUri { get; set; }

        /// <summary>
        /// プレイリストのURIの一覧
        /// </summary>
        public IList<IPlayUri> PlayUris { get; private set; }

        /// <summary>
        /// 親プレイリストアイテム
        /// </summary>
        public IPlaylistItem Parent { get; private set; }

        /// <summary>
        /// チャプター情報
        /// </summary>
        public IChapterInfo Chapter { get; private set; }
    }
}
