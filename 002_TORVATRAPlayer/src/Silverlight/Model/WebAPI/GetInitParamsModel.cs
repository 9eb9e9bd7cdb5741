/*
 * Requests the player's start-up parameters from the web API and, when the reply is not an error,
 * loads them into the shared InitParams instance. The constructor prepares the request dictionary,
 * and the base class is given the action name, the parameters and IsSSL through overrides.
 * Succsess handles the reply text. The success callback gets 0 after a good reply or the server's
 * code after an error reply; when the reply can't be parsed it is only logged and the callback is
 * not called.
 */
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Settings;
using TORVATRA.Util;
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace TORVATRA.Player.Silverlight.Model.WebAPI
{
    public class GetInitParamsModel : Player.Model.WebAPI.AbstractWebAPIModel
    {
        /// <summary>
        /// The caller's dictionary object itself: the constructor edits it, and Parameters returns
        /// it for the request.
        /// </summary>
        IDictionary<string, string> _parameter;
        Func<object, object> _succsessProc;

        private static Logger log = new Logger(typeof(GetInitParamsModel));
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.PLAYER, MinorCode.API, ProcessType.GET_INITPARAMS);

        public GetInitParamsModel(IWebServerSettings settings, IDictionary<string, string> parameters, Func<object, object> succsessProc)
            : base(settings)
        {
            
            if (settings == null)
            {
                throw new ArgumentNullAssert("settings", 0, _errorType);
            }
            if (parameters == null)
            {
                throw new ArgumentNullAssert("parameters", 1, _errorType);
            }
            if (succsessProc == null)
            {
                throw new ArgumentNullAssert("succsessProc", 2, _errorType);
            }

            // The caller's dictionary is edited in place. licenseUID is dropped, and aid is set to
            // the AccessID that GetLicenseUIDOpenApiModel stores in _successLicenseUIDAction,
            // replacing any aid already present.
            parameters.Remove("licenseUID");

            parameters["aid"] = Settings.EvteNorSettings.getInstance().AccessID;

            this._parameter = parameters;
            this._succsessProc = succsessProc;

        }
        
        protected override string ActionName {
            get { return XmlStrings.Root.PLAYERINIT.ConvertString(); }
        }

        protected override IDictionary<string, string> Parameters
        {
            get { return _parameter; }
        }

        protected override bool IsSSL
        {
			get { return false; }
        }


        protected override void Succsess(string response)
        {
            // Stays 0 unless the reply's root is the error element, so the callback reads 0 as
            // success.
            int errorCode = 0;
			
			try
			{
				XElement xml = XElement.Parse(response);
                if (XmlStrings.Root.ERROR.ConvertXName() == xml.Name) // エラー発生
                {
                    errorCode = XMLUtil.getIntValue(xml, XmlStrings.Node.CODE);
                }
                else
                {
                    // Only non-blank values are kept, so a value that is null, empty or white
                    // space leaves its key out of the dictionary. AutoPlay is always set to True.
                    IDictionary<string, string> dict = new Dictionary<string, string>();

                    AddIfNotNullNorWhiteSpace(dict, "AutoPlay", "True");
                    AddIfNotNullNorWhiteSpace(dict, "Action", XMLUtil.getValue(xml, XmlStrings.Node.ACTION));
                    AddIfNotNullNorWhiteSpace(dict, "Service", XMLUtil.getValue(xml, XmlStrings.Node.SERVICE));
                    AddIfNotNullNorWhiteSpace(dict, "GroupId", XMLUtil.getValue(xml, XmlStrings.Node.GROUPID));
                    // List is HTML-decoded before it is stored, so an escaped value such as
                    // &lt;list&gt; arrives as <list>.
                    AddIfNotNullNorWhiteSpace(dict, "List", System.Windows.Browser.HttpUtility.HtmlDecode(XMLUtil.getValue(xml, XmlStrings.Node.LIST)));
                    AddIfNotNullNorWhiteSpace(dict, "FirstPlay", XMLUtil.getValue(xml, XmlStrings.Node.FIRSTPLAY));
                    AddIfNotNullNorWhiteSpace(dict, "Category", XMLUtil.getValue(xml, XmlStrings.Node.CATEGORY));
                    AddIfNotNullNorWhiteSpace(dict, "st48m", XMLUtil.getValue(xml, XmlStrings.Node.ST48M));
                    AddIfNotNullNorWhiteSpace(dict, "viewflag", XMLUtil.getValue(xml, XmlStrings.Node.VIEWFLAG));
                    AddIfNotNullNorWhiteSpace(dict, "Volume", XMLUtil.getValue(xml, XmlStrings.Node.VOLUME));
                    AddIfNotNullNorWhiteSpace(dict, "Time", XMLUtil.getValue(xml, XmlStrings.Node.TIME));
                    
                    // Loads the collected keys into the shared InitParams instance before the
                    // callback runs, so the callback already sees the new values.
                    InitParams initParams = InitParams.UpdateInstance(dict);
                }
					
                // Reached both after an error reply and after a loaded reply. An exception thrown
                // by the callback itself is caught below and logged like a parse failure.
                _succsessProc(errorCode);
			}
			catch (CommonError e)
			{
				// CommonError is caught before the general Exception so it is logged under the API
				// name. Both paths log the raw response and swallow the error.
				log.Error(WebAPIName + "解析失敗", e);
                log.Error(response);
            }
			catch (Exception e)
			{
                log.Error("購入動画再生情報解析失敗", e);
                log.Error(response);
            }
        }

        /// <summary>
        /// Uses Add, so a repeated key would throw; each call above passes a different key.
        /// </summary>
        private static void AddIfNotNullNorWhiteSpace(IDictionary<string, string> dict, string key, string value)
        {
            if (!string.IsNullOrWhiteSpace(value)) {
                dict.Add(key, value);
            }
        }

        public override string WebAPIName {
            get {
                return "InitParams情報取得";
            }
        }
    }


}
