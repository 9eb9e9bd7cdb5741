/*
 * Error for an empty parameter, carrying the parameter's name and position.
 */
namespace TORVATRA.Error
{
    public class ParameterEmptyException
        : CommonError, IParameterError
    {
        /// <summary>
        /// The error number is the parameter number times 100 plus the ParameterEmpty code, and the
        /// name runs straight into "Parameter is empty."
        /// </summary>
        public ParameterEmptyException(
            string parameterName, int parameterNumber, ErrorCodesAndType errorType, object added0 = null, object added1 = null)
            : base(parameterName + "Parameter is empty.", errorType, parameterNumber * 100 + (int)CommonType.ParameterEmpty, added0, added1)
        {
            this.ParameterName = parameterName;
            this.ParameterNumber = parameterNumber;
        }

        public string ParameterName { get; private set; }

        public int ParameterNumber { get; private set; }

        public CommonType Type { get { return CommonType.ParameterEmpty; } }
    }
}
