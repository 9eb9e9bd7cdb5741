/*
 * Holds the token endpoint settings in one eagerly created instance. The endpoint is rebuilt on
 * each read from the current WebServerSettings host, so a host change there shows up here.
 */
using System;
using TORVATRA.Player.Silverlight.Settings;

namespace TORVATRA.Player.Silverlight.RenmeVo.Settings
{
    /// <summary>
    /// RenmeVo のログイン（OpenAPI）設定。クライアントの資格情報は出荷時の仮の値で、サーバーは受け付けません。
    /// </summary>
    public class OpenApiSettings : IOpenApiSettings
    {
        private static readonly OpenApiSettings instance = new OpenApiSettings();

        public static OpenApiSettings getInstance()
        {
            return instance;
        }

        private OpenApiSettings() { }

        /// <summary>トークンを発行する、ストアのホストのアドレス</summary>
        public Uri OpenApiUri
        {
            // This class's own IsDevelopment, not the one on WebServerSettings, decides between
            // http and https.
            get { return new Uri((IsDevelopment ? "http://" : "https://") + WebServerSettings.getInstance().WebAPIHost + "/openapi/token"); }
        }

        public bool IsDevelopment { get; set; }

        public string ClientId { get { return "CLIENT-ID-PLACEHOLDER"; } }

        public string ClientSercret { get { return "CLIENT-SECRET-PLACEHOLDER"; } }
    }
}
