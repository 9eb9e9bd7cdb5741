/*
 * Pairs a streaming URL with a bitrate in kbps, built either directly or from an XML url element,
 * and formats the bitrate for display.
 */
using System;

namespace TORVATRA.Player.Data.WWW
{
    /// <summary>
    /// ストリーミング再生URLとそのビットレート（kbps、0はSmooth Streamingの自動選択）
    /// </summary>
    public class StreamingPlayUri : IPlayUri
    {
        public StreamingPlayUri(Uri url, int bitrate)
        {
            if (url == null) { throw new Error.ArgumentNullAssert("url", 0, _errorType); }
            this.Url = url;
            // The bitrate is stored as given; the XML path turns a missing attribute into 0, and a
            // non-numeric one makes int.Parse throw.
            this.Bitrate = bitrate;
        }

        /// <summary>XMLの url 要素（bitrate 属性はkbps、省略時は0）から作ります。</summary>
        internal StreamingPlayUri(System.Xml.Linq.XElement url)
            : this(new Uri(url.Value.Trim()), url.Attribute("bitrate") == null ? 0 : int.Parse(url.Attribute("bitrate").Value))
        {
        }

        /// <summary>再生URL</summary>
        public Uri Url { get; private set; }

        /// <summary>ビットレート（kbps）</summary>
        public int Bitrate { get; private set; }

        /// <summary>表示用のビットレート</summary>
        public string DisplayBitrate
        {
            // Example: 0 shows "auto" and 1500 shows "1500kbps".
            get { return this.Bitrate == 0 ? "auto" : this.Bitrate + "kbps"; }
        }

        private static Error.ErrorCodesAndType _errorType = new Error.ErrorCodesAndType(Error.MajorCode.WWW, Error.MinorCode.Streaming, Error.ProcessType.IPlayUri);
    }
}
