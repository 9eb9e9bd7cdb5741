using System;

namespace TORVATRA.Player.Settings
{
    /// <summary>
    /// サーバ設定周り
    /// </summary>
    public interface IWebServerSettings
    {
        /// <summary>
        /// ホスト名
        /// </summary>
        String WebAPIHost { get; set; }
        /// <summary>
        /// パス
        /// </summary>
        String WebAPIPath { get; }
        /// <summary>
        /// WebAPIのURI
        /// </summary>
        Uri WebAPIHTTPUri { get; }
        /// <summary>
        /// WebAPIのSSL URI
        /// </summary>
        Uri WebAPIHTTPSUri { get; }
        /// <summary>
        /// Actionの付け方
        /// </summary>
        ActionSettingType ActionSettingType { get; }
        /// <summary>
        /// 開発環境かどうか
        /// </summary>
        Boolean IsDevelopment { get; set; }
        /// <summary>
        /// アプリケーション種別
        /// </summary>
        String ApplicationType { get; }
    }
}
