/*
 * Error type built exactly like ArgumentAssert: four constructors, with or without an inner
 * exception, taking the codes separately or as an ErrorCodesAndType. Each passes the base the
 * parameter name followed directly by "Argument Assert." and a number made from the position and
 * the CommonType. It implements IArgumentError rather than IParameterError, so the parameter name
 * and position are read through ArgumentName and ArgumentNumber.
 */
namespace TORVATRA.Error
{
    public class ParameterException
        : CommonError, IArgumentError
    {
        /// <summary>
        /// The base number is parameterNumber * 100 + (int)type. For example, parameter 1 with
        /// ParameterNull (11) gives 111, and with ParameterRange (13) gives 113.
        /// </summary>
        public ParameterException(
            string parameterName,
            int parameterNumber, 
            System.Exception innerException,
            MajorCode major,
            MinorCode minor,
            ProcessType process,
            CommonType type,
            object added0 = null, 
            object added1 = null)
            : base(
            parameterName + "Argument Assert.", 
            innerException, major, minor, process,
            parameterNumber*100 + (int) type,
            added0, 
            added1)
        {
            this.ArgumentName = parameterName;
            this.ArgumentNumber = parameterNumber;
            this.Type = type;
        }

        public ParameterException(
            string parameterName,
            int parameterNumber, 
            MajorCode major,
            MinorCode minor,
            ProcessType process,
            CommonType type,
            object added0 = null, 
            object added1 = null)
            : base(
            parameterName + "Argument Assert.",
            major, 
            minor, 
            process, 
            parameterNumber*100 + (int)type,
            added0,
            added1)
        {
            this.ArgumentName = parameterName;
            this.ArgumentNumber = parameterNumber;
            this.Type = type;
        }

        public ParameterException(
            string parameterName,
            int parameterNumber, 
            System.Exception innerException,
            ErrorCodesAndType errorType,
            CommonType type,
            object added0 = null,
            object added1 = null)
            : base(
                parameterName + "Argument Assert.", 
                innerException, 
                errorType,
                parameterNumber*100 + (int) type,
                added0,
                added1)
        {
            this.ArgumentName = parameterName;
            this.ArgumentNumber = parameterNumber;
            this.Type = type;
        }

        /// <summary>
        /// The shortest form, with no inner exception and the codes bundled in errorType. For
        /// example, "id", 4 and ParameterParse (15) give the message "idArgument Assert." and the
        /// number 415.
        /// </summary>
        public ParameterException(string parameterName,
            int parameterNumber,
            ErrorCodesAndType errorType,
            CommonType type,
            object added0 = null,
            object added1 = null)
            : base(
                parameterName + "Argument Assert.",
                errorType,
                parameterNumber * 100 + (int)type,
                added0,
                added1)
        {
            this.ArgumentName = parameterName;
            this.ArgumentNumber = parameterNumber;
            this.Type = type;
        }

        public string ArgumentName { get; private set; }

        public int ArgumentNumber { get; private set; }

        /// <summary>
        /// Holds whichever CommonType the caller passed; nothing restricts it to the Parameter
        /// members.
        /// </summary>
        public CommonType Type { get; private set; }
    }
}
