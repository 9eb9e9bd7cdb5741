/*
 * Holds the application's identity as four enum selections plus a version string, and turns them
 * into one code string. Initialize builds an instance and stores it in the static Instance.
 * Instance stays null until Initialize runs and is replaced on each later call. The constructor is
 * public, so other instances can be built without touching Instance. Every property is set once in
 * the constructor and is read-only outside.
 */
using System;

namespace TORVATRA.Environment
{
    public class ServiceCode
    {
        #region Enum
        /// <summary>
        /// Members given another member's value, such as SilveelightVideoPlayerApp, are aliases:
        /// they compare equal to that member and yield the same digit in Code.
        /// </summary>
        public enum AppType : int
        {
            Silverlight4 = 4,
            Silverlight5 = 5,
            WinStoreApp = 2,
            TORVATRA_Silverlight = 6,
            SilveelightVideoPlayerApp = TORVATRA_Silverlight,
            SlSingle = 7,
        }

        public enum Language : int
        {
            Japanese = 1,
            English = 2,
            JP = Japanese,
        }

        /// <summary>
        /// Browser_SL and Player equal Browser (1), and Local_SL and Local equal Install (2), so
        /// only Trial adds a third distinct value.
        /// </summary>
        public enum RunType : int
        {
            Browser = 1,
            Install = 2,
            Browser_SL = Browser,
            Local_SL = Install,
            Player = Browser,
            Local = Install,
            Trial = 3,
        }

        public enum ServiceType : int
        {
            TORVATRA = 1,
            LOD = 3,
            Yahoo = 4,
            Nifty = 5,
            BIGLOBE = 6,
            NetTV = 7,
            DMMCH = 8,
            R18COM = 9,
            Normal = TORVATRA,
            Free = 10,
            FreeFC = 11,
            WANIBOX = 12,
            TORVATRALive = 13,
            CalnoNia = 14,
            ALVERO = 15,
            TELMETIA = 16,
            AldaTra = 17,
            Calritra = 18,
            IxviRelDotCom = 19,
            Dorrorel = 20,
            DMMBBTV = 21,
            RenmeVo = Dorrorel,
            Player = TORVATRA,
            PlayerForNifty = Nifty,
            PlayerForTELMETIA = TELMETIA,
            NetTVPlayer = NetTV,
            PlayerForR18ch = R18COM,
            Svod = 22,
        }

        static public void Initialize(
            AppType appType,
            RunType runType,
            ServiceType serviceType,
            Language language,
            string applicationVersion)
        {
            ServiceCode.Instance = new ServiceCode(appType, runType, serviceType, language, applicationVersion);
        }

        static public ServiceCode Instance { get; private set; }
        public ServiceCode(
            AppType appType,
            RunType runType,
            ServiceType serviceType,
            Language language,
            string applicationVersion)
        {
            this.AppTypeValue = appType;
            this.RunTypeValue = runType;
            this.ServiceTypeValue = serviceType;
            this.LangageValue = language;
            this.ApplicationVersion = applicationVersion;
            // Code joins the four numeric values with no separator, then a dash and the version.
            // For example, Silverlight5 (5), Install (2), TORVATRA (1), English (2) and "1.0" give
            // "5212-1.0". ServiceType values from 10 upward contribute two digits.
            this.Code = string.Format("{0}{1}{2}{3}-{4}",
                (uint)this.AppTypeValue, (uint)this.RunTypeValue, (uint)this.ServiceTypeValue, (uint)this.LangageValue,
                this.ApplicationVersion);
        }

        #endregion
        #region property
        public AppType AppTypeValue { get; private set;}
        public RunType RunTypeValue { get; private set;}
        public ServiceType ServiceTypeValue { get; private set;}
        public Language LangageValue { get; private set;}
        public string ApplicationVersion { get; private set;}

        public string Code { get; private set; }

        #endregion
    }
}
