/*
 * Builds a sample playlist item either from an XML fragment with a name and url elements, or from
 * a single URL and bitrate. Both constructors validate their input and then share Initialize,
 * which sets the names and attaches a SamplePlayInfo holding the URIs. The item is always
 * playable, and its Index is left for the owning playlist to assign.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using TORVATRA.Util;

namespace TORVATRA.Player.Data.WWW
{
    /// <summary>
    /// サンプル動画プレイリスト項目。
    /// XMLでは name 要素と、url 要素（bitrate 属性はkbps、省略時は0）を1つ以上持ちます。
    /// </summary>
    public class SamplePlaylistItem : IPlaylistItem
    {
        static readonly int DEFINE_OMIT_TITLE_LETTER = 20;

        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.WWW, TORVATRA.Error.MinorCode.OnlySample, TORVATRA.Error.ProcessType.CreatePlaylistItem);

        /// <summary>XML文字列から作ります。</summary>
        public SamplePlaylistItem(IPlaylist parent, string text)
        {
            if (parent == null) { throw new Error.ArgumentNullAssert("parent", 0, _errorType); }
            if (text == null) { throw new Error.ArgumentNullAssert("text", 1, _errorType); }
            if (String.IsNullOrWhiteSpace(text)) { throw new Error.ArgumentEmptyAssert("text", 1, _errorType); }

            IList<IPlayUri> uris = new List<IPlayUri>();
            string name;
            try
            {
                XElement xml = XElement.Parse(text);
                // The text may be an item element itself or contain one; if neither, the root
                // element is read directly.
                XElement item = xml.DescendantsAndSelf("item").FirstOrDefault() ?? xml;
                name = item.getValue("name", false);
                // Elements looks only at direct children, unlike the Descendants search used by
                // PurchasedPlayInfo.
                foreach (XElement url in item.Elements("url"))
                {
                    uris.Add(new StreamingPlayUri(url));
                }
            }
            catch (Exception e)
            {
                // Any failure inside the try, including a bad URL or bitrate, is reported as one
                // XmlValueError.
                throw new Error.ParameterException("XMLValue", 1, e, _errorType, Error.CommonType.XmlValueError);
            }
            // Zero URLs are rejected so SamplePlayInfo can select index 0.
            if (uris.Count == 0) { throw new Error.ArgumentEmptyAssert("Play urls", 1, _errorType); }

            // A missing name becomes an empty display name.
            Initialize(parent, name == null ? "" : StringConvertUtil.UrlDecode(name), uris);
        }

        /// <summary>再生URLとビットレートから作ります。</summary>
        public SamplePlaylistItem(IPlaylist parent, string uriText, int bitrate)
        {
            if (parent == null) { throw new Error.ArgumentNullAssert("parent", 0, _errorType); }
            if (uriText == null) { throw new Error.ArgumentNullAssert("uriText", 1, _errorType); }
            if (String.IsNullOrWhiteSpace(uriText)) { throw new Error.ArgumentEmptyAssert("uriText", 1, _errorType); }

            // The raw URL text doubles as the name, without URL decoding; an invalid URL throws
            // from the Uri constructor unwrapped.
            Initialize(parent, uriText, new List<IPlayUri> { new StreamingPlayUri(new Uri(uriText), bitrate) });
        }

        private void Initialize(IPlaylist parent, string name, IList<IPlayUri> uris)
        {
            this.Parent = parent;
            this.Name = name;
            // Same 20-character rule as purchased items: longer names become their first 20
            // characters plus "...".
            this.ShortName = name.Length > DEFINE_OMIT_TITLE_LETTER ? name.Substring(0, DEFINE_OMIT_TITLE_LETTER) + "..." : name;
            this.PlayInfo = new SamplePlayInfo(this, uris);
        }

        /// <summary>再生リストの番号</summary>
        public int Index { get; set; }

        /// <summary>名前</summary>
        public string Name { get; private set; }

        /// <summary>短縮名</summary>
        public string ShortName { get; private set; }

        /// <summary>再生情報</summary>
        public IPlayInfo PlayInfo { get; set; }

        /// <summary>再生可能状況（サンプルは常に再生可能）</summary>
        public bool IsPlay { get { return true; } set { } }

        /// <summary>親プレイリスト</summary>
        public IPlaylist Parent { get; private set; }
    }
}
