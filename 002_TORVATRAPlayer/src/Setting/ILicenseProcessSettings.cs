using TORVATRA.Common;
using TORVATRA.Player.Data;
using System;

namespace TORVATRA.Player.Setting
{
    /// <summary>
    /// ライセンス処理を行うのに必要な設定値を保持するインターフェース
    /// </summary>
    public interface ILicenseProcessSettings
    {
        /// <summary>
        /// 再生に必要なプロパティ群へのインターフェース
        /// </summary>
        IPlayInfo PlayInfo { get; set; }

        /// <summary>
        /// CustomData
        /// </summary>
        String CustomData { get; }

        /// <summary>
        /// ライセンス取得先URI
        /// </summary>
        Uri LicenseUri { get; set; }

        /// <summary>
        /// ライセンスエラー時の動作
        /// </summary>
        /// <param name="viewModel">呼出し元</param>
        /// <param name="errorCode">処理名が入ったerrorコード</param>
        /// <param name="appendErrorCode">付加errorコード</param>
        void LicenseErrorBehavior(ViewModelBase viewModel, int errorCode, int appendErrorCode = 0);
    }
}
