/*
 * View model for the caption language list that passes language data and selection through to the
 * main view model's CaptionsPresenter and re-raises its Languages and SelectedLanguage changes
 * under the same names. Choosing a language sets it on the presenter and then closes the list the
 * same way WindowCloseCommand does, by unchecking the main caption list button.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using TORVATRA.Log;
using TORVATRA.Common;
using TORVATRA.Error;

namespace TORVATRA.Player.Silverlight.ViewModel {
  /// <summary>
  /// キャプションリストビュー
  /// </summary>
  public class CaptionListViewModel : ViewModelBase {

    #region 共通定数
    /// <summary>ロガー</summary>
    private static Logger log = new Logger(typeof(CaptionListViewModel));
    /// <summary>エラー情報</summary>
    private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.GUI, MinorCode.ViewModel, ProcessType.キャプションリスト);
    #endregion

    #region メンバ変数
    /// <summary>キャプションリスト表示状態</summary>
    private Visibility _captionListVisibility;

    private MainViewModel _mainViewModel;
    #endregion

    #region 公開メソッド
    /// <summary>コンストラクタ</summary>
    /// <param name="mainViewModel">メインビューモデル</param>
    public CaptionListViewModel(MainViewModel mainViewModel) {
      #region 初期化チェック
      if (mainViewModel == null) { throw new ArgumentNullAssert("mainViewModel", 0, _errorType, null, null); }
      #endregion
      _mainViewModel = mainViewModel;
      // This handler is never detached, so the presenter keeps a reference to this view model for
      // as long as the presenter lives.
      _mainViewModel.CaptionsPresenter.PropertyChanged += (s, e) => {
        switch (e.PropertyName) {
          case "Languages":
            RaisePropertyChanged("Languages");
            break;
          case "SelectedLanguage":
            RaisePropertyChanged("SelectedLanguage");
            break;
        }
      };

      _captionListVisibility = Visibility.Collapsed;
      WindowCloseCommand = new Command(WindowClose);
    }
    #endregion

    #region プロパティ
    /// <summary>キャプションリストの表示非表示</summary>
    public Visibility CaptionListVisibility {
      get { return _captionListVisibility; }
      set {
        _captionListVisibility = value;
        #region UI更新通知
        // Raises the change even when the value is the same.
        RaisePropertyChanged("CaptionListVisibility");
        #endregion
      }
    }

    /// <summary>言語のリスト</summary>
    public IEnumerable<CaptionListItem> Languages {
      get {
        // Select is lazy, so each enumeration builds new CaptionListItem wrappers and items are
        // not the same objects from one read to the next.
        return _mainViewModel.CaptionsPresenter.Languages.Select(p => {
          return new CaptionListItem(this, p);
        });
      }
    }

    /// <summary>選択中の言語</summary>
    public string SelectedLanguage {
      get {
        return _mainViewModel.CaptionsPresenter.SelectedLanguage;
      }
      set {
        // The presenter's change is re-raised as SelectedLanguage by the handler in the
        // constructor.
        _mainViewModel.CaptionsPresenter.SelectedLanguage = value;
        //選んだらリストを閉じる
        WindowClose();
      }
    }
    #endregion

    #region コマンド
    /// <summary>
    /// ウィンドウを非表示にするコマンド
    /// </summary>
    public Command WindowCloseCommand { get; private set; }
    #endregion
    #region 非公開メソッド
    #region ウィンドウ制御
    /// <summary>
    /// ウィンドウを非表示にする
    /// </summary>
    /// <param name="sender"></param>
    void WindowClose(object sender = null) {
      // Closing works through the button's IsChecked state; the sender is ignored, so this method
      // serves both the command and the SelectedLanguage setter.
      _mainViewModel.CaptionListButton.IsChecked = false;
    }
    #endregion
    #endregion
  }
}
