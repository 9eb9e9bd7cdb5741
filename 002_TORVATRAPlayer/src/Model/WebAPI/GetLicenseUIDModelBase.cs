/*
 * Builds the request parameters for the "dl" action, using either a license key or a login's ID
 * and password. The base class reads them through Parameters. A key that is not blank wins, and
 * the login's values are used only when the key is blank. IsSSL and Succsess stay abstract, for a
 * concrete subclass to supply.
 */
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Model.ControlAPI;
using TORVATRA.Player.Settings;
using System;
using System.Collections.Generic;

namespace TORVATRA.Player.Model.WebAPI
{
    /// <summary>
    /// ライセンスを取得するモデルの基底クラス
    /// </summary>
    public abstract class GetLicenseUIDModelBase : AbstractWebAPIModel
    {
        /// <summary>
        /// ロガー
        /// </summary>
        private static Logger log = new Logger(typeof(GetLicenseUIDModelBase));
        /// <summary>
        /// エラー時に付与する情報
        /// </summary>
        private static ErrorCodesAndType _errorType =
            new ErrorCodesAndType(MajorCode.ModelError, MinorCode.ModelPreconditionNotSatisfied, ProcessType.GetLicenseUIDModelBaseInit);

        /// <summary>
        /// パラメタ
        /// </summary>
        IDictionary<String, String> parameters = new Dictionary<string, string>();

        /// <summary>
        /// コンストラクタ
        /// ライセンスキーがあればそれを、なければログイン情報をパラメタにする
        /// </summary>
        /// <param name="webServerSettings"></param>
        /// <param name="loginModel"></param>
        /// <param name="licenseKey"></param>
        public GetLicenseUIDModelBase(IWebServerSettings webServerSettings, LoginModelBase loginModel, String licenseKey)
            : base(webServerSettings)
        {
            // Fails only when both sources are missing: a null login together with a null, empty
            // or whitespace key.
            if (loginModel == null && string.IsNullOrWhiteSpace(licenseKey))
                throw new ArgumentNullAssert("arguments are null or empty.", 0, _errorType);


            if (!string.IsNullOrWhiteSpace(licenseKey))
            {
                parameters.Add("license_key", licenseKey);
            }
            else
            {
                // The ID and password are read once, here. Later edits on the login model do not
                // reach the request, and a login passed alongside a usable key is ignored.
                parameters.Add("id", loginModel.ID);
                parameters.Add("pass", loginModel.Password);
            }
        }
        /// <summary>
        /// アクション名
        /// </summary>
        protected override String ActionName
        {
            get
            {
                return "dl";
            }
        }
        /// <summary>
        /// パラメタセット
        /// </summary>
        protected override IDictionary<String, String> Parameters
        {
            get
            {
                // Returns the same dictionary on every call. execute copies it before adding
                // "action", so it keeps only the entries set in the constructor.
                return parameters;
            }
        }

        public override String WebAPIName
        {
            get
            {
                return "ログイン情報取得";
            }
        }
    }
}
