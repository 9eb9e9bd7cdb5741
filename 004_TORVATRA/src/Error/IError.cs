/*
 * Exposes two message strings of an error: one for display, one inner.
 */
using TORVATRA.Common;
namespace TORVATRA.Error
{
    public interface IError
    {
        string DisplayMessage { get; }
        string InnerMessage { get; }
    }
}
