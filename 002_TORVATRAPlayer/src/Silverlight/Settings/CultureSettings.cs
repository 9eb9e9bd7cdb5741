/*
 * Loads localized message strings from embedded resx resources and shares them across the
 * application through static state. Each two-letter language is read once and cached.
 * ChangeCulture switches the shared table, sets the current thread's culture, and tells every view
 * model registered through the constructor to refresh. All instances see the same table, so a
 * change made through any instance applies everywhere.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Threading;
using System.Windows;
using System.Windows.Resources;
using System.Xml.Linq;
using TORVATRA.Error;
using TORVATRA.Player.Silverlight.ViewModel;
using System.Linq;
using TORVATRA.Util;

namespace TORVATRA.Player.Silverlight.Settings
{
    public class CultureSettings
    {
        /// <summary>
        /// This class never removes a registered view model, so each one keeps being notified for
        /// the life of the application domain.
        /// </summary>
        private static readonly List<MessageResourceViewModel> ViewModels = new List<MessageResourceViewModel>();
        private static readonly Dictionary<string, Dictionary<string, string>> ResourceSets = new Dictionary<string, Dictionary<string, string>>();
        /// <summary>
        /// Null until the first ChangeCulture call that finds its resource file.
        /// </summary>
        private static Dictionary<string, string> resourceSet;
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.UI, MinorCode.Common,ProcessType.GetUI);
        
        public CultureSettings(MessageResourceViewModel viewModel = null)
        {
            if(viewModel != null){
                ViewModels.Add(viewModel);
            }
        }

        public void ChangeCulture(string cultureName)
        {
            if (cultureName == null) { throw new ArgumentNullAssert("cultureName", 1, _errorType); }
            if (string.IsNullOrWhiteSpace(cultureName)) { throw new ArgumentEmptyAssert("cultureName", 1, _errorType); }

            CultureInfo culture = new CultureInfo(cultureName);
            // "ja-JP" and "ja" both map to "ja", so they share one cached table and one file,
            // MessageResource.ja.resx.
            string lang = culture.TwoLetterISOLanguageName;

            if (!ResourceSets.ContainsKey(lang))
            {
                // The entry is cached before loading. If the resource is missing, the call returns
                // without switching, and a later call for that language then switches to the empty
                // table.
                ResourceSets.Add(lang, new Dictionary<string, string>());
                Dictionary<string, string> current = ResourceSets[lang];
                string uri = string.Format("/TORVATRA.Player.Silverlight;component/Resource/Message/MessageResource.{0}.resx", lang);
                StreamResourceInfo info = Application.GetResourceStream(new Uri(uri, UriKind.Relative));
                if (info == null) { return; }
                XElement node = XElement.Load(info.Stream);
                info.Stream.Dispose();

                if(node == null){ return; }

                var dataSet = from n in node.Descendants("data")
                              select n;

                //上書き
                foreach (var data in dataSet)
                {
                    string name = data.Attribute("name").Value;
                    string value = XMLUtil.getValue(data, "value",false);

                    // Entries with a blank name or a null value are skipped. A name repeated in
                    // the file makes Add throw, which leaves the cached table partly filled.
                    if (!string.IsNullOrWhiteSpace(name) && value != null)
                    {
                        current.Add(name, value);
                    }
                }
                
            }

            if (ResourceSets.ContainsKey(lang))
            {
                Resource = ResourceSets[lang];
                // Only the calling thread's culture changes, and with it culture-sensitive parsing
                // on that thread, such as DateTime.Parse.
                Thread.CurrentThread.CurrentCulture = culture;
                Thread.CurrentThread.CurrentUICulture = culture;
            }
        }

        public Dictionary<string, string> Resource
        {
            get
            {
                return resourceSet;
            }

            private set
            {
                resourceSet = value;

                // Every view model registered by any instance is notified, on the thread that
                // called ChangeCulture.
                foreach (MessageResourceViewModel vm in ViewModels)
                {
                    vm.UpdateResource();
                }
            }
        }
    }
}
