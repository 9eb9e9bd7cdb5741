using System;

namespace TORVATRA.Player.Settings
{
    /// <summary>
    /// APIの URI の指定型について
    /// </summary>
    public enum ActionSettingType
    {
        /// <summary>
        /// ActionをURLのパスとして付け加えるやり方
        /// </summary>
        URL,

        /// <summary>
        /// Actionをパラメータとして付け加えるやり方
        /// </summary>
        PARAM,

        /// <summary>
        /// ブラウザ版のサーバ：ActionをURLのパスとして付け加える
        /// </summary>
        Browser = URL,
    }      

    /// <summary>
    /// Webサーバ情報
    /// 設定値はWebInitUri（src=）とPCの　{windows} \System32\drivers\etc\hostsで決定される
    /// </summary>
    public interface IWebServerSettings 
    {
        /// <summary>
        /// WebAPIを叩くドメイン
        /// </summary>
        String WebAPIHost { get; set; }

        /// <summary>
        /// WebAPIを叩くパス
        /// </summary>
        String WebAPIPath { get; }

        /// <summary>
        /// HTTPでのWebAPIを叩くUriです
        /// </summary>
        Uri WebAPIHTTPUri { get; }

        /// <summary>
        /// HTTPSでのWebAPIを叩くUriです
        /// </summary>
        Uri WebAPIHTTPSUri { get; }

        /// <summary>
        /// どのようにActionを指定するかを取得します
        /// </summary>
        ActionSettingType ActionSettingType { get; }

        /// <summary>
        /// デベロップかどうかを取得
        /// </summary>
        bool IsDevelopment { set; get; }

        /// <summary>
        /// アプリケーションタイプコードの取得です。
        /// 6:自社
        /// 7:他社提供コラボレーション
        /// 8:テスト（簡略化）
        /// 9:テスト（フル）
        /// 5:未知？
        /// </summary>
        String ApplicationType { get; }
    }
}
