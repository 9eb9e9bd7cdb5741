/*
 * Extends Silverlight's LicenseAcquirer with its own asynchronous request chain. OnAcquireLicense
 * reads the challenge into a field and picks the server URI. It builds a POST carrying an optional
 * licenseUID cookie and starts BeginGetRequestStream. RequestStreamCallback writes the challenge
 * and ResponseCallback reads the reply, copying any CustomData inside an Exception element into
 * errorCode before passing the reply to SetLicenseResponse. Each failure path shows an error on
 * the main view model and calls CancelAsync. IsUsableLicense separately decides whether a license
 * stream holds a usable license.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;
using System.Windows.Media;
using TORVATRA.Error;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model
{
    /// <summary>
    /// ライセンス取得
    /// </summary>
    public class TORVATRALicenseAcquirer : LicenseAcquirer
    {
        #region メンバー変数
        // Challenge Data
        private string _challengeString;
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.LICENSE, MinorCode.PMM, ProcessType.LICENSESERVER);

        // エラーコード
        public string errorCode { get; set; }
        private string _mediaElementName;
        private MainViewModel _mainViewModel;

		//> メンバーフィールド
		#endregion

		#region コンストラクタ
		/// <summary>
		/// コンストラクタ
		/// </summary>
		public TORVATRALicenseAcquirer(MainViewModel mainViewModel,string mediaElementName)
        {
            _mainViewModel = mainViewModel;
            _mediaElementName = mediaElementName;
        }
        #endregion

        #region メソッド
        /// <summary>
        /// The challenge is kept in _challengeString until RequestStreamCallback writes it.
        /// </summary>
        protected override void OnAcquireLicense(Stream licenseChallenge, Uri licenseServerUri)
        {
            // チャレンジ取得
            StreamReader sr = new StreamReader(licenseChallenge);
            _challengeString = sr.ReadToEnd();
            // LicenseServerUriOverride, when set, takes precedence over the URI passed in.
            Uri tmp;
            // URI 取得
            if (this.LicenseServerUriOverride == null)
            {
                tmp = licenseServerUri;
            }
            else
            {
                tmp = this.LicenseServerUriOverride;
            }

            // request
            var request = WebRequest.CreateHttp(tmp);

            // set a header
            request.Method = "POST";
            // RequestStreamCallback replaces this ContentType with text/xml before the body is
            // written.
            request.ContentType = "application/xml";
            request.Headers["msprdrm_server_redirect_compat"] = "false";
            request.Headers["msprdrm_server_exception_compat"] = "false";

            // クッキーの設定
            if (request.SupportsCookieContainer == true)
            {
                // セッションクッキーからlicenseUIDを取得する
                try
                {
                    // A container is created when the request has none, so the cookie can be
                    // added.
                    if (request.CookieContainer == null)
                    {
                        request.CookieContainer = new CookieContainer();
                    }

                    // The cookie is added only for a non-empty LicenseUid. Any exception while
                    // setting cookies is swallowed, and the request then goes ahead without the
                    // cookie.
                    var cookie = EvteNorSettings.getInstance();
                    if (cookie != null)
                    {
                        String licenseUid = cookie.LicenseUid;
                        if (!String.IsNullOrEmpty(licenseUid))
                        {
                            request.CookieContainer.Add(tmp, new Cookie("licenseUID", licenseUid));
                        }
                    }
                }
                catch { }
            }

            //ライセンスサーバにリクエストを行うのですが
            request.BeginGetRequestStream(RequestStreamCallback, request);
        }
        /// <summary>
        /// リクエストストリームにチャレンジを書き込む
        /// </summary>
        /// <param name="ar">
        /// An <see cref="IAsyncResult"/>
        /// </param>
        private void RequestStreamCallback(IAsyncResult ar)
        {
            // The request travels as AsyncState from each Begin call.
            var request = ar.AsyncState as HttpWebRequest;
            request.ContentType = "text/xml";
            Stream requestStream;
            try
            {
                requestStream = request.EndGetRequestStream(ar);
            }
            catch (Exception er)
            {
                // A server that can't be reached is reported as the response's other failures are.
                HttpRequestFailed(er);
                return;
            }
            // The challenge is written as UTF-8, and closing the writer ends the body before the
            // response is requested.
            StreamWriter writer = new StreamWriter(requestStream, Encoding.UTF8);
            writer.Write(_challengeString);
            writer.Close();
            request.BeginGetResponse(ResponseCallback, request);
        }

        /// <summary>
        /// ライセンスサーバから帰ってくるライセンス
        /// </summary>
        /// <param name="ar">
        /// An <see cref="IAsyncResult"/>
        /// </param>
        private void ResponseCallback(IAsyncResult ar)
        {
            var request = ar.AsyncState as HttpWebRequest;
            WebResponse response = null;
            try
            {
                response = request.EndGetResponse(ar);
            }
            catch (WebException e) when (e.Response != null)
			{
                // For an HTTP error, the message carries the response status code, and acquisition
                // is cancelled. A failure without a response is handled below.
                var resp = (HttpWebResponse)e.Response;
				// The user message is the same resource whatever the status; the numeric status,
				// such as 500, becomes the CommonError code.
				_mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.ERR_LoginWindow_MissingLicenseServerURI_OR_UID, true, new CommonError(@"LicenseServer Network Error", _errorType, (int)resp.StatusCode));
				this.CancelAsync();
                return;
            }
            catch (Exception er)
            {
				// Any other exception from EndGetResponse, including a WebException without a
				// response, is reported here.
				HttpRequestFailed(er);
                return;
            }
			try
			{
				// 返却結果を格納
				var content = "";

				// The whole reply is read into a string so it can be scanned as XML and also
				// passed on.
				using (var sr = new StreamReader(response.GetResponseStream()))
				{
					content = sr.ReadToEnd();
				}

				// Only the first Exception element is checked. errorCode keeps its earlier value
				// when there is none or it lacks CustomData. The full reply is passed on either
				// way, re-encoded as UTF-8.
				using (var xreader = XmlReader.Create(new StringReader(content)))
				{
					// 場合によって、コードを拾う
					if (xreader.ReadToFollowing("Exception"))
					{
						var exceptionMessage = xreader.ReadInnerXml();
						int offset = 0;
						offset = exceptionMessage.IndexOf("<CustomData>");
						// For example, "x<CustomData>42</CustomData>" gives errorCode "42".
						if (offset >= 0)
						{
							offset += "<CustomData>".Length;
							errorCode = exceptionMessage.Substring(offset, exceptionMessage.IndexOf("</CustomData>") - offset);
						}
					}
				}

				// 返却を MemoryStreamに格納して渡す
				this.SetLicenseResponse(new MemoryStream(Encoding.UTF8.GetBytes(content)));
			}
			catch (Exception e)
			{
				// Read and XML parse failures end here, reported with the XML error type before
				// acquisition is cancelled.
				var sErrMessage = _mainViewModel.MessageResource.ERR_LoginWindow_MissingLicenseServerURI_OR_UID;
				_mainViewModel.ShowErrorMessage(sErrMessage, true, new CommonError(@"XML Error",e, _errorType, CommonType.PMM_ERR_XML));
				this.CancelAsync();
            }            
        }

        /// <summary>
        /// Any other request failure is reported with its exception message, and acquisition is
        /// cancelled.
        /// </summary>
        private void HttpRequestFailed(Exception er)
        {
            // エラーメッセージ出力
            var sErrMsg = string.Format(@"Http Request failed.Message={0}", er.Message);
            // For example, an exception message "Timeout" gives "Http Request
            // failed.Message=Timeout".
            _mainViewModel.ShowErrorMessage(sErrMsg, true, new CommonError(sErrMsg, _errorType, CommonType.PMM_ERR_HTTP));
            this.CancelAsync();
        }

        /// <summary>
        /// Licenseが使えるかどうか
        /// </summary>
        public static bool IsUsableLicense(Stream stream)
        {
            // Returns true at the first Usable license. An empty selection, or none usable, gives
            // false.
            try
            {
                // 期限チェック 6014はライセンスは期限切れ errのエラー
                var mediaLicenses = LicenseManagement.SelectLicenses(stream);
                foreach (var mediaLicense in mediaLicenses)
                {
                    if (mediaLicense.Usable)
                    {
                        return true;
                    }
                }
            }
            catch (Exception e)
            {
				// Exceptions without 6014 in the message fall through to false.
				if (e.Message.Contains("6014"))
				{
					// ライセンス期限エラーは、ここでは使用可能として扱う
					// かならずmediaelementからerrの6014がくることを確認済み
					return true;
				}
            }
            return false;
        }
        #endregion
    }
}
