/*
 * Reads the text of a named child element as a string or an int. The isMust switch turns a missing
 * or blank child into a CommonError instead of null or -1. The Node overloads lower-case the enum
 * name through XmlStrings.ConvertString and forward to the string versions, and every error here
 * carries the same _errorType.
 */
using System.Xml.Linq;
using TORVATRA.Error;

namespace TORVATRA.Util
{
    /// <summary>
    /// XML要素の子要素の値を取り出します。
    /// </summary>
    public static class XMLUtil
    {
        /// <summary>
        /// 子要素の値を返します。無い時は null、必須で無いか空なら例外です。
        /// </summary>
        public static string getValue(this XElement element, string name, bool isMust = false)
        {
            if (element == null) { throw new ArgumentNullAssert("element", 0, _errorType); }
            if (string.IsNullOrWhiteSpace(name)) { throw new ArgumentEmptyAssert("name", 1, _errorType); }

            // Element matches the name with no namespace and returns only the first such child.
            XElement child = element.Element(name);
            if (child == null)
            {
                if (isMust) { throw new CommonError(name + " element is nothing.", _errorType, CommonType.XMLElementNotFound, name); }
                return null;
            }
            // Without isMust, a child that is present but blank is returned as its own text, which
            // may be empty.
            if (isMust && string.IsNullOrWhiteSpace(child.Value))
            {
                throw new CommonError(name + " value is empty.", _errorType, CommonType.XMLValueEmpty, name);
            }
            return child.Value;
        }

        /// <summary>
        /// 子要素の値を整数で返します。必須で無い要素が無いか空の時は -1 です。
        /// </summary>
        public static int getIntValue(this XElement element, string name, bool isMust = false)
        {
            string value = getValue(element, name, isMust);
            // A missing child and a blank child both become -1, and a child whose text is "-1"
            // gives the same result.
            if (string.IsNullOrWhiteSpace(value)) { return -1; }

            int result;
            // Surrounding whitespace is trimmed first, so " 42 " parses to 42, while text such as
            // "4.2" throws.
            if (!int.TryParse(value.Trim(), out result))
            {
                throw new CommonError(name + " value is not a number.", _errorType, CommonType.ArgumentParse, name, value);
            }
            return result;
        }

        public static string getValue(this XElement element, XmlStrings.Node node, bool isMust = false)
        {
            return getValue(element, node.ConvertString(), isMust);
        }

        public static int getIntValue(this XElement element, XmlStrings.Node node, bool isMust = false)
        {
            return getIntValue(element, node.ConvertString(), isMust);
        }

        private static readonly ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Initialize, MinorCode.Common, ProcessType.XMLUtil);
    }
}
