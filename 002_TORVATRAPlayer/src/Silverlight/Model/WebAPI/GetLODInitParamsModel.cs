/*
 * Requests data for a single live item through the livelod action and turns the reply into a
 * one-item playlist loaded into the shared InitParams. The constructor adds shop and pid keys
 * copied from shop_name and product_id, and those keys fill the playlist entry; only the title is
 * taken from the reply. The no-argument success callback runs only when building and loading the
 * playlist succeed; otherwise the error is logged with the raw response.
 */
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Settings;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace TORVATRA.Player.Silverlight.Model.WebAPI
{
    public class GetLODInitParamsModel : Player.Model.WebAPI.AbstractWebAPIModel
    {
        IDictionary<string, string> _parameter;
        Func<object> _succsessProc;

        // デバッグ用に保持
        IWebServerSettings _settings;

        private static Logger log = new Logger(typeof(GetInitParamsModel));
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.PLAYER, MinorCode.API, ProcessType.GET_LOV_INITPARAMS);

        public GetLODInitParamsModel(IWebServerSettings settings, IDictionary<string, string> parameters, Func<object> succsessProc)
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

            this._settings = settings;
            this._parameter = parameters;
            this._succsessProc = succsessProc;

            // The stored dictionary is the caller's object, so these added keys also appear in the
            // caller's dictionary. Reading shop_name or product_id throws KeyNotFoundException
            // when either key is missing.
            _parameter["shop"] = parameters["shop_name"];
            _parameter["pid"] = parameters["product_id"];
        }

        /// <summary>
        /// The same livelod string is reused below as the Action value of the built init
        /// parameters.
        /// </summary>
        protected override string ActionName
        {
            get
            {
                return "livelod";
            }
        }

        protected override IDictionary<string, string> Parameters
        {
            get
            {
                return _parameter;
            }
        }

        protected override bool IsSSL
        {
            get
            {
                return false;
            }
        }


        protected override void Succsess(string response)
        {
            try
            {
                XElement xml = XElement.Parse(response);

                // The first title element at any depth names the item; when there is none, the
                // name is empty.
                XElement title = xml.Descendants("title").FirstOrDefault();

                // Wrapping each value in an XElement escapes characters such as & and <, so shop
                // and pid can't break the markup. The category is fixed to general.
                String build_list = "<?xml version=\"1.0\"?>" +
                    "<list>" +
                    "<item>" +
                    new XElement("name", title != null ? title.Value : "").ToString() +
                    new XElement("shop", _parameter["shop"] ?? "").ToString() +
                    new XElement("pid", _parameter["pid"] ?? "").ToString() +
                    "<category>general</category>" +
                    "</item>" +
                    "</list>";

                IDictionary<string, string> dict = new Dictionary<string, string>();

                // Only these three keys are passed; unlike GetInitParamsModel, no AutoPlay key is
                // added.
                dict["Category"] = "www.torvatra.com";
                dict["Action"] = ActionName;
                dict["List"] = build_list;

                InitParams initParams = InitParams.UpdateInstance(dict);
                // If this lookup of the first play item throws, control goes to the catch blocks
                // and the callback is skipped.
                Data.IPlaylistItem firstItem = initParams.Playlist.Item[initParams.FirstPlay];

                _succsessProc.Invoke();
            }
            catch (CommonError e)
            {
                log.Error(WebAPIName + "解析失敗", e);
                log.Error(response);
            }
            catch (Exception e)
            {
                log.Error("購入動画再生情報解析失敗", e);
                log.Error(response);
            }
        }

        private static void AddIfNotNullNorWhiteSpace(IDictionary<string, string> dict, string key, string value)
        {
            if (!string.IsNullOrWhiteSpace(value))
            {
                dict.Add(key, value);
            }
        }

        public override string WebAPIName
        {
            get
            {
                return "InitParams(LOD)情報取得";
            }
        }

    }
}
