/*
 * The same culture name constants as TORVATRA.Common.CultureNames, declared again as a separate
 * type in TORVATRA.Culture.
 */
namespace TORVATRA.Culture
{
    public static class CultureNames
    {
        public const string NEUTRAL = "";
        public const string ENGLISH = "en";
        public const string ENGLISH_UNITED_STATES = "en-US";
        public const string JAPANESE = "ja";
        public const string JAPANESE_JAPAN = "ja-JP";
    }
}
