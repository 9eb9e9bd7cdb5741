/*
 * A Uri that must contain a /Fragments(audio=N)/ or /Fragments(video=N)/ segment. Construction
 * parses that segment into TrackType and TimeOffset, and fails if the segment is missing.
 */
using System.Text.RegularExpressions;

namespace TORVATRA.Player.DMV
{
    /// <summary>
    /// Fragment要求URIを管理するクラス
    /// </summary>
    public class FragmentUri : System.Uri
    {
        /// <summary>
        /// URIパターン
        /// </summary>
        private static readonly Regex Pattern = new Regex(
            @"/Fragments\((?<trackType>audio|video)=(?<timeOffset>[0-9]+)\)/", RegexOptions.IgnoreCase | RegexOptions.ExplicitCapture);

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="uri">Uri</param>
        public FragmentUri(System.Uri uri)
            : this(uri.AbsoluteUri)
        {
        }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="uriString">エンコードされているUriの文字列オブジェクト</param>
        public FragmentUri(string uriString)
            : base(uriString)
        {
            // The base constructor has already checked the string as a URI. The match then runs on
            // the raw string, ignores case and needs the closing slash:
            // ".../Fragments(video=20000000)/" gives TrackType "video" and TimeOffset 20000000.
            var m = Pattern.Match(uriString);
            if (!m.Success)
            {
                throw new System.FormatException();
            }

            TrackType = m.Groups["trackType"].Value;
            // The pattern does not limit the number of digits, so a value beyond long's range
            // makes long.Parse throw OverflowException.
            TimeOffset = long.Parse(m.Groups["timeOffset"].Value);
        }

        public string TrackType { get; private set; }

        public long TimeOffset { get; private set; }
    }
}
