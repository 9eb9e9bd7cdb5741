/*
 * Same shape as IArgumentError under parameter names; ParameterParseFailed implements it.
 */
namespace TORVATRA.Error
{
    public interface IParameterError
    {
        string ParameterName { get; }

        int ParameterNumber { get; }

        CommonType Type { get; }
    }
}
