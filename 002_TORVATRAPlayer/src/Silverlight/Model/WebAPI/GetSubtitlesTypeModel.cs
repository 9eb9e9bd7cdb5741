/*
 * Requests the list of subtitle types for a content item and hands them, with the server's
 * timestamp, to a success callback supplied by the caller. The constructor checks the identifiers
 * and builds the query parameters once. The base class then sends them under the "subtitlestype"
 * action and routes the reply to Succsess or Failed. Parse errors and server failures both reach
 * the caller's failure callback; this class shows no messages itself.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using TORVATRA.Log;
using TORVATRA.Error;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Util;

namespace TORVATRA.Player.Silverlight.Model.WebAPI
{
    public class GetSubtitlesTypeModel : AbstractWebAPIModel
    {
        private IDictionary<string, string> _parameter;
        private MainViewModel _mainViewModel;

        private Action<IEnumerable<string>,DateTime> _onSuccess;
        private Action<string, int> _onFailed;

        private static Logger log = new Logger(typeof(GetSubtitlesTypeModel));
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.WebAPI, MinorCode.Common, ProcessType.GetSubtitles);

        public GetSubtitlesTypeModel(MainViewModel viewModel, Action<IEnumerable<string>,DateTime> onSuccess, Action<string, int> onFailed, string cid, string pid = null, string part = null, string hash = null)
            : base(viewModel == null ? null : viewModel.WebServerSettings)
        {
            if (viewModel == null) { throw new ArgumentNullAssert("viewModel", 0, _errorType); }
            if (onSuccess == null) { throw new ArgumentNullAssert("onSuccess", 1, _errorType); }
            if (onFailed == null) { throw new ArgumentNullAssert("onFailed", 2, _errorType); }
            if (string.IsNullOrEmpty(cid)) { throw new ArgumentNullAssert("cid", 3, _errorType); }
            // Either pid or hash must be given, and a pid also needs a part.
            if (string.IsNullOrEmpty(pid) && string.IsNullOrEmpty(hash)) { throw new ArgumentNullAssert("pid or hash", 4, _errorType); }
            if (!string.IsNullOrEmpty(pid) && string.IsNullOrEmpty(part)) { throw new ArgumentNullAssert("part", 5, _errorType); }

            _mainViewModel = viewModel;
            _onSuccess = onSuccess;
            _onFailed = onFailed;

            _parameter = new Dictionary<string, string>();
            _parameter["cid"] = cid;
            // When both pid and hash are supplied, pid wins and hash is dropped. For example, cid
            // "c1", pid "p1", part "2" and hash "h" yield the parameters cid, pid and part only.
            if (!string.IsNullOrEmpty(pid))
            {
                _parameter["pid"] = pid;
                _parameter["part"] = part;
            }
            else
            {
                _parameter["hash"] = hash;
            }
        }

        protected override string ActionName
        {
            get { return "subtitlestype"; }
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
                // DateTime.Parse uses the current thread culture, which
                // CultureSettings.ChangeCulture sets, so the stamp must be in a format that
                // culture can read.
                DateTime stamp = DateTime.Parse(XMLUtil.getValue(element, "stamp"));
                // Takes every "type" element at any depth. The sequence is lazy, so it is
                // evaluated only when the callback enumerates it.
                IEnumerable<string> subtitles = element.Descendants("type").Select(x => x.Value);

                // An exception thrown inside the success callback is also caught below and turned
                // into a failure callback with -1.
                _onSuccess(subtitles,stamp);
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
                log.Error("字幕情報解析失敗", e);
                log.Error(response);
                _onFailed(response, -1);
            }
        }

        protected override void Failed(string response, int errorCode)
        {
            // The caller's callback receives the original server code, while the base handler gets
            // -1.
            base.Failed(response, -1);
            _onFailed(response, errorCode);
        }

        public override string WebAPIName
        {
            get { return "字幕リスト取得"; }
        }
    }
}
