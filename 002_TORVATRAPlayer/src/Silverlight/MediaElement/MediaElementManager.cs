/*
 * Wraps a SmoothStreamingMediaElement that arrives as an untyped parameter, hooks its error and
 * track-change events, and gives the rest of the player play, pause, stop, volume, position and
 * state access to it. SetPlayInfo must run first. It stores the play info, clears any previous
 * source, installs a license acquirer configured from the main view model's license settings, and
 * then calls ChangePlayUrl. ChangePlayUrl either opens a local file as a stream or points the
 * element at a Smooth Streaming or plain URL. A local file stream is held in _stream until
 * ClearSource disposes it. MediaFailed releases the source and picks a user-facing message, either
 * from a numeric code at the start of the exception message or from the license acquirer's error
 * code.
 */
using System;
using System.Windows;
using TORVATRA.Log;
using Microsoft.Web.Media.SmoothStreaming;
using TORVATRA.Error;
using TORVATRA.Common;
using TORVATRA.Player.Data;
using TORVATRA.Player.Setting;
using TORVATRA.Player.SmoothStreaming;
using TORVATRA.Player.Silverlight.Model;
using TORVATRA.Player.Silverlight.Settings;
using System.IO;
using TORVATRA.Player.AdvancedSystemFormat;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Environment;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Data.WWW;

namespace TORVATRA.Player.Silverlight.MediaElement {
  /// <summary>
  /// メディアエレメント管理
  /// </summary>
  public class MediaElementManager:IMediaElementManager {

    #region 共通定数

    /// <summary>
    /// ロガー
    /// </summary>
    private static Logger log = new Logger(typeof(MediaElementManager));

    /// <summary>
    /// Error classification attached to every assert and CommonError created in this class, so each
    /// failure is reported under media element management.
    /// </summary>
    private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.MediaElementIF, MinorCode.OtherProcess, ProcessType.メディアエレメント管理);
    #endregion
    #region プロパティ
    /// <summary>メインビューモデル</summary>
    private MainViewModel _mainViewModel;
    /// <summary>ローカルファイルストリーム</summary>
    private Stream _stream;
    /// <summary>SmoothStreamingMediaElement要素</summary>
    private SmoothStreamingMediaElement Element { get; set; }

    /// <summary>ローカル再生ファイルパス</summary>
    public string FilePath { get; private set; }

    /// <summary>再生情報</summary>
    public IPlayInfo PlayInfo { get; private set; }

    /// <summary>自然なビデオ幅を取得</summary>
    public int NaturalVideoWidth { get { return Element.NaturalVideoWidth; } }

    /// <summary>自然なビデオ高さを取得</summary>
    public int NaturalVideoHeight { get { return Element.NaturalVideoHeight; } }

    /// <summary>要素の宛先に相対的な幅を表す値を取得</summary>
    public double ActualWidth { get { return Element.ActualWidth; } }

    /// <summary>要素の宛先に相対的な高さを表す値を取得</summary>
    public double ActualHeight { get { return Element.ActualHeight; } }

    #endregion

    #region 公開メソッド
    /// <summary>コンストラクタ</summary>
    /// <param name="mainViewModel">メインビューモデル</param>
    /// <param name="parameter">初期化パラメータ</param>
    public MediaElementManager(MainViewModel mainViewModel, object parameter) {
      if (mainViewModel == null) { throw new ArgumentNullAssert("mainViewModel", 0, _errorType, null, null); }
      if (parameter == null) { throw new ArgumentNullAssert("parameter", 1, _errorType, null, null); }

      // The element arrives as object, so its type is checked here; after this check the cast
      // below cannot give null.
      if (!(parameter is SmoothStreamingMediaElement)) { throw new ArgumentAssert("parameter", 1, _errorType, CommonType.Type, null, null); }

      _mainViewModel = mainViewModel;

      Element = parameter as SmoothStreamingMediaElement;
      

      // エラーハンドラ設定
      Element.SmoothStreamingErrorOccurred += new EventHandler<SmoothStreamingErrorEventArgs>(ErrorOccurred);
      // MediaFailed is the handler that releases the source and shows messages, while
      // SmoothStreamingErrorOccurred only writes a log entry.
      Element.MediaFailed += new EventHandler<ExceptionRoutedEventArgs>(MediaFailed);
      // Track changes feed the bitrate display; see PlaybackTrackChanged for the conditions.
      Element.PlaybackTrackChanged += PlaybackTrackChanged;
      // 音量設定
      Element.Volume = EvteNorSettings.getInstance().Volume;
    }

    /// <summary>
    /// 再生情報設定
    /// </summary>
    /// <param name="playInfo">再生情報</param>
    public virtual void SetPlayInfo(IPlayInfo playInfo = null) {
      // A null argument reuses the stored PlayInfo, so SetPlayInfo() with no argument reloads the
      // current item; it throws only when nothing has been stored yet.
      if (playInfo != null)
      {
          PlayInfo = playInfo;
      }
      if (PlayInfo == null) { throw new ArgumentNullAssert("playInfo", 2, _errorType, null, null); }

      // Stops and releases the previous source and local stream before a new license acquirer and
      // URL are set.
      ClearSource();

      //ライセンス用URL
      ILicenseProcessSettings licenseProcessSettings = _mainViewModel.LicenseProcessSettings;

      //ライセンス受取設定を作成
      Element.LicenseAcquirer = new TORVATRALicenseAcquirer(_mainViewModel, Element.Name);

      // 再生情報設定
      licenseProcessSettings.PlayInfo = PlayInfo;

      // ライセンス取得URL
      Element.LicenseAcquirer.LicenseServerUriOverride = licenseProcessSettings.LicenseUri;

      // The URI and the custom data are read from the shared license settings after PlayInfo has
      // been assigned to them above.
      Element.LicenseAcquirer.ChallengeCustomData = licenseProcessSettings.CustomData;

      // URL設定
      ChangePlayUrl();
    }

    /// <summary>
    /// 再生URL変更
    /// </summary>
    public virtual void ChangePlayUrl() {

      // PlayInfo is only assigned in SetPlayInfo, so calling this first throws.
      if (PlayInfo == null) { throw new InvalidOperationException("PlayInfo is not setting."); }

      var playUri = PlayInfo.SelectPlayUri as StreamingPlayUri;
      // Only streaming URIs carry a display bitrate; for any other URI type an empty string is
      // logged.
      string bitrate = (playUri == null) ? "" : playUri.DisplayBitrate;
      log.Info(string.Format("再生URL設定(変更) url={0} bitrate={1}", PlayInfo.SelectPlayUri.Url.OriginalString, bitrate));

      // エラー内容非表示
      _mainViewModel.LocalReadErrorVisibility = Visibility.Collapsed;
      // Hides any local-read or login error left from an earlier attempt before the new source is
      // tried.
      _mainViewModel.LoginErrorVisibility = Visibility.Collapsed;

      //ローカルファイルなら
      if (PlayInfo is LocalPlayInfo) {

        ASFFileStream asfFileStream = null;

        _stream = null;

        LocalPlayUri localPlayUri = PlayInfo.SelectPlayUri as LocalPlayUri;

        //ファイルパス抽出
        string filePath = localPlayUri.FileFullPath;

        // isError becomes false only after SetSource returns, so every catch branch falls through
        // to the cleanup below.
        bool isError = true;

        try {
          asfFileStream = new ASFFileStream(filePath);

          // The file is opened as an ASF stream first; if that stream cannot supplement data, it
          // is disposed and the file is reopened as a plain read-only FileStream.
          if (asfFileStream.CanSupplementData) {
            _stream = asfFileStream;
          }
          else {
            asfFileStream.Dispose();
            asfFileStream = null;
            // FileShare.ReadWrite lets the open succeed while another process still has the file
            // open for reading or writing.
            _stream = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
          }

          // The element reads from _stream, which stays owned here until ClearSource disposes it.
          Element.SetSource(_stream);

          isError = false;
        }
        //GUID不一致例外
        catch (ParameterException e) {
          // Each catch logs, then shows the resource message for its exception type, together with
          // a CommonError whose CommonType differs per branch.
          log.Error("WMVファイルオープン失敗(GUID不一致)", e);

          //エラー表示
          _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_FileOpen_ParameterException
                           , true
                           , new CommonError("ASFFileOpenError"
                               , e
                               , _errorType
                               , CommonType.NotSmoothStreaming, e.Message, null));
        }
        //アクセス権限不足
        catch (UnauthorizedAccessException e) {
          log.Error("WMVファイルオープン失敗(アクセス拒否)", e);

          //エラー表示
          _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_FileOpen_UnauthorizedAccessException
                           , true
                           , new CommonError("ASFFileOpenError"
                               , e
                               , _errorType
                               , CommonType.NotConnected, e.Message, null));
        }
        //セキュリティ例外
        catch (System.Security.SecurityException e) {
          log.Error("WMVファイルオープン失敗(セキュリティ)", e);

          //エラー表示
          _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_FileOpen_SecurityException
                           , true
                           , new CommonError("ASFFileOpenError"
                               , e
                               , _errorType
                               , CommonType.Media, e.Message, null));
        }
        //ファイル名が長い
        catch (PathTooLongException e) {
          log.Error("WMVファイルオープン失敗(ファイル長)", e);

          //エラー表示
          _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_FileOpen_PathTooLongException
                           , true
                           , new CommonError("ASFFileOpenError"
                               , e
                               , _errorType
                               , CommonType.ErrorMessage, e.Message, null));
        }
        //ファイルがロックされている
        catch (IOException e) {
          // PathTooLongException derives from IOException, so this catch has to stay after it and
          // handles the remaining I/O failures.
          log.Error("WMVファイルオープン失敗(I/Oエラー)", e);

          // Windows and all other systems get different message texts for the same I/O failure.
          if(OSVersion.Instance.OSValue == OSVersion.Type.Windows)
          {
              //エラー表示
              _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_FileOpen_IOException_Win
                               , true
                               , new CommonError("ASFFileOpenError"
                                   , e
                                   , _errorType
                                   , CommonType.MediaElement, e.Message, null));
          }
          else
          {
              _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_FileOpen_IOException_Mac
                , true
                , new CommonError("ASFFileOpenError"
                    , e
                    , _errorType
                    , CommonType.MediaElement, e.Message, null));
          }
          
        }
        //その他例外
        catch (Exception e) {
          log.Error("WMVファイルオープン失敗", e);

          //エラー表示
          _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_FileOpen_Exception
                           , true
                           , new CommonError("ASFFileOpenError"
                               , e
                               , _errorType
                               , CommonType.MessageExceptionError, e.Message, null));
        }

        //エラー処理
        if (isError) {
          // Disposes the ASF stream if it was created but a later step failed; ClearSource then
          // stops the element and disposes whatever _stream holds.
          if (asfFileStream != null) {
            asfFileStream.Dispose();
            asfFileStream = null;
          }
          ClearSource();
        }

        // Local playback ends here; the URL handling below applies only to play info that is not
        // LocalPlayInfo.
        return;
      }

      // URLデコード難しいので、Regexで判定→Manifestの文字列が含まれてたらSmoothStreamingに置き換え
      var reg = new System.Text.RegularExpressions.Regex(@"(\/Manifest[\x3f]?)");
      // The pattern matches "/Manifest" with an optional "?", so a path such as "a.ism/Manifest"
      // or "a.ism/Manifest?x=1" becomes SmoothStreamingSource and "video.wmv" becomes a plain
      // Source; because the "?" is optional, any URL containing "/Manifest" matches.
      if (reg.IsMatch(PlayInfo.SelectPlayUri.Url.OriginalString)) {
        Element.SmoothStreamingSource = PlayInfo.SelectPlayUri.Url;
      } else {
        Element.Source = PlayInfo.SelectPlayUri.Url;
      }
    }

    /// <summary> 再生クリア(要求ソース解除) </summary>
    public void ClearSource() {
      try {
        // Stop is called only on an element that is not Closed, and a failing Stop is logged
        // without preventing the release below.
        if (IsOpen) {
          Element.Stop();
        }
      } catch (Exception e) {
        log.Error("Stop Failed.", e);
      }
      FilePath = null;
      // Both source properties are nulled because ChangePlayUrl may have set either one.
      Element.SmoothStreamingSource = null;
      Element.Source = null;

      if (_stream != null) {
        // Nulling _stream after disposal makes a second ClearSource leave the stream alone.
        _stream.Dispose();
        _stream = null;
      }
    }

    /// <summary> 再生 </summary>
    public void Play() {
      // Play and Pause do nothing while the element reports Closed.
      if (!IsOpen) { return; }

      Element.Play();
    }

    /// <summary> 一時停止 </summary>
    public void Pause() {
      if (!IsOpen) { return; }

      Element.Pause();
    }

    /// <summary> 停止 </summary>
    public void Stop() {
      // Same guarded stop as in ClearSource, but the source and stream are kept so playback can
      // resume.
      try {
        if (IsOpen) {
          Element.Stop();
        }
      } catch (Exception e) {
        log.Error("Stop Failed.", e);
      }
    }

    #region 再生中状態取得
    /// <summary>
    /// 再生中状態取得
    /// </summary>
    public int CurrentState { get { return (int)Element.CurrentState; } }
    /// <summary>
    /// 一時停止可否状態取得
    /// </summary>
    public bool CanPause { get { return Element.CanPause; } }
    #endregion

    #region  音量プロパティ
    /// <summary>
    /// 音量取得
    /// </summary>
    public double Volume
    {
        get
        {
            return Element.Volume;
        }
        set
        {
            // Persisting the value first means a manager constructed later starts at this level,
            // rounded to a whole percent by the settings store.
            EvteNorSettings.getInstance().Volume = value;
            Element.Volume = value;
        }
    }
    #endregion

    #region 再生時間プロパティ
    /// <summary>現在の再生時間</summary>
    public TimeSpan Position
    {
        get {
            return Element.Position;
        }
        set {
            Element.Position = value;
        }
    }

    /// <summary>再生終了時間</summary>
    public TimeSpan EndPosition {
      get {
        return Element.EndPosition;
      }
    }

    /// <summary>メディアの総再生時間</summary>
    public TimeSpan Duration
    {
        get
        {
            TimeSpan duration;
            try {
                // NaturalDuration.TimeSpan throws when the duration has no fixed value (Automatic
                // or Forever); that case, like any other exception, reads as zero.
                duration = Element.NaturalDuration.TimeSpan;
            }
            catch (Exception)
            {
                return TimeSpan.Zero;
            }
            return duration;
        }
    }
    #endregion

    #region メインフラグかの判定
    /// <summary>
    /// メインフラグかの判定を取得
    /// </summary>
    public bool isMain { get; private set; }
    #endregion

    #region 再生中状態確認
    /// <summary>正常に再生中か確認</summary>
    public bool IsPlaying { get { return Element.CurrentState == SmoothStreamingMediaElementState.Playing; } }
    /// <summary>停止中か確認</summary>
    public bool IsStopped { get { return Element.CurrentState == SmoothStreamingMediaElementState.Stopped; } }
    /// <summary>一時停止中か確認</summary>
    public bool IsPaused { get { return Element.CurrentState == SmoothStreamingMediaElementState.Paused; } }
    /// <summary>再生準備中か確認</summary>
    public bool IsOpening { get { return Element.CurrentState == SmoothStreamingMediaElementState.Opening; } }
    /// <summary>開いているか確認</summary>
    public bool IsOpen { get { return Element.CurrentState != SmoothStreamingMediaElementState.Closed; } }
    #endregion

    /// <summary>
    /// ビットレート変更時
    /// </summary>
    /// <param name="sender">送信元</param>
    /// <param name="e">イベントハンドラ</param>
    void PlaybackTrackChanged(object sender, TrackChangedEventArgs e)
    {
        // Only LODLiveStageInfo updates the bitrate display, and only on a MainBrowserViewModel
        // that has one; the track bitrate is cast to int and divided by 1000 with integer
        // division, so 2,500,999 becomes 2500, shown next to MaxRate.
        var info = PlayInfo as LODLiveStageInfo;
        if (info != null)
        {
            var main = _mainViewModel as MainBrowserViewModel;
            if (main == null || main.BitrateDisplay == null) { return; }
            main.BitrateDisplay.ChangeBitrate(info.MaxRate, (int)e.NewTrack.Bitrate / 1000);
        }
    }


    #endregion

    #region MediaElementエラーハンドリング
    /// <summary>
    /// 発生時のイベントエラー
    /// </summary>
    /// <param name="sender">送信元</param>
    /// <param name="e">イベントハンドラ</param>
    public void ErrorOccurred(object sender, SmoothStreamingErrorEventArgs e) {
      // Only logs; clearing and user messages are handled in MediaFailed.
      log.Error("ErrorOccurred: [" + e.ErrorCode + "]" + e.ErrorMessage);
    }
    #endregion

    #region エラー確認
    /// <summary>
    /// エラー発生時
    /// </summary>
    /// <param name="sender">送信元</param>
    /// <param name="e">例外イベントハンドラ</param>
    private void MediaFailed(object sender, ExceptionRoutedEventArgs e) {
      // Stops and releases the failed source and any local stream before the error is reported.
      ClearSource();

      log.Error("MediaFailed: " + e.ErrorException.Message + "\n" + e.ErrorException.InnerException + "\n" + e.ErrorException.StackTrace);

      bool isOOB = Application.Current.IsRunningOutOfBrowser;

      // Out of browser, a local stream for which IsUsableLicense returns true gets the
      // local-license message, and no code parsing follows.
      if (isOOB && _stream != null && TORVATRALicenseAcquirer.IsUsableLicense(_stream)) {
        _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_MediaFailed_LocalLicenseError,
                         true);

        return;
      }

      #region エラー情報の初期化
      // エラーコード
      int resCode = 0;

      // @[2015/2/18 B-09] HDCP6030等のエラーをエラーダイアログでエラー表示する対応 ADD_START
      // 数字だけを抜き出す準備
      string str;
      char codeChar;

      // メッセージから'ERROR :' で始まるメッセージコードを抜き出す準備
      string err_msg;

      // エラー情報
      CommonError error;
      // @[2015/2/18 B-09] HDCP6030等のエラーをエラーダイアログでエラー表示する対応 ADD_END_
      #endregion

      #region エラー情報の獲得

      // @[2015/2/18 B-09] HDCP6030等のエラーをエラーダイアログでエラー表示する対応 ADD_START
      if (e != null && e.ErrorException != null && !String.IsNullOrWhiteSpace(e.ErrorException.Message)) {
        // @[2015/2/18 B-09] HDCP6030等のエラーをエラーダイアログでエラー表示する対応 ADD_END_
        // エラーコードの取り出し
        #region エラーメッセージからエラーコードを抜き出す
        str = "";
        err_msg = e.ErrorException.Message;
        // Collects leading digits up to the first non-digit, so "6031 : text" yields 6031, while a
        // message starting with a letter yields nothing and resCode stays 0.
        for (int i = 0; i < err_msg.Length; i++) {
          codeChar = err_msg[i];
          if ('0' > codeChar || codeChar > '9') {
            break;
          }
          str += codeChar;
        }
        if (!String.IsNullOrWhiteSpace(str)) {
          // A digit run above Int32.MaxValue makes Parse throw an OverflowException out of this
          // handler.
          resCode = Int32.Parse(str);
        }
        #endregion

        // @[2015/2/18 B-09] HDCP6030等のエラーをエラーダイアログでエラー表示する対応 ADD_START
        #region エラーコードを元にビューモデルをコールしてエラー処理を行なう

        if (resCode >= 6030 && resCode <= 6037) {

          // メッセージコードからメッセージ本文を取り出して
          string msg = e.ErrorException.Message;
          // Each code from 6030 to 6037 replaces the raw message with its own resource string; the
          // CommonError carries resCode, and the return skips the license handling.
          switch (resCode) {
            case 6030: msg = _mainViewModel.MessageResource.Err_PlayerContenerIF_HDCP6030; break;
            case 6031: msg = _mainViewModel.MessageResource.Err_PlayerContenerIF_HDCP6031; break;
            case 6032: msg = _mainViewModel.MessageResource.Err_PlayerContenerIF_HDCP6032; break;
            case 6033: msg = _mainViewModel.MessageResource.Err_PlayerContenerIF_HDCP6033; break;
            case 6034: msg = _mainViewModel.MessageResource.Err_PlayerContenerIF_HDCP6034; break;
            case 6035: msg = _mainViewModel.MessageResource.Err_PlayerContenerIF_HDCP6035; break;
            case 6036: msg = _mainViewModel.MessageResource.Err_PlayerContenerIF_HDCP6036; break;
            case 6037: msg = _mainViewModel.MessageResource.Err_PlayerContenerIF_HDCP6037; break;
          }

          // エラー情報を作成
          error = new CommonError(msg, e.ErrorException, _errorType, resCode, null, null);

          // ビューモデルへ指示
          _mainViewModel.ShowErrorMessage(msg, true, error);

          #region return…
          return;

          #endregion
        }
        #endregion
      }
        // @[2015/2/18 B-09] HDCP6030等のエラーをエラーダイアログでエラー表示する対応 ADD_END
        #endregion

        #region エラー情報の取得(ライセンス)
        try {
          // Reached when no code in the 6030 to 6037 range was found; a different acquirer type
          // makes this cast throw into the catch below.
          TORVATRALicenseAcquirer licenseAcquirer = (TORVATRALicenseAcquirer)Element.LicenseAcquirer;
          string errCode = licenseAcquirer.errorCode;
          if ("ng".Equals(errCode)) { errCode = "3"; }                                                   // "ng"で"3"を指定
          // After "ng" is mapped, a blank code becomes -1 and any other non-numeric text makes
          // int.Parse throw into the catch below.
          int lic_code = String.IsNullOrWhiteSpace(errCode) ? -1 : int.Parse(errCode);
          log.Error("license error code : " + licenseAcquirer.errorCode);
          log.Error("responce : " + licenseAcquirer);

          #region エラー時の処理(ライセンス)
          // LicenseErrorBehavior receives both the license code and resCode (0 when the message
          // had no leading digits) and decides the response.
          _mainViewModel.LicenseProcessSettings.LicenseErrorBehavior(_mainViewModel, lic_code, resCode);
          #endregion
        #endregion
        } catch (Exception ex) {
          log.Error("ライセンス確認失敗", ex);
          // Any failure in the license step shows a generic message box; a local view model also
          // stops its animation and shows its welcome window again.
          MessageBox.Show(_mainViewModel.MessageResource.Err_PlayerContenerIF_MediaFailed_Exception);

          MainLocalViewModel main = _mainViewModel as MainLocalViewModel;
          if (main != null) {
            main.Animation.Stop();
            main.WelcomeWindowVisibility = Visibility.Visible;
          }
        }
      }
    #endregion

  }
}
