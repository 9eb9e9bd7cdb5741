/*
 * Process-wide settings object, created on the first getInstance call, that keeps player
 * preferences in the application's isolated storage settings under fixed string keys. A persisted
 * property returns its default when storage could not be opened, the key is missing or the stored
 * value has the wrong type; its setter does nothing without storage. The license, OpenAPI and ID
 * properties other than LicenseKey and AppId live in memory only. Setting LicenseInfo also writes
 * LicenseKey, and setting LocalPlayerInfo also writes LocalPlayerInfoSetVersion.
 */
using System;
using System.Linq;
using System.IO.IsolatedStorage;
using TORVATRA.Environment;
using static TORVATRA.Util.StringConvertUtil;
using TORVATRA.Player.Data;

namespace TORVATRA.Player.Silverlight.Settings {
  public class EvteNorSettings{

    #region メンバ変数

    /// <summary>
    /// オブジェクト本体
    /// </summary>
    private static EvteNorSettings _evteNorSettings = null;

    /// <summary>
    /// ライセンス情報
    /// </summary>
    private LicenseInfo _liceneseInfo;

    /// <summary>
    /// 格納先
    /// </summary>
    private IsolatedStorageSettings _settings;

    #endregion


    /// <summary>
    /// 取得
    /// </summary>
    public static EvteNorSettings getInstance() {
      // The first call constructs the instance and opens isolated storage; later calls return that
      // same object.
      if (_evteNorSettings == null) {
        _evteNorSettings = new EvteNorSettings();
      }

      return _evteNorSettings;
    }

    /// <summary>
    /// コンストラクタ
    /// </summary>
    private EvteNorSettings() {
      
      try {
        // ApplicationSettings can throw when isolated storage is unavailable; _settings then stays
        // null, so persisted getters return defaults and setters are ignored.
        _settings = IsolatedStorageSettings.ApplicationSettings;
      }
      catch (Exception) {
        _settings = null;
      }

      // When storage is available, this writes an empty AppId, replacing any value kept from
      // before.
      AppId = "";

      IsDevelopment = null;

      // @[03 開発用OpenAPI接続]
      OpenApiSettings = null;

    }

    #region プロパティ

    public int LastSelectedBitrate {
      get {
        // 1000 is returned when storage is missing, the key is absent or the value is not an int;
        // the other stored properties follow the same pattern with their own defaults.
        if (_settings == null) return 1000;
        if (!_settings.Contains("LastSelectedBitrate")) return 1000;
        if (!(_settings["LastSelectedBitrate"] is int)) return 1000;

        return (int)_settings["LastSelectedBitrate"];
      }
      set {
        if (_settings == null) return;

        _settings["LastSelectedBitrate"] = value;
      }
    }


    /// <summary>
    /// IsOverrideSmoothStreaming
    /// </summary>
    public bool IsOverrideSmoothStreaming {
      get {
        // Defaults to true, unlike the other flags here, which default to false.
        if (_settings == null) return true;
        if (!_settings.Contains("IsOverrideSmoothStreaming")) return true;
        if (!(_settings["IsOverrideSmoothStreaming"] is bool)) return true;

        return (bool)_settings["IsOverrideSmoothStreaming"];
      }
      set {
        if (_settings == null) return;

        _settings["IsOverrideSmoothStreaming"] = value;
      }
    }

    public int WindowWidth {
      get {
        // 0 means no size has been stored.
        if (_settings == null) return 0;
        if (!_settings.Contains("WindowWidth")) return 0;
        if (!(_settings["WindowWidth"] is int)) return 0;

        return (int)_settings["WindowWidth"];
      }
      set {
        if (_settings == null) return;

        _settings["WindowWidth"] = value;
      }

    }

    public int WindowHeight {
      get {
        if (_settings == null) return 0;
        if (!_settings.Contains("WindowHeight")) return 0;
        if (!(_settings["WindowHeight"] is int)) return 0;

        return (int)_settings["WindowHeight"];
      }
      set {
        if (_settings == null) return;

        _settings["WindowHeight"] = value;
      }

    }

    /// <summary>
    /// ライセンスキー
    /// </summary>
    public string LicenseKey {
      get {
        if (_settings == null) return null;
        if (!_settings.Contains("LicenseKey")) return null;
        if (!(_settings["LicenseKey"] is string)) return null;

        return (string)_settings["LicenseKey"];
      }
      set {
        if (_settings == null) return;

        _settings["LicenseKey"] = value;
      }
    }

    /// <summary>
    /// ローカルプレイリスト使用
    /// </summary>
    public bool IsUseLocalPlayList {
      get {
        if (_settings == null) return false;
        if (!_settings.Contains("IsUseLocalPlayList")) return false;
        if (!(_settings["IsUseLocalPlayList"] is bool)) return false;

        return (bool)_settings["IsUseLocalPlayList"];
      }
      set {
        if (_settings == null) return;

        _settings["IsUseLocalPlayList"] = value;
      }
    }


    /// <summary>
    /// 音声選択
    /// </summary>
    /// <remarks>
    /// 選択された音声言語 文字列
    /// </remarks>
    public string SelectedLanguage {
      get {
        if (_settings == null) return null;
        if (!_settings.Contains("SelectedLanguage")) return null;
        if (!(_settings["SelectedLanguage"] is string)) return null;

        return (string)_settings["SelectedLanguage"];
      }
      set {
        if (_settings == null) return;

        _settings["SelectedLanguage"] = value;
      }
    }

    /// <summary>
    /// キャプション選択
    /// </summary>
    /// <remarks>
    /// 選択されたキャプション言語 文字列
    /// </remarks>
    public string SelectedCaptionLanguage {
      get {
        if (_settings == null) return null;
        if (!_settings.Contains("SelectedCaptionLanguage")) return null;
        if (!(_settings["SelectedCaptionLanguage"] is string)) return null;

        return (string)_settings["SelectedCaptionLanguage"];
      }
      set {
        if (_settings == null) return;

        _settings["SelectedCaptionLanguage"] = value;
      }

    }

    // @[03 開発用OpenAPI接続]
    /// <summary>
    /// 開発用ライブラリ使用フラグ
    /// </summary>
    public Boolean? IsDevelopment { get; set; }

    #region ライセンス処理

    /// <summary>
    /// OpenAPI設定情報
    /// </summary>
    public IOpenApiSettings OpenApiSettings { get; set; }

    /// <summary>
    /// ライセンス情報
    /// </summary>
    public LicenseInfo LicenseInfo {
      get {
        return _liceneseInfo;
      }
      set {
        _liceneseInfo = value;
        // A LicenseInfo with a non-blank Key persists that key and null clears the stored key, but
        // a LicenseInfo with a blank Key leaves the stored key unchanged.
        if (_liceneseInfo != null && !String.IsNullOrWhiteSpace(_liceneseInfo.Key)) {
          LicenseKey = _liceneseInfo.Key;
        }
        else if (value == null) {
          LicenseKey = null;
        }
      }
    }

    /// <summary>
    /// ライセンスUUID 判定用
    /// </summary>
    public string CurrentLicenseUid { get; set; }

    /// <summary>
    /// ライセンスUUID URL設定用
    /// </summary>
    public string LicenseUid { get; set; }
    
    /// <summary>
    /// アクセスID
    /// </summary>
    public string AccessID { get; set; }

    #endregion

    /// <summary>
    /// アプリケーションID
    /// </summary>
    public string AppId {
      get {
        if (_settings == null) return null;
        if (!_settings.Contains("AppId")) return null;
        if (!(_settings["AppId"] is string)) return null;

        return (string)_settings["AppId"];
      }
      set {
        if (_settings == null) return;

        _settings["AppId"] = value;
      }
    }

    /// <summary>
    /// ローカルプレイヤー情報
    /// </summary>
    public string LocalPlayerInfo {
      get {
        if (_settings == null) { return null; }
        if (!_settings.Contains("LocalPlayerInfo")) return null;

        string value = _settings["LocalPlayerInfo"] as string;

        if (!string.IsNullOrWhiteSpace(value)) {
          // The value is stored URL-encoded and decoded on read; a blank or non-string stored
          // value reads as null.
          return UrlDecode.Invoke(value);
        }

        return null;
      }

      set {
        if (_settings == null) return;

        _settings["LocalPlayerInfo"] = UrlEncode.Invoke(value);

        // Clearing the info also clears the recorded version; otherwise the current application
        // version is stored with it.
        if (value == null) {
          LocalPlayerInfoSetVersion = null;
          return;
        }

        LocalPlayerInfoSetVersion = ServiceCode.Instance.ApplicationVersion;
      }
    }

    /// <summary>
    /// ローカルプレイヤー情報を設定したバージョン
    /// </summary>
    public string LocalPlayerInfoSetVersion {
      get {
        if (_settings == null) { return null; }
        if (!_settings.Contains("LocalPlayerInfoSetVersion")) return null;

        return _settings["LocalPlayerInfoSetVersion"] as string;
      }

      set {
        if (_settings == null) return;

        _settings["LocalPlayerInfoSetVersion"] = value;
      }
    }

    /// <summary>
    /// 音量
    /// </summary>
    public double Volume
    {
        get
        {
            if (_settings == null) return 0.5;
            if (!_settings.Contains("Volume")) return 0.5;
            // Stored as a whole-percent int; reading divides by 100 and clamps to 0..1, so 150
            // reads as 1.0, -5 as 0, and a missing or non-int value as 0.5.
            if (!(_settings["Volume"] is int)) return 0.5;
            
            double volume = (int)_settings["Volume"] / 100.0;

            if (volume < 0) volume = 0;
            if (volume > 1) volume = 1;

            return volume;
        }
        set
        {
            if (_settings == null) return;
            // The setter rounds to whole percent, so 0.29 is stored as 29 and 0.999 as 100.
            _settings["Volume"] = (int)Math.Round(value * 100.0);
        }
    }

  #endregion

  }

  
}
