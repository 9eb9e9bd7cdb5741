/*
 * Builds the live-stream playlist from a playlist XML string. Every "item" element, at any depth,
 * becomes a LODLivePlaylistItem. An item whose ProductID matches one already added is skipped, so
 * the first occurrence wins. A CommonError thrown while building items passes through with its own
 * code; any other failure, including malformed XML, is wrapped as XmlParseError.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using TORVATRA.Log;

namespace TORVATRA.Player.Data.WWW
{
    /// <summary>
    /// AKB48グループ LOD Live用プレイリストクラス
    /// </summary>
    public class LODLivePlaylist : IPlaylist
    {
        private static Logger log = new Logger(typeof(LODLivePlaylist));
        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.WWW, TORVATRA.Error.MinorCode.AKB48GroupLODLive, TORVATRA.Error.ProcessType.CreatePlaylist);

        /// <summary>
        /// XML文字列パース
        /// </summary>
        /// <param name="text">開局情報XML文字列</param>
        /// <exception cref="TORVATRA.Error.ArgumentNullAssert">
        /// text is null.
        /// </exception>
        /// <exception cref="TORVATRA.Error.ArgumentEmptyAssert">
        /// text is empty.
        /// </exception>
        public LODLivePlaylist(string text)
        {
            if (text == null) { throw new Error.ArgumentNullAssert("text", 0, _errorType); }
            if (String.IsNullOrWhiteSpace(text)) { throw new Error.ArgumentEmptyAssert("text", 0, _errorType); }

            // Created before parsing, so Item is never null.
            this.Item = new ObservableCollection<IPlaylistItem>();

            log.Debug("AKB48グループ LOD LiveプレイリストXML追加開始");            

            try
            {
                XElement request = XElement.Parse(text);
                if (request == null)
                {
                    throw new Error.CommonError("XMLElement is nothing.", _errorType, Error.CommonType.XmlRootNothing);
                }

                IEnumerable<XElement> querys = from n in request.Descendants("item") select n;

                foreach (XElement n in querys)
                {
                    LODLivePlaylistItem item = new LODLivePlaylistItem(this, n);
                    // Every entry in Item comes from this loop, so the cast to LODLivePlaylistItem
                    // always holds. With pids "A", "B", "A" the list ends as A, B, and each check
                    // scans the whole list.
                    if ( ! this.Item.Any(existing => ((LODLivePlaylistItem)existing).ProductID == item.ProductID) )
                    { 
                        this.Item.Add(item);
                    }
                }
            }
            catch (Error.CommonError)
            {
                // Rethrown unchanged so the position-based error number computed by
                // LODLivePlaylistItem is kept.
                throw;
            }
            catch (Exception e)
            {
                throw new Error.CommonError("XML parse error.", e, _errorType, Error.CommonType.XmlParseError);
            }

            log.Debug("AKB48グループ LOD LiveプレイリストXML追加終了");            
        }

        /// <summary>
        /// プレイリストの再生コンテンツ一覧
        /// </summary>
        public IList<IPlaylistItem> Item{ get; private set; }

        /// <summary>
        /// プレイリスト名
        /// </summary>
        public string Name { get { return "LODLive"; } }
    }
}
