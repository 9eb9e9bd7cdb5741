/*
 * One performance entry of the live playlist, read from an "item" XML element: shop, index, name,
 * product ID, category, stage and default camera number. A position counter tracks which field is
 * being read, so any failure is reported with a code that identifies that field.
 * getLODLiveStageInfoRequestParameter later turns the item into request parameters for its stage
 * info, leaving out fields held as -1 and a time setting of zero. PlayInfo is not filled here.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Xml.Linq;
using TORVATRA.Log;
using TORVATRA.Util;

namespace TORVATRA.Player.Data.WWW
{
    /// <summary>
    /// AKB48グループ LOD Live用プレイリスト情報。
    /// </summary>
    /// <remarks>
    /// プレイリスト中で現在選択され、再生される項目の情報
    /// </remarks>
    public class LODLivePlaylistItem : IPlaylistItem
    {
        /// <summary>
        /// Same 20-character limit as the local items; longer names are cut and get "...".
        /// </summary>
        static readonly int DEFINE_OMIT_TITLE_LETTER = 20;

        private static Logger log = new Logger(typeof(LODLivePlaylistItem));
        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.WWW, TORVATRA.Error.MinorCode.AKB48GroupLODLive, TORVATRA.Error.ProcessType.CreatePlaylistItem);

        /// <summary>
        /// LOD Live用プレイリストアイテムコンストラクタ
        /// </summary>
        /// <param name="parent">親プレイリスト</param>
        /// <param name="item">プレイリストアイテムXML</param>
        /// <exception cref="TORVATRA.Error.ArgumentNullAssert">
        /// parent or item is null.
        /// </exception>
        public LODLivePlaylistItem(IPlaylist parent, XElement item)
        {
            if (parent == null) { throw new Error.ArgumentNullAssert("parent", 0, _errorType); }
            if (item == null) { throw new Error.ArgumentNullAssert("item", 1, _errorType); }

            this.Parent = parent;

            // posNum names the field being read: 2 shop, 3 index, 4 name, 5 short name, 6 pid, 7
            // category, 8 stage, 9 camno.
            int posNum = 2;
            try
            {
                this.Shop = XMLUtil.getValue(item, "shop", true);
                posNum++;

                int index = XMLUtil.getIntValue(item, "index", false);
                // A result of -1 is taken as no index and stored as 0.
                if (index == -1)
                {
                    index = 0;
                }
                this.Index = index;
                posNum++;

                string name = XMLUtil.getValue(item, "name", false);

                // 「name」が空でない時のみ処理を実行
                if (!String.IsNullOrWhiteSpace(name))
                {
                    // Names are URL-decoded; an empty or blank name leaves Name and ShortName
                    // null.
                    this.Name = TORVATRA.Util.StringConvertUtil.UrlDecode(name);
                    posNum++;
                    this.ShortName = this.Name;
                    if (this.ShortName.Length > DEFINE_OMIT_TITLE_LETTER)
                    {
                        this.ShortName = this.ShortName.Substring(0, DEFINE_OMIT_TITLE_LETTER) + "...";
                    }
                    posNum++;
                }
                else
                {
                    // Skips the two positions the name branch would have used, so pid is read at 6
                    // on both paths.
                    posNum += 2;
                }
                this.ProductID = XMLUtil.getValue(item, "pid", true);
                posNum++;
                this.Category = XMLUtil.getValue(item, "category", true);
                posNum++;

                // Unlike index, a -1 for stage or camera number is stored as is; the request
                // builder below leaves such fields out.
                int stage = XMLUtil.getIntValue(item, "stage", false);

                this.Stage = stage; posNum++;

                int camerano = XMLUtil.getIntValue(item, "camno", false);
                this.CameraNo = camerano; posNum++;

            }
            catch (Error.CommonError e)
            {
                // The inner code keeps its last two digits and gains the position as hundreds; a
                // failure on "pid" (6) with inner ErrorNumber 1203 becomes 603.
                throw new Error.CommonError(e.Message, _errorType, posNum * 100 + e.ErrorNumber % 100);
            }
            catch (Exception e)
            {
                // Any other failure is reported as XmlValueError at the same position.
                throw new Error.ParameterException("XMLValue", posNum, e, _errorType, Error.CommonType.XmlValueError);
            }

            log.Debug("AKB48グループ LOD Live用 プレイリストアイテムXML");
            log.Debug("index    :" + this.Index);
            log.Debug("name     :" + this.Name);
            log.Debug("pid      :" + this.ProductID);
            log.Debug("shop     :" + this.Shop);
            log.Debug("Category :" + this.Category);
            log.Debug("Stage    :" + this.Stage);
            log.Debug("CameraNo :" + this.CameraNo);

        }

        /// <summary>
        /// 公演ID（取得不可の場合は 0）
        /// </summary>
        public int Index { get; private set; }

        /// <summary>
        /// 公演名
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// 短縮公演名
        /// </summary>
        public string ShortName { get; private set; }

        /// <summary>
        /// 公演商品ID
        /// </summary>
        public string ProductID { get; private set; }

        /// <summary>
        /// shop
        /// </summary>
        public string Shop { get; private set; }

        /// <summary>
        /// カテゴリー
        /// </summary>
        public string Category { get; private set; }

        /// <summary>
        /// ステージ
        /// </summary>
        public int Stage { get; private set; }

        /// <summary>
        /// デフォルトカメラ番号
        /// </summary>
        public int CameraNo { get; private set; }

        #region implements method
        /// <summary>
        /// 再生情報を取得する。
        /// </summary>
        public IPlayInfo PlayInfo { get; set; }

        /// <summary>
        /// 再生可能状況を取得･設定する（LOD Liveは常に再生可能）
        /// </summary>
        public bool IsPlay { get { return true; } set { } }

        /// <summary>
        /// 親プレイリスト
        /// </summary>
        public IPlaylist Parent { get; private set; }
        #endregion

        //  /playListを受け取っての処理
        public IDictionary<string, string> getLODLiveStageInfoRequestParameter()
        {
            // Builds the stage-info request parameters from this item's fields; the keys are
            // distinct, so none of the Add calls can collide.
            IDictionary<string, string> Parameter = new Dictionary<string, string>();

            Parameter.Add("pid", this.ProductID);
            // -1 means no stage, so the key is omitted; camno below follows the same rule.
            if (this.Stage != -1)
            {
                Parameter.Add("stage", this.Stage.ToString());
            }
            Parameter.Add("shop", this.Shop);

            // Time comes from the global settings singleton, not from the item, and 0 leaves it
            // out. For example, Stage -1, CameraNo 2 and Time 0 give pid, shop and camno=2.
            int time = Settings.InitParams.getInstance().Time;
            if (time != 0)
            {
                Parameter.Add("time", time.ToString());
            }
            if (this.CameraNo != -1)
            {
                Parameter.Add("camno", this.CameraNo.ToString());
            }

            return Parameter;
        }
    }
}
