/*
 * Error for a null argument, carrying the argument's name and position.
 */
namespace TORVATRA.Error
{
    public class ArgumentNullAssert
        : CommonError, IArgumentError
    {
        /// <summary>
        /// The error number is the argument number times 100 plus the ArgumentNull code, so
        /// argument 2 gives 200 plus that code. The message has no space before "Argument", as in
        /// "mainViewModelArgument is null."
        /// </summary>
        public ArgumentNullAssert(
            string argumentName,
            int argumentNumber,
            ErrorCodesAndType errorType,
            object added0 = null,
            object added1 = null)
            : base(
                argumentName + "Argument is null.",
                errorType,
                argumentNumber * 100 + (int)CommonType.ArgumentNull,
                added0,
                added1)
        {
            this.ArgumentName = argumentName;
            this.ArgumentNumber = argumentNumber;
        }

        public string ArgumentName { get; private set; }

        public int ArgumentNumber { get; private set; }

        public CommonType Type { get { return CommonType.ArgumentNull; } }
    }
}
