/*
 * Backs the playlist and chapter panels: it holds the playlist and a time-sorted chapter list,
 * switches paired Empty/ON/OFF visibility flags from them, and forwards item selection, chapter
 * seeking and window closing to the shared MainViewModel, which owns the selected item. The view
 * must fire PlayListLoadedCommand first, because the stored ListBox is what scrolling and the
 * previous/next playable searches walk; until then those calls do nothing or return null. Chapter
 * deletion works only when MainViewModel's PlayInfo is a LocalPlayInfo, and it writes the edited
 * chapters back to file.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Silverlight.Model;
using System.Collections;
using System.Windows.Controls;
using System.Windows.Media;

namespace TORVATRA.Player.Silverlight.ViewModel
{
    public class PlayListViewModel : ViewModelBase
    {
        #region private static member

        private static readonly Logger log = new Logger(typeof(PlayListViewModel));
        private static readonly ErrorCodesAndType _errorType = new ErrorCodesAndType(
                                            MajorCode.UI,
                                            MinorCode.PlayListViewModel,
                                            ProcessType.UI_PLAYER);

        #endregion

        /// <summary>
        /// Playlist as last assigned; null is allowed and the PlayList setter treats it the same as
        /// an empty list.
        /// </summary>
        private IList<IPlaylistItem> _playlist;
        /// <summary>
        /// Chapters sorted ascending by Time, held as the array copy made in the ChapterList
        /// setter, or null.
        /// </summary>
        private IList<ChapterItem> _chapterList;


        private Visibility _playlistVisibility = Visibility.Collapsed;
        private Visibility _playListEmptyVisibility = Visibility.Collapsed;
        /// <summary>
        /// Left at the enum default, which is Visible, so the OFF panel shows until PlayList is
        /// first assigned.
        /// </summary>
        private Visibility _playListOFFVisibility;
        private Visibility _playListONVisibility = Visibility.Collapsed;
        private Visibility _chapterVisibility = Visibility.Collapsed;
        private Visibility _ChapterONVisibility = Visibility.Collapsed;
        private Visibility _ChapterOFFVisibility = Visibility.Collapsed;
        private Command _windowCloseCommand;

        private MainViewModel _mainViewModel;
        /// <summary>
        /// ListBox handed over by PlayListLoadedCommand; null until the view fires that command.
        /// </summary>
        private ListBox _listBox;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public PlayListViewModel(MainViewModel mainViewModel)
        {
            // A null MainViewModel is rejected at once, because selection, closing and chapter
            // seeking all go through it.
            if (mainViewModel == null)
            {
                throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
            }

            _mainViewModel = mainViewModel;

            // The delete command's can-execute check is re-raised by the ChapterList setter, so
            // the button's enabled state follows the flagged chapters.
            ChapterSelectionChangeCommand = new Command(ChapterSelectionChange);
            ChapterDeleteButtonCommand = new Command(ChapterDeleteButton, CanChapterDeleteButton);
            PlayListLoadedCommand = new Command(PlayListLoaded);
        }


        public IList<IPlaylistItem> PlayList
        {
            get
            {
                return _playlist;
            }
            set
            {
                _playlist = value;
                // Exactly one of Empty, ON and OFF ends up Visible: with no items, Empty shows
                // only when running out of browser with the local-playlist setting on, otherwise
                // OFF; any item shows ON.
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

                // Out of browser, each playlist assignment resets the chapter panel to visible in
                // its no-chapter state; a later ChapterList assignment switches ON/OFF to match.
                // In the browser the chapter flags are left as they were.
                if (Application.Current.IsRunningOutOfBrowser)
                {
                    ChapterVisibility = Visibility.Visible;
                    ChapterONVisibility = Visibility.Collapsed;
                    ChapterOFFVisibility = Visibility.Visible;
                }

                log.Debug(string.Format("プレイリスト追加 {0}件", _playlist == null ? 0 : _playlist.Count));

                // Raising SelectedItem makes the bound getter run again, which scrolls the list to
                // MainViewModel's current item; PlayPauseButtonEnabled is raised on MainViewModel
                // so its binding re-reads after the playlist changes.
                RaisePropertyChanged("PlayList");
                RaisePropertyChanged("SelectedItem");
                _mainViewModel.RaisePropertyChanged("PlayPauseButtonEnabled");
            }
        }


        private void PlayListLoaded(object sender)
        {
            // A sender that is not a ListBox leaves the field null, which keeps scrolling and the
            // playable searches inert.
            _listBox = sender as ListBox;
        }
        public Command PlayListLoadedCommand
        {
            get;
            private set;
        }

        /// <summary>
        /// Depth-first search under target: each child is tested, and if it is not a ScrollViewer
        /// its subtree is searched before the next sibling, so the first ScrollViewer in that order
        /// wins. Returns null when none exists, for example before the list box template has been
        /// applied.
        /// </summary>
        private ScrollViewer GetScrollViewer(UIElement target)
        {
            var cnt = VisualTreeHelper.GetChildrenCount(target);
            for (int i = 0; i < cnt; i++)
            {
                var child = VisualTreeHelper.GetChild(target, i) as UIElement;
                var v = child as ScrollViewer;
                if (v != null)
                {
                    return v;
                }
                else
                {
                    v = GetScrollViewer(child);
                    if (v != null)
                    {
                        return v;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Passes the item's zero-based position in PlayList as the list's vertical offset; does
        /// nothing without an item, a playlist, a stored ListBox or a ScrollViewer inside it.
        /// </summary>
        private void ScrollList(IPlaylistItem selectedItem)
        {
            if (selectedItem == null)
            {
                return;
            }

            if (PlayList == null || _listBox == null)
            {
                return;
            }

            var sv = GetScrollViewer(_listBox);
            if (sv == null)
            {
                return;
            }
            // Counts the items before selectedItem by reference: for the third item cnt is 2. If
            // the item is not in PlayList, cnt ends at PlayList.Count.
            int cnt = 0;
            foreach (var pl in PlayList)
            {
                if (pl == selectedItem)
                {
                    break;
                }

                cnt++;
            }

            sv.ScrollToVerticalOffset(cnt);
        }

        /// <summary>
        /// プレイリストからIsPlayがtrueの選択位置から前方向の動画を取得
        /// </summary>
        /// <returns></returns>
        public IPlaylistItem GetPlayableBeforeNow()
        {
            //除外条件 プレイリスト未生成 プレイリスト0件 選択位置が先頭
            if (_listBox == null || _playlist == null || _playlist.Count == 0 || _listBox.SelectedIndex == 0 || _mainViewModel.SelectedPlaylistItem == null)
            {
                // Also reached when MainViewModel has no selection; a SelectedIndex of -1 passes
                // this check, but the loop below then starts at -2 and never runs.
                return null;
            }
            //選択位置の前から、IsPlayがtrueの位置を探索
            for (int i = _listBox.SelectedIndex - 1; i >= 0; i--)
            {
                // Reads the ListBox's Items, the collection SelectedIndex indexes into; with
                // SelectedIndex 3 it checks items 2, 1, 0 and returns the first with IsPlay set.
                IPlaylistItem listItem = (IPlaylistItem)_listBox.Items[i];
                if (listItem.IsPlay)
                {
                    return listItem;
                }
            }
            return null;
        }

        /// <summary>
        /// プレイリストからIsPlayがtrueの選択位置から後方向の動画を取得
        /// </summary>
        /// <returns></returns>
        public virtual IPlaylistItem GetPlayableAfterNow()
        {
            //除外条件 プレイリスト未生成 プレイリスト0件 選択位置が末尾
            if (_listBox == null || _playlist == null || _playlist.Count == 0 || _listBox.SelectedIndex == _playlist.Count - 1 || _mainViewModel.SelectedPlaylistItem == null)
            {
                return null;
            }
            //選択位置の後から、IsPlayがtrueの位置を探索
            for (int i = _listBox.SelectedIndex + 1; i < _listBox.Items.Count; i++)
            {
                // Scans forward from SelectedIndex + 1; with SelectedIndex 1 among 5 items it
                // checks 2, 3 and 4 and returns the first with IsPlay set, or null if none is
                // playable.
                IPlaylistItem listItem = (IPlaylistItem)_listBox.Items[i];
                if (listItem.IsPlay)
                {
                    return listItem;
                }
            }
            return null;
        }
        public IPlaylistItem SelectedItem
        {
            get {
                // Reading the property also scrolls the list to the current item, so every refresh
                // of this binding, such as the one the PlayList setter raises, re-positions the
                // list.
                ScrollList(_mainViewModel.SelectedPlaylistItem);
                return _mainViewModel.SelectedPlaylistItem;
            }
            set
            {
                // A null value or the item already selected returns without scrolling, closing or
                // changing anything.
                if (value == _mainViewModel.SelectedPlaylistItem || value == null)
                {
                    return;
                }
                ScrollList(value);
                // The playlist window is closed before MainViewModel takes the new selection.
                WindowClose();
                log.Debug(string.Format("プレイリスト選択 index={0} Name={1}", value.Index, value.Name));
                _mainViewModel.SelectedPlaylistItem = value;
            }
        }


        public IList<ChapterItem> ChapterList
        {
            get
            {
                return _chapterList;
            }
            set
            {
                // Sorts by Time before storing, e.g. 30s, 10s, 20s become 10s, 20s, 30s; the
                // result is a new array, so later edits to the passed list are not seen here until
                // it is assigned again.
                _chapterList = value==null?null : value.OrderBy(n => n.Time).ToArray();
                if (_chapterList == null || _chapterList.Count == 0)
                {
                    ChapterONVisibility = Visibility.Collapsed;
                    ChapterOFFVisibility = Visibility.Visible;
                }
                else
                {
                    ChapterONVisibility = Visibility.Visible;
                    ChapterOFFVisibility = Visibility.Collapsed;
                }

                log.Debug(string.Format("チャプター変更 {0}件", _chapterList == null ? 0 : _chapterList.Count));

                RaisePropertyChanged("ChapterList");
                // Chapters may have changed, so the delete button re-queries
                // CanChapterDeleteButton.
                ChapterDeleteButtonCommand.RaiseCanExecuteChanged();
            }
        }


        private void ChapterSelectionChange(object sender)
        {
            var lb = sender as ListBox;
            if (lb == null)
            {
                return;
            }
            // Only a ChapterItem selection seeks; anything else, including the null seen after the
            // reset below, returns here.
            var chap = lb.SelectedItem as ChapterItem;
            if (chap == null)
            {
                return;
            }
            log.Debug("チャプター選択 time=" + chap.DispTime);
            //Itemを空にしておく  オンリーワンを選んだ時に変化を検出できないため
            lb.SelectedIndex = -1;
            // Seeks playback straight to the chapter's time on MainViewModel's media element.
            _mainViewModel.Media.MediaElement.Position = chap.Time;

        }
        public Command ChapterSelectionChangeCommand
        {
            get;
            private set;
        }

        private void ChapterDeleteButton(object sender)
        {
            // Chapters exist only on local playback info; for any other PlayInfo the command does
            // nothing.
            if (!(_mainViewModel.PlayInfo is TORVATRA.Player.Data.Local.LocalPlayInfo))
            {
                return;
            }

            var info = (TORVATRA.Player.Data.Local.LocalPlayInfo)_mainViewModel.PlayInfo;

            var chapter = info.Chapter;
            if (chapter == null || chapter.Item == null)
            {
                return;
            }

            // Removes flagged chapters in place: the index advances only when an item is kept, so
            // adjacent flagged items are not skipped. For [A flagged, B flagged, C], A goes at
            // i=0, B slides to 0 and goes too, C is kept and i becomes 1.
            int i = 0;
            while (i < chapter.Item.Count)
            {
                if (chapter.Item[i].IsDelete)
                {
                    chapter.Item.RemoveAt(i);
                }
                else
                {
                    i++;
                }
            }
            // Refreshes the panel and, through the setter, the delete command's enabled state,
            // then gives the edited chapter info to the seek bar.
            ChapterList = chapter.Item;
            _mainViewModel.SeekBar.SeekBar.ChapterInfo = chapter;

            // The file is written after the in-memory removal, so a failed write still leaves the
            // chapters removed on screen; only CommonError is caught, shown to the user and
            // logged.
            try
            {
                info.Chapter.WriteChapter();
            }
            catch (TORVATRA.Error.CommonError e)
            {
                MessageBox.Show("チャプターのファイル保存に失敗しました。\n" + e.DisplayMessage);
                log.Error("チャプターファイル保存失敗", e);
            }
        }

        private bool CanChapterDeleteButton(object o)
        {
            if (!(_mainViewModel.PlayInfo is TORVATRA.Player.Data.Local.LocalPlayInfo))
            {
                return false;
            }

            var info = (TORVATRA.Player.Data.Local.LocalPlayInfo)_mainViewModel.PlayInfo;

            var chapter = info.Chapter;
            if (chapter == null || chapter.Item == null)
            {
                return false;
            }

            // Enabled only while at least one chapter of local playback info is flagged for
            // deletion.
            return chapter.Item.Where(n => n.IsDelete).Count() > 0;
        }

        public Command ChapterDeleteButtonCommand
        {
            get;
            private set;
        }

        public Visibility PlaylistVisibility {
            get {
                return _playlistVisibility;
            }
            set {
                this._playlistVisibility = value;
                this.RaisePropertyChanged("PlaylistVisibility");
                // Each time the panel is set to Visible, the list is scrolled to MainViewModel's
                // current item.
                if (_playlistVisibility == Visibility.Visible)
                {
                    ScrollList(_mainViewModel.SelectedPlaylistItem);
                }
            }
        }
        public virtual Visibility PlayListEmptyVisibility
        {
            get { return _playListEmptyVisibility; }
            set { _playListEmptyVisibility = value;
                this.RaisePropertyChanged("PlayListEmptyVisibility");
            }
        }
        public virtual Visibility PlayListONVisibility
        {
            get { return _playListONVisibility; }
            set { _playListONVisibility = value;
                this.RaisePropertyChanged("PlayListONVisibility");
            }
        }
        public virtual Visibility PlayListOFFVisibility
        {
            get { return _playListOFFVisibility; }
            set
            {
                this._playListOFFVisibility = value;
                RaisePropertyChanged("PlayListOFFVisibility");
            }
        }

        public virtual Visibility ChapterVisibility {
            get {
                return this._chapterVisibility;
            }
            set {
                this._chapterVisibility = value;
                this.RaisePropertyChanged("ChapterVisibility");
            }
        }

        public virtual Visibility ChapterONVisibility
        {
            get { return _ChapterONVisibility; }
            set { _ChapterONVisibility = value;
                this.RaisePropertyChanged("ChapterONVisibility");
            }
        } 
        public virtual Visibility ChapterOFFVisibility
        {
            get { return _ChapterOFFVisibility; }
            set
            {
                this._ChapterOFFVisibility = value;
                RaisePropertyChanged("ChapterOFFVisibility");
            }
        }



        private void WindowClose(object sender=null)
        {
            log.Debug("プレイリスト閉じる");
            // Closing goes through MainViewModel's PlayListButton; this class keeps no open or
            // closed state of its own.
            _mainViewModel.PlayListButton.ClosePlayList();
        }

        public Command WindowCloseCommnad
        {
            get
            {
                // Built on first read and reused; its can-execute check always returns true.
                if (this._windowCloseCommand == null)
                {
                    log.Debug("プレイリストを閉じるコマンド初期化");
                    _windowCloseCommand = new Command(WindowClose, delegate(object o) { return true; });
                }
                return this._windowCloseCommand;
            }
        }
    }
}
