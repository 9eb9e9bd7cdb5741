/*
 * Maps enum members to the element names used in the XML. Root names keep their upper-case
 * spelling except LICENSEUID, which becomes licenseUID, and node names are lower-cased, so
 * Node.GROUPID becomes groupid.
 */
using System.Xml.Linq;

namespace TORVATRA.Util
{
    /// <summary>
    /// WebAPIのXMLで使う要素名
    /// </summary>
    public static class XmlStrings
    {
        /// <summary>ルート要素名（アクション名、クッキー名にも使います）</summary>
        public enum Root { PLAYERINIT, ERROR, LICENSEUID }

        /// <summary>子要素名（小文字で書きます）</summary>
        public enum Node { CODE, ACTION, SERVICE, GROUPID, LIST, FIRSTPLAY, CATEGORY, ST48M, VIEWFLAG, VOLUME, TIME }

        public static string ConvertString(this Root root)
        {
            return root == Root.LICENSEUID ? "licenseUID" : root.ToString();
        }

        public static XName ConvertXName(this Root root)
        {
            // The XName has no namespace, so it matches only unqualified elements.
            return XName.Get(root.ConvertString());
        }

        public static string ConvertString(this Node node)
        {
            return node.ToString().ToLowerInvariant();
        }
    }
}
