/*
 * Error for an argument found empty, with the CommonType fixed to ArgumentEmpty rather than passed
 * in. Its two constructors take the codes either separately or as an ErrorCodesAndType, and
 * neither accepts an inner exception.
 */
namespace TORVATRA.Error
{
    public class ArgumentEmptyAssert
        : CommonError, IArgumentError
    {
        /// <summary>
        /// The base receives argumentNumber * 100 + 2, so argument 3 gives 302, and the message is
        /// the name followed by "Argument is empty.".
        /// </summary>
        public ArgumentEmptyAssert(
            string argumentName,
            int argumentNumber, 
            MajorCode major,
            MinorCode minor,
            ProcessType process,
            object added0 = null, object added1 = null)
            : base(
            argumentName + "Argument is empty.",
            major, 
            minor, 
            process, 
            argumentNumber*100 + (int) CommonType.ArgumentEmpty,
            added0,
            added1)
        {
            this.ArgumentName = argumentName;
            this.ArgumentNumber = argumentNumber;
        }

        public ArgumentEmptyAssert(
            string argumentName,
            int argumentNumber,
            ErrorCodesAndType errorType,
            object added0 = null,
            object added1 = null)
            : base(
                argumentName + "Argument is empty.",
                errorType,
                argumentNumber * 100 + (int)CommonType.ArgumentEmpty,
                added0,
                added1)
        {
            this.ArgumentName = argumentName;
            this.ArgumentNumber = argumentNumber;
        }

        public string ArgumentName { get; private set; }

        public int ArgumentNumber { get; private set; }

        /// <summary>
        /// Computed on each read, so it always reports ArgumentEmpty.
        /// </summary>
        public CommonType Type { get { return CommonType.ArgumentEmpty; } }
    }
}
