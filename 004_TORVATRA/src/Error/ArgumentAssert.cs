/*
 * Error type for a failed argument check, with four constructors. They differ only in whether an
 * inner exception is given, and in whether the codes arrive as separate MajorCode, MinorCode and
 * ProcessType values or bundled in an ErrorCodesAndType. Every constructor passes the base a
 * message made by appending "Argument Assert." directly to the argument name, and a number
 * combining the argument's position with its CommonType. The name, position and type are then
 * stored for IArgumentError.
 */
namespace TORVATRA.Error
{
    public class ArgumentAssert : CommonError,IArgumentError
    {
        /// <summary>
        /// The number given to the base is argumentNumber * 100 + (int)type; for example, argument
        /// 2 with ArgumentRange (3) gives 203. The two parts only stay separable while the type is
        /// below 100: OPENAPI_ERROR (2000) or Other (9999) reach into the hundreds.
        /// </summary>
        public ArgumentAssert(
            string argumentName,
            int argumentNumber, 
            System.Exception innerException,
            MajorCode major,
            MinorCode minor,
            ProcessType process,
            CommonType type,
            object added0 = null, 
            object added1 = null)
            : base(
            argumentName + "Argument Assert.", 
            innerException, major, minor, process,
            argumentNumber*100 + (int)type,
            added0, 
            added1)
        {
            this.ArgumentName = argumentName;
            this.ArgumentNumber = argumentNumber;
            this.Type = type;
        }

        public ArgumentAssert(
            string argumentName,
            int argumentNumber, 
            MajorCode major,
            MinorCode minor,
            ProcessType process,
            CommonType type,
            object added0 = null, 
            object added1 = null)
            : base(
            argumentName + "Argument Assert.",
            major, 
            minor, 
            process, 
            argumentNumber*100 + (int) type,
            added0,
            added1)
        {
            this.ArgumentName = argumentName;
            this.ArgumentNumber = argumentNumber;
            this.Type = type;
        }

        public ArgumentAssert(
            string argumentName,
            int argumentNumber, 
            System.Exception innerException,
            ErrorCodesAndType errorType,
            CommonType type,
            object added0 = null,
            object added1 = null)
            : base(
                argumentName + "Argument Assert.", 
                innerException, 
                errorType,
                argumentNumber*100 + (int) type,
                added0,
                added1)
        {
            this.ArgumentName = argumentName;
            this.ArgumentNumber = argumentNumber;
            this.Type = type;
        }

        public ArgumentAssert(string argumentName,
            int argumentNumber,
            ErrorCodesAndType errorType,
            CommonType type,
            object added0 = null,
            object added1 = null)
            : base(
                argumentName + "Argument Assert.",
                errorType,
                argumentNumber * 100 + (int) type,
                added0,
                added1)
        {
            this.ArgumentName = argumentName;
            this.ArgumentNumber = argumentNumber;
            this.Type = type;
        }

        public string ArgumentName { get; private set; }

        public int ArgumentNumber { get; private set; }

        /// <summary>
        /// Holds whichever CommonType the caller passed, which is not limited to the Argument
        /// members.
        /// </summary>
        public CommonType Type { get; private set; }
    }
}
