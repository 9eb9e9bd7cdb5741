/*
 * Sends an HTTP request and passes the response body text to a success or a failure callback.
 * Parameters are URL-encoded as key=value pairs joined with &, sent as a form body for POST and
 * appended to the query for any other method. The response arrives through BeginGetResponse, so
 * the callbacks run on the thread that completes it, not on the caller's thread. When Cookie is
 * set, every request shares it, so cookies carry over between calls.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;

namespace TORVATRA.Util
{
    /// <summary>
    /// WebAPIへの非同期HTTPリクエスト。応答本文を成功・失敗のコールバックへ渡します。
    /// </summary>
    public static class HttpRequestUtil
    {
        /// <summary>全リクエストで共有するクッキー</summary>
        public static CookieContainer Cookie { get; set; }

        /// <summary>
        /// リクエストを送信します。パラメータは POST では本文、それ以外ではクエリとして送ります。
        /// 失敗時はエラー応答の本文（無ければ例外メッセージ）を渡します。
        /// </summary>
        public static void request(Uri uri, Action<string> success, Action<string> failed,
            IDictionary<string, string> parameters = null, string method = "POST")
        {
            // For example, a="1 2" and b=null give "a=1%202&b="; null values are sent as empty.
            string query = parameters == null ? "" : string.Join("&",
                parameters.Select(p => Uri.EscapeDataString(p.Key) + "=" + Uri.EscapeDataString(p.Value ?? "")));
            // The method is compared without regard to case; GET or any other non-POST method puts
            // the parameters in the URL.
            bool isPost = "POST".Equals(method, StringComparison.OrdinalIgnoreCase);
            if (!isPost && query.Length > 0)
            {
                // Joined with "?" when the URI has no query yet, and with "&" otherwise.
                uri = new Uri(uri.AbsoluteUri + (string.IsNullOrEmpty(uri.Query) ? "?" : "&") + query);
            }

            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(uri);
            request.Method = method;
            if (Cookie != null) { request.CookieContainer = Cookie; }

            try
            {
                if (isPost)
                {
                    byte[] body = Encoding.UTF8.GetBytes(query);
                    request.ContentType = "application/x-www-form-urlencoded";
                    request.ContentLength = body.Length;
                    // The body is written before the response is requested.
                    using (Stream stream = request.GetRequestStream()) { stream.Write(body, 0, body.Length); }
                }
                // The callback keeps the request object, because EndGetResponse must be called on
                // it.
                request.BeginGetResponse(result => Respond(request, result, success, failed), null);
            }
            catch (WebException e)
            {
                // Only a WebException is caught here, and its message goes to the failure
                // callback.
                failed(e.Message);
            }
        }

        private static void Respond(HttpWebRequest request, IAsyncResult result, Action<string> success, Action<string> failed)
        {
            string text;
            try
            {
                using (WebResponse response = request.EndGetResponse(result)) { text = ReadText(response); }
            }
            catch (WebException e)
            {
                // An error response's own body, such as a server's error text, is read when there
                // is one.
                text = e.Response == null ? "" : ReadText(e.Response);
                // A blank error body falls back to the exception message.
                failed(string.IsNullOrWhiteSpace(text) ? e.Message : text);
                // Returns so success is not called as well.
                return;
            }
            // Called outside the try, so an exception thrown by the success callback is never
            // reported as a failed request.
            success(text);
        }

        private static string ReadText(WebResponse response)
        {
            // Always decoded as UTF-8, whatever charset the response declares.
            using (StreamReader reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8)) { return reader.ReadToEnd(); }
        }
    }
}
