/*
 * Base exception for coded errors. Each one carries major, minor and process codes, an error
 * number and two optional extra values. Every constructor funnels into the first, taking the codes
 * either separately or from an ErrorCodesAndType, and the number either as a raw int or as a
 * CommonType cast to int. DisplayMessage builds the code text shown to users, and InnerMessage
 * adds the inner exception's message for developers.
 */
using System;
using TORVATRA.Environment;

namespace TORVATRA.Error
{
    /// <summary>
    /// コード付きエラーの基底クラス。
    /// エラー番号は引数番号*100+種別（<see cref="CommonType"/>）で表します。
    /// </summary>
    public class CommonError : Exception, IError
    {
        /// <summary>
        /// The only constructor that stores values; all the others chain to it.
        /// </summary>
        public CommonError(string message, Exception innerException, MajorCode major, MinorCode minor, ProcessType process,
            int errorNumber, object added0 = null, object added1 = null)
            : base(message, innerException)
        {
            this.major = major;
            this.minor = minor;
            this.process = process;
            this.ErrorNumber = errorNumber;
            this.Added0 = added0;
            this.Added1 = added1;
        }

        public CommonError(string message, MajorCode major, MinorCode minor, ProcessType process,
            int errorNumber, object added0 = null, object added1 = null)
            : this(message, null, major, minor, process, errorNumber, added0, added1)
        {
        }

        /// <summary>
        /// Unpacks the three codes from the ErrorCodesAndType.
        /// </summary>
        public CommonError(string message, Exception innerException, ErrorCodesAndType errorType,
            int errorNumber, object added0 = null, object added1 = null)
            : this(message, innerException, errorType.Major, errorType.Minor, errorType.Process, errorNumber, added0, added1)
        {
        }

        public CommonError(string message, ErrorCodesAndType errorType, int errorNumber, object added0 = null, object added1 = null)
            : this(message, null, errorType, errorNumber, added0, added1)
        {
        }

        /// <summary>
        /// The CommonType value itself becomes the error number, the same as argument number 0
        /// under the number*100+type scheme.
        /// </summary>
        public CommonError(string message, Exception innerException, ErrorCodesAndType errorType,
            CommonType type, object added0 = null, object added1 = null)
            : this(message, innerException, errorType, (int)type, added0, added1)
        {
        }

        public CommonError(string message, ErrorCodesAndType errorType, CommonType type, object added0 = null, object added1 = null)
            : this(message, null, errorType, (int)type, added0, added1)
        {
        }

        /// <summary>エラー番号</summary>
        public int ErrorNumber { get; private set; }

        /// <summary>付加情報1</summary>
        public object Added0 { get; private set; }

        /// <summary>付加情報2</summary>
        public object Added1 { get; private set; }

        /// <summary>
        /// 利用者に見せるエラーコード（サービスコードが初期化済みならその後に続けます）
        /// </summary>
        public string DisplayMessage
        {
            get
            {
                // Codes are joined with hyphens after the label: major 1, minor 2, process 3 and
                // number 105 give "1-2-3-105". When ServiceCode.Instance is set, its code and a
                // hyphen come first.
                return string.Format("エラーコード：{0}{1}-{2}-{3}-{4}",
                    ServiceCode.Instance == null ? "" : ServiceCode.Instance.Code + "-",
                    (int)major, (int)minor, (int)process, ErrorNumber);
            }
        }

        /// <summary>開発者向けのメッセージ</summary>
        public string InnerMessage
        {
            // Adds the inner exception's message after one space; only one level of inner
            // exception is included.
            get { return InnerException == null ? Message : Message + " " + InnerException.Message; }
        }

        /// <summary>
        /// Kept private; outside code sees these codes only through DisplayMessage.
        /// </summary>
        private readonly MajorCode major;
        private readonly MinorCode minor;
        private readonly ProcessType process;
    }
}
