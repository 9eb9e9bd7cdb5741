/*
 * Exposes the name, position and CommonType of the argument an error concerns.
 */
namespace TORVATRA.Error
{
    public interface IArgumentError
    {
        string ArgumentName { get; }

        int ArgumentNumber { get; }

        CommonType Type { get; }
    }
}
