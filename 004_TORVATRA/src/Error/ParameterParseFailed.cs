/*
 * Error for a parameter that failed to parse. Both constructors require the inner exception, the
 * CommonType is fixed to ParameterParse, and the type implements IParameterError.
 */
using System;

namespace TORVATRA.Error
{
    public class ParameterParseFailed
        : CommonError, IParameterError
    {
        /// <summary>
        /// The base number is parameterNumber * 100 + 15, so parameter 2 gives 215; the message is
        /// the name followed by "Argument Parse Failed.".
        /// </summary>
        public ParameterParseFailed(
            string parameterName, int parameterNumber, System.Exception innerException,
            MajorCode major, MinorCode minor, ProcessType process, object added0 = null, object added1 = null)
            : base(parameterName + "Argument Parse Failed.", innerException, major, minor, process, parameterNumber * 100 + (int)CommonType.ParameterParse, added0, added1)
        {
            this.ParameterName = parameterName;
            this.ParameterNumber = parameterNumber;
        }

        public ParameterParseFailed(
            string parameterName, int parameterNumber, System.Exception innerException,
            ErrorCodesAndType errorType, object added0 = null, object added1 = null)
            : base(parameterName + "Argument Parse Failed.", innerException, errorType, parameterNumber * 100 + (int)CommonType.ParameterParse, added0, added1)
        {
            this.ParameterName = parameterName;
            this.ParameterNumber = parameterNumber;
        }

        public string ParameterName { get; private set; }

        public int ParameterNumber { get; private set; }

        /// <summary>
        /// Computed on every read, so it cannot differ from the 15 used in the number.
        /// </summary>
        public CommonType Type { get { return CommonType.ParameterParse; } }
    }
}
