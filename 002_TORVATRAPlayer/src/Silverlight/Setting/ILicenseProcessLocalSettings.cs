/*
 * Contract for handling a license error code against the main view model.
 */
using TORVATRA.Player.Silverlight.ViewModel;
namespace TORVATRA.Player.Silverlight.Setting
{
    public interface ILicenseProcessLocalSettings
    {
        void ExecuteLicense(MainViewModel mainViewModel, int errorCode);
    }
}
