/*
 * Asks the server for the URL of one subtitle track, then downloads that file's text and passes it
 * to the caller. Construction checks the identifiers and fixes the query parameters. The base
 * class issues the "subtitlesurl" request and calls Succsess or Failed. Succsess only starts a
 * second, asynchronous download, so it returns before any text arrives. The download result comes
 * back through a separate delegate, which either delivers non-empty text or reports failure
 * through Failed. Both stages end in the caller's success or failure callback.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using TORVATRA.Log;
using TORVATRA.Error;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Util;
using System.Net;
using System.IO;

namespace TORVATRA.Player.Silverlight.Model.WebAPI
{
    public class GetSubtitlesUriModel : AbstractWebAPIModel
    {
        private IDictionary<string, string> _parameter;
        private MainViewModel _mainViewModel;

        private Action<string> _onSuccess;
        private Action<string, int> _onFailed;

        private static Logger log = new Logger(typeof(GetSubtitlesUriModel));
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.WebAPI, MinorCode.Common, ProcessType.GetSubtitles);

        public GetSubtitlesUriModel(MainViewModel viewModel, Action<string> onSuccess, Action<string, int> onFailed, string type, string cid, string pid = null, string part = null, string hash = null, string uid = null)
            : base(viewModel == null ? null : viewModel.WebServerSettings)
        {
            if (viewModel == null) { throw new ArgumentNullAssert("viewModel", 0, _errorType); }
            if (onSuccess == null) { throw new ArgumentNullAssert("onSuccess", 1, _errorType); }
            if (onFailed == null) { throw new ArgumentNullAssert("onFailed", 2, _errorType); }
            if (string.IsNullOrEmpty(type)) { throw new ArgumentNullAssert("type", 3, _errorType); }
            if (string.IsNullOrEmpty(cid)) { throw new ArgumentNullAssert("cid", 4, _errorType); }
            // Identification is by pid with part, or by hash with uid. Type and cid are always
            // required.
            if (string.IsNullOrEmpty(pid) && string.IsNullOrEmpty(hash)) { throw new ArgumentNullAssert("pid or hash", 5, _errorType); }
            if (!string.IsNullOrEmpty(pid) && string.IsNullOrEmpty(part)) { throw new ArgumentNullAssert("part", 6, _errorType); }
            if (!string.IsNullOrEmpty(hash) && string.IsNullOrEmpty(uid)) { throw new ArgumentNullAssert("uid", 8, _errorType); }

            _mainViewModel = viewModel;
            _onSuccess = onSuccess;
            _onFailed = onFailed;

            _parameter = new Dictionary<string, string>();
            _parameter["type"] = type;
            _parameter["cid"] = cid;
            // pid takes precedence. With both pid and hash set, only type, cid, pid and part are
            // sent, and hash and uid are ignored.
            if (!string.IsNullOrEmpty(pid))
            {
                _parameter["pid"] = pid;
                _parameter["part"] = part;
            }
            else
            {
                _parameter["hash"] = hash;
                _parameter["uid"] = uid;
            }
        }

        protected override string ActionName
        {
            get { return "subtitlesurl"; }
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
            try
            {
                XElement element = XElement.Parse(response);

                XMLUtil.getValue(element, "content_id");
                _ = _parameter["type"];
                // A missing or invalid url value ends in one of the catches below, which report -1
                // to the caller.
                Uri uri = new Uri(XMLUtil.getValue(element, "url"));

                // Null or empty text is routed through this class's Failed, so the caller sees
                // errorCode -1 with an empty response.
                Action<string> downloadSuccessAction = delegate(string vtt)
                {
                    if (!string.IsNullOrEmpty(vtt))
                    {
                        _onSuccess(vtt);
                    }
                    else
                    {
                        Failed("", -1);
                    }
                };

                //download
                Download(uri, downloadSuccessAction);
            }
            catch (CommonError ex)
            {
                log.Error(WebAPIName + "解析失敗", ex);
                log.Error(response);
                _onFailed(response, -1);
                return;
            }
            catch (Exception e)
            {
                log.Error("字幕URI解析失敗", e);
                log.Error(response);
                _onFailed(response, -1);
            }
        }

        protected override void Failed(string response, int errorCode)
        {
            // As in the subtitle type request, the base handler gets -1 and the caller gets the
            // real code.
            base.Failed(response, -1);
            _onFailed(response, errorCode);
        }

        public override string WebAPIName
        {
            get { return "字幕URI取得"; }
        }

        /// <summary>
        /// Fetches the file as text on a background callback; any error, including a non-success
        /// status, yields null to the callback, unless the callback itself failed on the text.
        /// </summary>
        private static void Download(Uri uri, Action<string> onDownloaded)
        {
            // The request is passed as the async state so the completion delegate can take it back
            // from the result to end the call.
            HttpWebRequest request = HttpWebRequest.CreateHttp(uri);
            request.BeginGetResponse(delegate(IAsyncResult ar)
            {
                string result = null;
                try
                {
                    HttpWebResponse response = (HttpWebResponse)((ar.AsyncState as HttpWebRequest).EndGetResponse(ar));
                    using (StreamReader sr = new StreamReader(response.GetResponseStream()))
                    {
                        result = sr.ReadToEnd();
                        // The callback runs inside the using block, so the reader and response
                        // stream stay open until it returns.
                        if (onDownloaded != null) { onDownloaded(result); }
                    }
                }
                catch
                {
                    if (onDownloaded != null && result == null) { onDownloaded(null); }
                }
            }, request);

        }
    }
}
