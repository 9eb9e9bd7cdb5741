/*
 * License-error handling for live LOD playback, which fails over across the stream's alternative
 * play URLs. Each license error after the guest-user case advances a retry counter and reloads the
 * media from the next URL in the live play information. Once the URLs are used up, or when there
 * is only one, an error message is shown, except for three listed trial content IDs, which end
 * silently. The counter is reset when different play information is assigned, and by the media
 * model when media opens.
 */
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;
using System;
using System.Windows;

namespace TORVATRA.Player.Silverlight.RenmeVo.Settings
{
    /// <summary>
    /// LOD用ライセンス取得に関する設定
    /// </summary>
    public class LicenseProcessLODSettings : AbstractLicenseProcessSettings
    {
        /// <summary>
        /// ロガー
        /// </summary>
        private static Logger log = new Logger(typeof(LicenseProcessLODSettings));

        /// <summary>
        /// Number of URL retries made for the current play information. It also serves as the
        /// 1-based position of the URL last selected.
        /// </summary>
        private int _retry;

        /// <summary>
        /// エラー種類
        /// </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Settings, MinorCode.DataBinding, ProcessType.RetryWait);

        private bool _reTrying = false;

        /// <summary>
        /// 再生情報
        /// </summary>
        public override IPlayInfo PlayInfo
        {
            get
            {
                return base.PlayInfo;
            }
            set
            {
                // Reference comparison: a new object, or the first assignment, resets the retry
                // state.
                bool isSame = this.PlayInfo != null && this.PlayInfo == value;
                //再生情報
                base.PlayInfo = value;
                if (!isSame)
                {
                    //リトライ回数をクリア
                    this.ClearRetryCount();
                }
            }
        }

        /// <summary>
        /// ライセンスエラー
        /// </summary>
        /// <param name="viewModel">viewModel</param>
        public override void LicenseErrorBehavior(ViewModelBase viewModel, int errorCode, int appendErrorCode)
        {
            if (viewModel == null)
            {
                throw new ArgumentNullAssert("viewModel", 0, _errorType, null, null);
            }

            MainBrowserViewModel mainBrowserViewModel = viewModel as MainBrowserViewModel;

            if (mainBrowserViewModel == null)
            {
                throw new ArgumentAssert("viewModel", 0, _errorType, CommonType.TypeMismatch, null, null);
            }

            if (errorCode == 3)
            {
                log.Debug("ゲストユーザエラー");
                mainBrowserViewModel.Animation.Stop();
                mainBrowserViewModel.LoginErrorVisibility = Visibility.Visible; //表示
                return;
            }

            string message = getErrorMessage(errorCode);
            log.Debug(string.Format("ライセンスエラー code={0} message={1}", errorCode, message));
            try
            {
                // When the play information is not the live LOD kind, lodlive is null, and the
                // access that follows throws into the catch below, which shows the generic failure
                // message.
                LODLiveStageInfo lodlive = mainBrowserViewModel.PlayInfo as LODLiveStageInfo;
                //規定回数のリトライ
                if (_retry < lodlive.PlayUris.Count&&lodlive.PlayUris.Count>1)
                {
                    // Retries run only while the counter is below the number of URLs and there is
                    // more than one URL. For example, with 3 URLs, errors 1 to 3 select URLs 0, 1
                    // and 2 in turn, and error 4 shows the message. With 1 URL, no retry happens.
                    _retry++;
                    // The current source is cleared before the selected URL is changed and the
                    // media manager is told to reload.
                    mainBrowserViewModel.MediaElement.ClearSource();
                    //再生URLを変更して再読み込み
                    mainBrowserViewModel.PlayInfo.SelectPlayUri = lodlive.PlayUris[_retry - 1];
                    mainBrowserViewModel.MediaElement.ChangePlayUrl();

                }
                else
                {
                    //ske,nmb,hkt48trial00は潰す
                    string contentId = lodlive.ContentID;
                    // These three trial content IDs end here with no message once retries are
                    // exhausted.
                    if ("ske48trial00".Equals(contentId) || "hkt48trial00".Equals(contentId) || "nmb48trial00".Equals(contentId))
                    {
                        return;
                    }
                    // The known message is used when there is one, and otherwise the
                    // missing-contents text. Extra codes 0 and 6007 show it plainly, and others
                    // attach an error object.
                    string errorMessage = (message != null) ? message : mainBrowserViewModel.MessageResource.Err_PlayerContenerIF_MediaFailed_MissingContents;

                    if ((appendErrorCode == 0) || (appendErrorCode == 6007))
                    {
                        mainBrowserViewModel.ShowErrorMessage(errorMessage, true);
                    }
                    else
                    {
                        CommonError error = new CommonError(errorMessage, _errorType, appendErrorCode, errorCode, null);
                        mainBrowserViewModel.ShowErrorMessage(errorMessage, false, error);
                    }
                }

            }
            catch (Exception ex)
            {
                // Any exception while retrying is logged and replaced by the generic media failure
                // message.
                log.Error("リトライ失敗", ex);
                mainBrowserViewModel.ShowErrorMessage(mainBrowserViewModel.MessageResource.Err_PlayerContenerIF_MediaFailed_Exception, true);
            }
        }

        /// <summary>
        /// ライセンス
        /// </summary>
        public override Uri LicenseUri
        {
            get
            {
                if (PlayInfo == null)
                {
                    return null;
                }

                PurchasedPlayInfo purchasedPlayInfo = PlayInfo as PurchasedPlayInfo;
                if (purchasedPlayInfo != null)
                {
                    return purchasedPlayInfo.LisenseServerUri;
                }
                else if (PlayInfo is SamplePlayInfo)
                {
                    SamplePlayInfo playInfo = PlayInfo as SamplePlayInfo;
                    return playInfo.LisenseServerUri;
                }
                else
                {
                    // ブラウザ版用PlayInfo以外がわたる事はない
                    return null;
                }
            }
        }

        /// <summary>
        /// Also called by the LOD media model when media opens, so a successful open starts the
        /// next failure's retries from the first URL.
        /// </summary>
        public void ClearRetryCount()
        {
            this._reTrying = false;
            this._retry = 0;
            log.Debug("リトライ処理値クリア");
        }
    }
}
