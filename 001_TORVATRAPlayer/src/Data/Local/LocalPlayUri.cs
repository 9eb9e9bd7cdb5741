/*
 * Turns a validated local .wmv or .dmv path into a Uri and keeps the raw path alongside it.
 */
using System;
using TORVATRA.Log;
using TORVATRA.Util;
using TORVATRA.Error;
using TORVATRA.Environment;

namespace TORVATRA.Player.Data.Local
{
    /// <summary>
    /// ローカルファイルのURI
    /// </summary>
    public class LocalPlayUri : IPlayUri
    {
        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.Local, TORVATRA.Error.MinorCode.Streaming, TORVATRA.Error.ProcessType.LocalLiveStreamingSetting);

        /// <summary>
        /// uriのコンストラクタ
        /// </summary>
        /// <param name="fileFullPath">ローカルファイルのフルパス</param>
        public LocalPlayUri(string fileFullPath)
        {
            if (fileFullPath == null) { throw new Error.ArgumentNullAssert("fileFullPath", 0, _errorType); }
            if (String.IsNullOrWhiteSpace(fileFullPath)) { throw new Error.ArgumentEmptyAssert("fileFullPath", 0, _errorType); }
            // Uses the same extension rule as LocalPlayInfo and LocalPlaylistItem, so any path
            // they accept also passes here.
            if (!fileFullPath.HasExtension(".wmv", ".dmv")) { throw new Error.ArgumentAssert("fileFullPath file extention", 0, _errorType, Error.CommonType.ArgumentError); }

            this.FileFullPath = fileFullPath;
            this.Url = new Uri((OSVersion.Instance.OSValue == OSVersion.Type.Linux ? "file://" : "") + fileFullPath); 
        }

        /// <summary>
        /// ローカルファイルのフルパス
        /// </summary>
        public string FileFullPath { get; private set; }

        /// <summary>
        /// ローカルファイルURIを取得する
        /// </summary>
        public Uri Url { get; private set; }
    }
}
