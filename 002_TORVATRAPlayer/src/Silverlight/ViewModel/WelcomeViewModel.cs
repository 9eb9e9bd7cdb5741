/*
 * Backs the welcome screen of the local player: it exposes a file-open model, the playlist read
 * from MainLocalViewModel's PlayListContext, and the same Empty/ON/OFF visibility switching as the
 * playlist panel. Picking an item in the bound ListBox hands it to MainLocalViewModel as the
 * selected playlist item and then clears the list box's own selection. Assigning PlayList only
 * updates the visibility flags and raises the notification; reads always come from the main view
 * model's playlist context.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using TORVATRA.Common;
using TORVATRA.Environment;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Silverlight.Model;
using TORVATRA.Player.Silverlight.Model.ControlAPI;
using System.Collections;

namespace TORVATRA.Player.Silverlight.ViewModel
{
    public class WelcomeViewModel : ViewModelBase
    {
        #region private static member


        private static readonly Logger log = new Logger(typeof(WelcomeViewModel));
        private static readonly ErrorCodesAndType _errorType = new ErrorCodesAndType(
                                            MajorCode.UI,
                                            MinorCode.WelcomeViewModel,
                                            ProcessType.UI_WELCOME);

        #endregion


        private IList<IPlaylistItem> _playlist;
        private Command _selectionChangedCommand;
        /// <summary>
        /// Starts at the enum default, Visible, so the OFF panel shows until PlayList is first
        /// assigned.
        /// </summary>
        private Visibility _playListOFFVisibility;
        private Visibility _playListEmptyVisibility = Visibility.Collapsed;
        private Visibility _playListONVisibility = Visibility.Collapsed;

        private MainLocalViewModel _mainViewModel;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public WelcomeViewModel(MainLocalViewModel mainViewModel)
        {
            if (mainViewModel == null)
            {
                throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
            }

            _mainViewModel = mainViewModel;
            // The file-open model is built once here on the same MainLocalViewModel.
            OpenFile = new OpenFileModel(_mainViewModel);
        }

        public OpenFileModel OpenFile
        {
            get;
            private set;
        }


        #region LocalPlayer用のバインド用プロパティを定義
        public IList<IPlaylistItem> PlayList
        {
            get
            {
                // The getter does not return the field the setter stores; it reads PlayListContext
                // on MainLocalViewModel, so the assigned value matters only for the visibility
                // flags below.
                return _mainViewModel.PlayListContext.PlayList;
            }
            set
            {
                _playlist = value;
                // Exactly one of Empty, ON and OFF becomes Visible: an empty or null list shows
                // Empty only out of browser with the local-playlist setting on, otherwise OFF, and
                // any item shows ON.
                if (_playlist == null || _playlist.Count == 0)
                {
                    var isizepviewmanual = Application.Current.IsRunningOutOfBrowser && Settings.EvteNorSettings.getInstance().IsUseLocalPlayList;
                    PlayListEmptyVisibility = isizepviewmanual ? Visibility.Visible : Visibility.Collapsed;
                    PlayListONVisibility = Visibility.Collapsed;
                    PlayListOFFVisibility = isizepviewmanual ? Visibility.Collapsed : Visibility.Visible;
                }
                else
                {
                    PlayListEmptyVisibility = Visibility.Collapsed;
                    PlayListONVisibility = Visibility.Visible;
                    PlayListOFFVisibility = Visibility.Collapsed;
                }

                RaisePropertyChanged("PlayList");
            }
        }

        public Command SelectionChangedCommand
        {
            get
            {
                if (this._selectionChangedCommand == null)
                {
                    log.Debug(string.Format("プレイリスト選択コマンド初期化"));
                    // Created on first read and reused; it is always executable.
                    _selectionChangedCommand = new Command(SelectionChanged, delegate(object o) { return true; });
                }
                return this._selectionChangedCommand;
            }
        }

        private void SelectionChanged(object sender)
        {
            var lb = sender as System.Windows.Controls.ListBox;
            IPlaylistItem item = lb.SelectedItem as IPlaylistItem;
            if (lb == null || item == null)
            {
                return;
            }

            //選択中の項目が再度選ばれた場合は何もしない
            if (item == _mainViewModel.SelectedPlaylistItem)
            {
                // The comparison is by reference with MainLocalViewModel's current selection, so
                // re-picking the current item does nothing.
                return;
            }

            log.Debug(string.Format("プレイリスト選択 index={0} Name={1}", item.Index, item.Name));
            //_mainViewModel中で_mainViewModel.SelectedPlaylistItemをプレイリストViewで表示してもらう
            _mainViewModel.SelectedPlaylistItem = (IPlaylistItem)lb.SelectedItem;
            // Clearing the selection lets the same item raise a new selection change later; the
            // change this reset itself raises finds no selected item and returns at the check
            // above.
            lb.SelectedIndex = -1;
        }
        public virtual Visibility PlayListEmptyVisibility
        {
            get { return _playListEmptyVisibility; }
            set
            {
                _playListEmptyVisibility = value;
                this.RaisePropertyChanged("PlayListEmptyVisibility");
            }
        }
        public virtual Visibility PlayListONVisibility
        {
            get { return _playListONVisibility; }
            set {
                _playListONVisibility = value;
                this.RaisePropertyChanged("PlayListONVisibility");
            } }
        public virtual Visibility PlayListOFFVisibility
        {
            get { return _playListOFFVisibility; }
            set
            {
                this._playListOFFVisibility = value;
                RaisePropertyChanged("PlayListOFFVisibility");
            }
        }
        #endregion
    }
}
