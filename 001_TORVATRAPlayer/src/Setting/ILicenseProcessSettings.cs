using System;

using TORVATRA.Player.Data;
using TORVATRA.Common;

namespace TORVATRA.Player.Setting
{
    /// <summary>
    /// ＰＬＡＹＥＲライセンス取得処理のインターフェース
    /// </summary>
    public interface ILicenseProcessSettings
    {
        /// <summary>
        /// 再生情報オブジェクトを取得
        /// </summary>
        IPlayInfo PlayInfo { get; set; }

        /// <summary>
        /// カスタムデータを取得
        /// </summary>
        String CustomData { get; }

        /// <summary>
        /// ライセンス取得URLを取得
        /// </summary>
        Uri LicenseUri { get; set; }

        /// <summary>
        /// リクエストレスポンスの結果を受けて
        /// ビジネスロジックのエラー処理を実行する
        /// </summary>
        void LicenseErrorBehavior(ViewModelBase viewModel, int errorCode, int appendErrorCode = 0);
    }
}
