/*
 * Base for the player's license settings. It keeps the current play info, derives from it the
 * custom data sent with a license request, and maps license error codes to localized message text.
 * Derived classes decide through LicenseErrorBehavior how license errors are handled. Message
 * lookups read the shared culture resource table that CultureSettings fills.
 */
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Setting;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Settings;

namespace TORVATRA.Player.Silverlight.Settings
{
    public abstract class AbstractLicenseProcessSettings : ILicenseProcessSettings
    {        
        protected IPlayInfo _playInfo;
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Setting, MinorCode.Common, ProcessType.Setting);
        private static Logger log = new Logger(typeof(AbstractLicenseProcessSettings));

        private CultureSettings _culture;

        public AbstractLicenseProcessSettings()
        {
            // This instance is created without a view model, so it only reads the shared resource
            // table and registers nothing for updates.
            _culture = new CultureSettings();
        }

        public abstract void LicenseErrorBehavior(ViewModelBase viewModel, int errorCode, int appendErrorCode);

        public virtual IPlayInfo PlayInfo
        {
            get 
            {
                return _playInfo;                
            }
            set 
            {
                _playInfo = value;

                // Setting null stores null but keeps the previous CustomData.
                if (value == null) { return; }

                PurchasedPlayInfo item = _playInfo as PurchasedPlayInfo;
                // Purchased MP4 content sends its content ID. Other content whose play URI
                // contains ".wmv" sends the UID of the stored license info; the match is
                // case-sensitive and anywhere in the string, as in a path ending in movie.wmv. In
                // every other case, including missing license info, CustomData keeps its earlier
                // value.
                if (item != null && item.IsFlagMP4)
                {
                        CustomData = item.ContentID;
                }
                else if (_playInfo.SelectPlayUri.Url.OriginalString.IndexOf(".wmv") != -1)
                {
                    LicenseInfo info = EvteNorSettings.getInstance().LicenseInfo;
                    if (info == null) { return; }
                    CustomData = info.UID;
                }
            }
        }

        /// <summary>
        /// ライセンス取得時パラメータに追加する情報
        /// </summary>
        public virtual string CustomData { get; protected set; }

        /// <summary>
        /// Returns resource text for codes 0, 1 and 3 to 8; for example, 7 gives the
        /// LicensingExpired entry. Code 2 and every other code give null. The lookup throws if no
        /// culture has been loaded yet, because the shared table is still null, or if the loaded
        /// language lacks the key.
        /// </summary>
        public virtual string getErrorMessage(int errorCode)
        {
            switch (errorCode)
            {
                case 0: //LA_WOT_UNKNOWN_ERROR
                    return _culture.Resource["Err_PlayerContenerIF_MediaFailed_LicenseServerError"];
                case 1: //LA_WOT_SUBSCRIPTION_NOT_FOUND
                    return _culture.Resource["Err_PlayerContenerIF_MediaFailed_Not_yet_purchased"];
                case 3: //LA_WOT_USER_VERIFICATION_FAILED
                    return _culture.Resource["Err_PlayerContenerIF_MediaFailed_LoginError"];
                case 4:
                    return _culture.Resource["Err_PlayerContenerIF_MediaFailed_IP_Address_Error"];
                case 5: //LA_WOT_NOT_MEMBER
                    return _culture.Resource["Err_PlayerContenerIF_MediaFailed_MonthlyMembershipError"];
                case 6://LA_WOT_NOT_EXPIRED
                    return _culture.Resource["Err_PlayerContenerIF_MediaFailed_LicenseReissueError"];
                case 7://LA_WOT_EXPIRED
                    return _culture.Resource["Err_PlayerContenerIF_MediaFailed_LicensingExpired"];
                case 8:
                    return _culture.Resource["Err_PlayerContenerIF_MediaFailed_Obsolete"];
                default:
                    return null;
            }
        }

        public virtual System.Uri LicenseUri { get; set; }
    
    }
}
