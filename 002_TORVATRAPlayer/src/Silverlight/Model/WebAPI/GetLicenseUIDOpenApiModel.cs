/*
 * Runs the sign-in chain that ends with a license UID registered on the web API and an AccessID
 * stored in the shared EvteNorSettings. executeOpenApi posts the login to the OpenAPI token
 * endpoint. _getAppId exchanges the user_id from the returned id_token for an encrypted app ID,
 * which is decrypted, stored as AppId and passed to getLicenseUID. That reply's uid becomes
 * CurrentLicenseUid, a cookie and the AccessID hash. executeSettingLicenseUid chooses where to
 * enter the chain. Failures go through _onFailedMessage, which may show a message and then calls
 * the optional onFailed callback.
 */
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Util;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.IsolatedStorage;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace TORVATRA.Player.Silverlight.Model.WebAPI
{

    public class GetLicenseUIDOpenApiModel
    {

        /// <summary>
        /// Holds the form body. executeOpenApi must set it before the request starts, because
        /// GetRequestStreamCallback writes whatever it holds at that moment.
        /// </summary>
        private string _parameterText = null;
        private static Logger log = new Logger(typeof(GetLicenseUIDOpenApiModel));
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.UI, MinorCode.COMMUNICATION, ProcessType.LOGINEKYC);

        private MainViewModel _mainViewModel;
        private LoginViewModel _loginViewModel;
        private Action<LicenseInfo> _onSuccess;
        private Action<string, int> _onFailed;

        /// <summary>
        /// Only mainViewModel is required. Without a loginViewModel, executeOpenApi sends an empty
        /// ID and password, and executeSettingLicenseUid goes straight to getLicenseUID.
        /// </summary>
        public GetLicenseUIDOpenApiModel(MainViewModel mainViewModel,
            LoginViewModel loginViewModel = null,
            Action<LicenseInfo> onSuccess = null,
            Action<string, int> onFailed = null) // Action(Message, ErrorCode)
        {
            if (mainViewModel == null)
            {
                throw new ArgumentNullAssert("GetLicenseUIDOpenApiModel", 0, _errorType);
            }
            this._mainViewModel = mainViewModel;
            this._loginViewModel = loginViewModel;
            this._onSuccess = onSuccess;
            this._onFailed = onFailed;
        }

        protected bool IsSSL
        {
            get
            {
                // True unless IsDevelopment is true, so any other value selects SSL.
                return (EvteNorSettings.getInstance().IsDevelopment == true ? false : true);
            }
        }

        private static string DecryptStringFromBytes_Aes(byte[] cipherText, byte[] Key, byte[] IV)
        {
            // Each argument must be non-null and non-empty; all three checks throw the same
            // ArgumentNullAssert.
            if (cipherText == null || cipherText.Length <= 0)
            {
                throw new ArgumentNullAssert("GetLicenseUIDOpenApiModel", 0, _errorType);
            }
            if (Key == null || Key.Length <= 0)
            {
                throw new ArgumentNullAssert("GetLicenseUIDOpenApiModel", 0, _errorType);
            }
            if (IV == null || IV.Length <= 0)
            {
                throw new ArgumentNullAssert("GetLicenseUIDOpenApiModel", 0, _errorType);
            }

            string plaintext = null;

            // AesManaged defaults to CBC mode with PKCS7 padding, and the StreamReader reads the
            // decrypted bytes as UTF-8 text by default. A wrong key or IV normally fails with a
            // padding CryptographicException.
            using (AesManaged aesAlg = new AesManaged())
            {
                aesAlg.Key = Key;
                aesAlg.IV = IV;

                ICryptoTransform decryptor = aesAlg.CreateDecryptor(aesAlg.Key, aesAlg.IV);
                using (MemoryStream msDecrypt = new MemoryStream(cipherText))
                {
                    using (CryptoStream csDecrypt = new CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read))
                    {
                        using (StreamReader srDecrypt = new StreamReader(csDecrypt))
                        {
                            plaintext = srDecrypt.ReadToEnd();
                        }
                    }
                }
            }
            return plaintext;
        }

        private string DecryptAppID(string id1, string id2, string id3)
        {
            try
            {
                // idx is the first run of digits in id2; with no digits the match value is empty
                // and int.Parse throws. The slice starts 16 - idx characters into id1, is
                // id1.Length - 16 long, and so ends idx characters before the end. For a
                // 112-character id1 and idx 4, it takes characters 12 to 107: 96 hex characters,
                // which become 48 bytes.
                int idx = int.Parse(Regex.Match(id2, @"\d+").Value);
                string cipher = id1.Substring(16 - idx, id1.Length - 16);
                byte[] cipherBytes = HexToBytes(cipher);

                log.Debug("hex = " + cipher);

                // The first 16 bytes are the IV and the rest the ciphertext, e.g. 48 bytes give 32
                // bytes of ciphertext. With 16 bytes or fewer the ciphertext is empty, and the
                // decrypt helper rejects it.
                byte[] IV = cipherBytes.Take(16).ToArray();
                byte[] cipherText = cipherBytes.Skip(16).ToArray();

                string licenseUID = EvteNorSettings.getInstance().LicenseUid;
                // The key is the first 16 characters of the stored LicenseUid as UTF-8, which is
                // 16 bytes when the characters are single-byte. A null or shorter LicenseUid
                // throws here.
                string key = licenseUID.Substring(0, 16);

                byte[] Key = Encoding.UTF8.GetBytes(key);

                string ret = DecryptStringFromBytes_Aes(cipherText, Key, IV);

                log.Debug("appID = " + ret);

                return ret;
            } catch (Exception e)
            {
                // Any failure, including bad hex or a wrong key, is rethrown as a CommonError,
                // which the catch in _successAppIdAction reports.
                log.Error("AppID復号化失敗", e);
                throw new CommonError("AppID復号エラー", e, _errorType, CommonType.XMLPARSE);
            }
        }


        private void _successLicenseUIDAction(String response)
        {
            try
            {
                int errorCode = 0;
                XElement root = XElement.Parse(response);
                // An error reply clears AppId, so a later executeSettingLicenseUid with a login
                // view model goes back through executeOpenApi.
                if (XmlStrings.Root.ERROR.ConvertXName() == root.Name) // エラー発生
                {
                    EvteNorSettings.getInstance().AppId = "";
                    errorCode = XMLUtil.getIntValue(root, XmlStrings.Node.CODE);
                    log.Error("LicenseUID API エラー:" + (errorCode));
                    // A positive code reaches onFailed without an on-screen message; zero or
                    // negative codes are also shown to the user.
                    if (errorCode > 0) {
                        _onFailedMessage(_mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode + errorCode, 
                        errorCode, new CommonError("LicenseUID API", _errorType, CommonType.PARTS_CHECKSUM), false);
                    }		
                    else {
                        _onFailedMessage(_mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode + errorCode, 
                        errorCode, new CommonError("LicenseUID API", _errorType, CommonType.PARTS_CHECKSUM));
                    }		
                    return;
                }
                // A missing uid element throws NullReferenceException, which the catch below
                // handles.
                String uid = root.Element("uid").Value;
                // executeSettingLicenseUid compares this value with LicenseUid to decide whether
                // registration is needed again.
                EvteNorSettings.getInstance().CurrentLicenseUid = uid;

                var _apiUri = (_mainViewModel.WebServerSettings.IsDevelopment == true) ? _mainViewModel.WebServerSettings.WebAPIHTTPUri : _mainViewModel.WebServerSettings.WebAPIHTTPSUri;
                var urlString = _apiUri.Scheme + ":" + "//" + _apiUri.Host;

                if (HttpRequestUtil.Cookie == null)
                {
                    HttpRequestUtil.Cookie = new CookieContainer();
                }
                // The cookie is scoped to the scheme and host of the API URI, so later
                // HttpRequestUtil requests to that host carry the UID. The shared container is
                // created on first use.
                HttpRequestUtil.Cookie.Add(new Uri(urlString), new Cookie(XmlStrings.Root.LICENSEUID.ConvertString(), uid));

                // AccessID作成
                // 算出に用いる文字列はLiceseUidとappIDを連結する；順は先にLicenseUid

                SHA256 sha256 = new SHA256Managed();
                // Hashes the uid from the reply followed by the stored AppId. BitConverter yields
                // dash-separated byte pairs; removing the dashes and lowercasing gives 64 hex
                // characters. That string is the aid that GetInitParamsModel sends.
                String appId = EvteNorSettings.getInstance().AppId;
                byte[] byteSourceText = Encoding.UTF8.GetBytes(uid + appId);
                byte[] byteResult = sha256.ComputeHash(byteSourceText);
                string ret = BitConverter.ToString(byteResult);
                ret = ret.Replace("-", "").ToLower();

                EvteNorSettings.getInstance().AccessID = ret;

                if (_onSuccess != null)
                {
                    // onSuccess receives null; no LicenseInfo is built here.
                    _onSuccess.Invoke(null);
                }
            }
            catch (Exception e)
            {
                EvteNorSettings.getInstance().AppId = "";
                log.Error("LicenseUid解析失敗", e);
                _onFailedMessage(_mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode, 0, new CommonError("LicenseUid API", e, _errorType, CommonType.XMLPARSE));
            }
        }

        /// <summary>
        /// A transport failure only clears AppId; no message is shown and onFailed is not called.
        /// </summary>
        private void _failedLicenseUIDAction(String response)
        {
            EvteNorSettings.getInstance().AppId = "";
        }

        public void getLicenseUID(string appId)
        {
            IDictionary<string, string> postData = new Dictionary<string, string>();

            // Every request carries this action, a fixed pid value and the stored LicenseUid.
            postData["action"] = "licenseuid";
            postData["pid"] = "dumy";
            postData["licenseUID"] = EvteNorSettings.getInstance().LicenseUid;

            // AccessID作成
            if (string.IsNullOrEmpty(postData["licenseUID"]))
            {
                // With no stored LicenseUid, the request carries del=1 and no aid. Otherwise aid
                // is the SHA-256 hex of LicenseUid followed by appId, formatted the same way as
                // AccessID.
                postData["del"] = "1";
            }
            else
            {
                SHA256 sha256 = new SHA256Managed();
                byte[] byteSourceText = Encoding.UTF8.GetBytes(postData["licenseUID"] + appId);
                byte[] byteResult = sha256.ComputeHash(byteSourceText);
                string res = BitConverter.ToString(byteResult);
                res = res.Replace("-", "").ToLower();
                postData["aid"] = res;
            }

            // The development flag picks the HTTP or HTTPS API URI, and _successLicenseUIDAction
            // uses the same rule for its cookie.
            var _apiUri = (_mainViewModel.WebServerSettings.IsDevelopment == true) ? _mainViewModel.WebServerSettings.WebAPIHTTPUri : _mainViewModel.WebServerSettings.WebAPIHTTPSUri;
            HttpRequestUtil.request(_apiUri, _successLicenseUIDAction, _failedLicenseUIDAction, postData);
        }

		private void _successAppIdAction(String response)
		{
			String appid = "";
            int errorCode = 0;

			try
			{
				XElement root = XElement.Parse(response);
				if (XmlStrings.Root.ERROR.ConvertXName() == root.Name) // エラー発生
				{
                    // An error reply reports the missing-account message with no CommonError and
                    // returns before AppId changes.
                    errorCode = XMLUtil.getIntValue(root, XmlStrings.Node.CODE);
                    log.Error("publish appid API エラー:" + (errorCode));
				    _onFailedMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_MissingAccount, errorCode, null);
				    return;
				}

				//暗号化済み文字列をbase64でデコード、そしてdecodedByteからstringに変換しDecryptAppIDで復号化処理
				byte[] decodedByte1 = Convert.FromBase64String(root.Element("id1").Value);
				String id1 = Encoding.UTF8.GetString(decodedByte1, 0, decodedByte1.Length);

				byte[] decodedByte2 = Convert.FromBase64String(root.Element("id2").Value);
				String id2 = Encoding.UTF8.GetString(decodedByte2, 0, decodedByte2.Length);

				byte[] decodedByte3 = Convert.FromBase64String(root.Element("id3").Value);
				String id3 = Encoding.UTF8.GetString(decodedByte3, 0, decodedByte3.Length);

				appid = DecryptAppID(id1, id2, id3);
			}
			catch (Exception e)
			{
				log.Error("publish appid API パースエラー", e);
                _onFailedMessage(_mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode, 0, new CommonError("publish appid API", e, _errorType, CommonType.XMLPARSE));
				return;
			}

			// AppId is stored only after decryption succeeds and is then used right away for the
			// license UID request.
			EvteNorSettings.getInstance().AppId = appid;

			getLicenseUID(appid);
		}

		private void _failedAppIdAction(String response)
		{
            _onFailedMessage(_mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode, 0, new CommonError("OpenAPI Error.", _errorType, CommonType.OTHER_URL_ERROR));
		}

		private static byte[] HexToBytes(string hex)
		{
			// Each pair of characters becomes one byte, e.g. "0A1F" gives 0x0A and 0x1F. An odd
			// trailing character is dropped, and non-hex text throws FormatException.
			return Enumerable.Range(0, hex.Length / 2).Select(i => Convert.ToByte(hex.Substring(i * 2, 2), 16)).ToArray();
		}

		private void _getAppId(string openID)
		{
			IDictionary<string, string> postData = new Dictionary<string, string>();
			// Sends the stored LicenseUid and the OpenAPI user_id as oid. The scheme follows the
			// development flag in EvteNorSettings.
			postData["licenseUID"] = EvteNorSettings.getInstance().LicenseUid;
			postData["oid"] = openID;

			var apiHost = _mainViewModel.WebServerSettings.WebAPIHost;
			var scheme = (EvteNorSettings.getInstance().IsDevelopment == true) ? "http" : "https";
			Uri requestUri = new Uri(scheme + "://" + apiHost + "/service/digital/-/app_id/?act=publish");
			HttpRequestUtil.request(requestUri, _successAppIdAction, _failedAppIdAction, postData);
		}

		private void _successOpenApiAction(string response)
		{
            System.Json.JsonValue jsonObject = System.Json.JsonValue.Parse(response);
            System.Json.JsonValue jsonHeader = jsonObject["header"];
            System.Json.JsonValue resultCode = jsonHeader["result_code"];

            // Only a result_code whose string value is "0" counts as success. Any other code
            // reports the missing-account message with code 300 and no CommonError.
            if (((string)resultCode) == "0")
            {

                System.Json.JsonValue jsonBody = jsonObject["body"];

                String accessToken = (string)jsonBody["access_token"];

                // parse id_token
                string idToken = (string)jsonBody["id_token"];

                // The second dot-separated part of the id_token is base64url. '-' and '_' are
                // mapped back, and '=' pads the length to a multiple of 4: a 10-character payload
                // gets "==" and an 11-character one gets "=".
                string[] idTokenList = idToken.Split('.');
                string payload = idTokenList[1].Replace('-', '+').Replace('_', '/');
                if ((payload.Length % 4) > 0)
                {
                    payload += "===".Substring(0, (4 - payload.Length % 4));
                }
                byte[] decodedByte = Convert.FromBase64String(payload);
                String idTokenDecode = Encoding.UTF8.GetString(decodedByte, 0, decodedByte.Length);

                System.Json.JsonValue jsonBodyIDToken = System.Json.JsonValue.Parse(idTokenDecode);

                // id_tokenからuser_idを取得
                _getAppId((string)jsonBodyIDToken["user_id"]);
            }
            else {
                _onFailedMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_MissingAccount, 300, null);
            }
        }

		private void _failedOpenApiAction(String response, int errorCode)
		{
            // -1 marks a transport failure from the request callbacks and shows the
            // communication-error message. Any other code, including 0 for a non-OK status, is
            // appended to the login error message and added to OPENAPI_ERROR.
            if (errorCode == -1)
            {
                _onFailedMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, errorCode, new CommonError("Network Error.", _errorType, CommonType.NETWORK_ERROR, response));
            }
            else
            {
                _onFailedMessage(_mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode + errorCode, errorCode,
                    new CommonError("OpenAPI Error.", _errorType, CommonType.OPENAPI_ERROR + errorCode));
            }
		}


        private void GetRequestStreamCallback(IAsyncResult asynchronousResult)
		{
			// The request object arrives as the async state set by executeOpenApi.
			HttpWebRequest request = (HttpWebRequest)asynchronousResult.AsyncState;
			Stream postStream;
			try
			{
				postStream = request.EndGetRequestStream(asynchronousResult);
			}
			catch (Exception e)
			{
				// A server that can't be reached fails as an unanswered response does.
				_failedOpenApiAction(string.Format("Http Request failed.Message={0}", e.Message), -1);
				return;
			}

			// Writes the body prepared by executeOpenApi. The stream is disposed before
			// BeginGetResponse so the body is complete when the response is requested.
			var test_string=_parameterText;
            byte[] byteArray = ByteConvertUtil.ConvertStringToByte(test_string);

			// Write to the request stream.
			postStream.Write(byteArray, 0, byteArray.Length);
			postStream.Dispose();

			request.BeginGetResponse(new AsyncCallback(GetResponseStreamCallback), request);
        }
        private void GetResponseStreamCallback(IAsyncResult result)
		{
			String errorMsg = null;

			HttpWebRequest request = (HttpWebRequest)result.AsyncState;

			HttpWebResponse response = null;
			try
			{
				response = (HttpWebResponse)request.EndGetResponse(result);
			}
			catch (WebException we)
            {
                // A WebException carrying an HTTP response reports its status; one without a
                // response is reported with the SSL/TLS text. Both continue as code -1.
                HttpWebResponse webExceptionResponse = we.Response as HttpWebResponse;
                if (webExceptionResponse != null)
                {
                    errorMsg = string.Format("Http Request failed.Code={0}, Description={1}", webExceptionResponse.StatusCode, webExceptionResponse.StatusDescription);
                }
                else {
                    errorMsg = string.Format("Http Request failed. Description={0}", "untrusted SSL/TLS");
                }
                
            }
			catch (Exception e)
			{
				errorMsg = string.Format("Http Request failed.Message={0}", e.Message);
			}

			if (errorMsg != null)
			{
				_failedOpenApiAction(errorMsg, -1);
			}
            else if (response != null && response.StatusCode == HttpStatusCode.OK)
            {
                // Only a 200 reply is read. Errors inside _successOpenApiAction, including ones
                // from starting the app ID request, are reported as a parse error with code 0.
                StreamReader streamReader = new StreamReader(response.GetResponseStream());
                String res = streamReader.ReadToEnd();
                streamReader.Dispose();

                try
                {
                    _successOpenApiAction(res);
                }
                catch (Exception e)
                {
                    log.Error("OpenAPI パースエラー", e);
                    _onFailedMessage(_mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode, 0, new CommonError("OpenAPI", e, _errorType, CommonType.XMLPARSE));
                }
            }
            else
            {
                // A null response or a non-OK status goes through _failedOpenApiAction with code
                // 0.
                _failedOpenApiAction(response == null ? "response is null." : "response status code is not OK. code=" + response.StatusCode, 0);
			}
		}

        public void executeSettingLicenseUid() {
            // Picks where to enter the chain. No stored LicenseUid goes to getLicenseUID, which
            // then sends del=1. A LicenseUid that differs from CurrentLicenseUid is registered:
            // through the full login when a login view model exists but AppId is empty, otherwise
            // directly. Equal values do nothing.
            string appId = EvteNorSettings.getInstance().AppId;
			string currentLicenseUid = EvteNorSettings.getInstance().CurrentLicenseUid;
			string licenseUid = EvteNorSettings.getInstance().LicenseUid;

			if (string.IsNullOrEmpty(licenseUid))
			{
				getLicenseUID(appId);
			}
			else if (currentLicenseUid != licenseUid)
			{
				// ログイン中でユーザーを切り替えたばかり
				if(_loginViewModel != null)
				{
					// サーバへライセンスUIDをセットする
					if (string.IsNullOrEmpty(appId))
					{
						executeOpenApi();
					}
					else {
						getLicenseUID(appId);
                    }
                }
                else
				{
					getLicenseUID(appId);
				}
			}
		}

        public void executeOpenApi()
        {
            // IsDevelopment is copied onto the shared OpenApiSettings so the config holds the
            // current mode when OpenApiUri is read.
            var config = EvteNorSettings.getInstance().OpenApiSettings;
            config.IsDevelopment = (EvteNorSettings.getInstance().IsDevelopment == true);
            Uri requestUri = config.OpenApiUri;

			IDictionary<string, string> postData = new Dictionary<string, string>();
			string id = "";
			string password = "";
			if (_loginViewModel != null)
			{
				id = _loginViewModel.ID;
				password = _loginViewModel.Password;
			}

			// An ID containing @ is sent as email and any other ID as login_id. ID and password
			// are URL-encoded, and all pairs are joined below as key=value separated by &.
			if (id.Contains("@"))
			{
                postData["email"] = StringConvertUtil.UrlEncode(id);
			}
			else
			{
                postData["login_id"] = StringConvertUtil.UrlEncode(id);
			}
			postData["password"] = StringConvertUtil.UrlEncode(password);
			postData["grant_type"] = "password";
			postData["scope"] = "openid";

			if (postData != null && postData.Count > 0)
			{
				_parameterText = String.Join("&", postData.Select(p => String.Format("{0}={1}", p.Key, p.Value)).ToArray());
			}
			else
			{
				_parameterText = DateTime.Now.Ticks.ToString();
			}

			var webRequest = (HttpWebRequest)WebRequest.Create(requestUri);
			webRequest.Method = "POST";

			if (webRequest.Method == "POST")
			{
				webRequest.ContentType = "application/x-www-form-urlencoded";
			}

			// Basic認証
			string name_password = config.ClientId + ":" + config.ClientSercret;
			// The client ID and secret go as HTTP Basic credentials: the UTF-8 bytes of id:secret,
			// base64-encoded.
			string callbackAuth = System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(name_password));
			webRequest.Headers["Authorization"] = "Basic " + callbackAuth;

			// Only starts the request; the result arrives later through GetRequestStreamCallback
			// and then GetResponseStreamCallback.
			webRequest.BeginGetRequestStream(new AsyncCallback(GetRequestStreamCallback), webRequest);
		}

        private void _onFailedMessage(string message, int errorCode, CommonError e, bool showMessage = true)
        {
            // When showMessage is false, the on-screen message is skipped but onFailed is still
            // called.
            if (showMessage)
            {
                _mainViewModel.ShowErrorMessage(message, true, e);
            }
            if(_onFailed != null)
            {
                _onFailed.Invoke(message, errorCode);
            }
        }
    }
}
