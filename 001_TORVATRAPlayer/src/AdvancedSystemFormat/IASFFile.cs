namespace TORVATRA.Player.AdvancedSystemFormat
{
    /// <summary>
    /// ASFオブジェクトの集合であるＡＳＦファイルのインターフェース
    /// </summary>
    public interface IASFFile
    {
        /// <summary>
        /// コンテンツＩＤ
        /// </summary>
        string CID
        {
            get;
        }

        /// <summary>
        /// ライセンスサーバＵＲＩ
        /// </summary>
        string LicenseServerUri
        {
            get;
        }

        /// <summary>
        /// Description of the ASF file.
        /// </summary>
        string Description
        {
            get;
        }
    }
}
