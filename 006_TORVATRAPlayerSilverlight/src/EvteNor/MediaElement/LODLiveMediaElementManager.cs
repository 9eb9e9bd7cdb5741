/*
 * Sets up playback analytics when a live stream's URL is selected, then hands over to the base
 * media manager. The constructor keeps the initialisation parameter as a smooth streaming media
 * element. On each URL change the selected play URL is matched against a live-channel pattern. On
 * a match, the captured channel code picks a per-channel analytics configuration, and the
 * analytics helper is pointed at that element and given a player name. The base URL change runs in
 * every case.
 */
using TORVATRA.Log;
using TORVATRA.Player.Silverlight.Model.WebAPI;
using TORVATRA.Player.Silverlight.MediaElement;
using TORVATRA.Player.Silverlight.ViewModel;
using Microsoft.Web.Media.SmoothStreaming;
using org.OpenVideoPlayer;
using System;
using System.Text.RegularExpressions;

namespace TORVATRA.Player.Silverlight.EvteNor.MediaElement
{
    /// <summary>
    /// LODLive用メディア要素マネージャクラス
    /// </summary>
    public class LODLiveMediaElementManager : MediaElementManager
    {
        /// <summary>
        /// ロガー
        /// </summary>
        private static Logger log = new Logger(typeof(LODLiveMediaElementManager));

        /// <summary>
        /// SSSメディア要素読み出し
        /// </summary>
        private SmoothStreamingMediaElement Element { get; set; }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="mainViewModel">メインビューモデル</param>
        /// <param name="parameter">メディア要素マネージャ初期化引数</param>
        public LODLiveMediaElementManager(MainViewModel mainViewModel, object parameter) :
            base(mainViewModel, parameter)
        {
            // The 'as' cast leaves Element null when the parameter is not a smooth streaming media
            // element, and that null is what gets passed to the analytics helper below.
            this.Element = parameter as SmoothStreamingMediaElement;
        }

        /// <summary>
        /// 再生用URLでメディアを設定する
        /// ライブ配信のURLの場合はチャンネルごとのMediaAnalyticsを設定する
        /// </summary>
        public override void ChangePlayUrl()
        {
            // MediaAnalytics
            string LIVE_URL_PATTERN = @"live(akb|ske|nmb|hkt)48hd";
            // The pattern has one capture group, the channel code between the fixed prefix and
            // suffix. Any URL containing that text matches, wherever it appears in the URL.
            Regex regex = new Regex(LIVE_URL_PATTERN);
            Match match = regex.Match(base.PlayInfo.SelectPlayUri.Url.ToString());
            log.Error(base.PlayInfo.SelectPlayUri.Url.ToString());
            log.Error(match.Success ? "true" : "false");
            if (match.Success)
            {
                // The captured code is upper-cased and appended to the configuration file name, so
                // each channel loads its own analytics configuration file.
                string chanelName = match.Groups[1].Value.ToUpper();  // AKB/SKE/NMB/HKT
                // Get a configuration file reference

                // MediaAnalyticsに必要なプレイヤ情報を格納する
                // chanelName部分にAKB/SKE/NMB/HKTの何れか(現状)
                // (規則的ではないので、MediaAnalyticsHelper.LoadMediaAnalyticsの引数にURLを直接指定する)
                MediaAnalyticsHelper.LoadMediaAnalytics(
                    new Uri("http://79423.analytics.edgesuite.net/SL/archv2/plugins/SSMEv1.5.938.90/MediaAnalytics.xap"),
                    new Uri("http://www.analytics-config.example/_xap/AnalyticsConfiguration" + chanelName + ".xml"));

                //MediaElementの設定
                MediaAnalyticsHelper.AssignMediaElement(this.Element, false, true, "Starting new session");

                //データオブジェクトの場所に格納する
                MediaAnalyticsHelper.SetData("playerName", "ExpEncoder3Player");
            }
            // The base URL change runs after the analytics setup, for matching and non-matching
            // URLs alike.
            base.ChangePlayUrl();
        }
    }
}
