/*
 * Settable static delegate slots; each is null until assigned, and invoking it then throws
 * NullReferenceException.
 */
using System;

namespace TORVATRA.Util
{
    public class StringConvertUtil
    {
        static public Func<string, string> MakeHash { get; set; }
        static public Func<string, string> UrlEncode { get; set; }
        static public Func<string, string> UrlDecode { get; set; }
    }
}
