/*
 * Named constants for the indexes 0, 1 and 2, such as argument numbers.
 */
namespace TORVATRA.Common
{
    /// <summary>
    /// 引数番号などに使う添字
    /// </summary>
    public static class Index
    {
        public const int Zero = 0;
        public const int One = 1;
        public const int Two = 2;
    }
}
