/*
 * Turns key events into player actions. Escape leaves full screen at any time. Enter, the arrow
 * keys and the chapter jumps act only while media is playing or paused: Enter toggles play and
 * pause, Left and Right reuse the chapter commands in the out-of-browser player, and Up and Down
 * select the previous or next playable playlist item by setting SelectedPlaylistItem.
 */
using System;
using System.Windows;
using System.Windows.Input;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// キーボード管理クラス
	/// </summary>
	public class KeyboardModel
	{
        /// <summary>ログ </summary>
        private static Logger log = new Logger(typeof(KeyboardModel));
        /// <summary>エラータイプ </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Logic_Control, MinorCode.MODEL_COMMON, ProcessType.MODEL_CTR_KEYBOARD);

		/// <summary>メインビューモデル </summary>
		private MainViewModel _mainViewModel;

        /// <summary>ローカルチェック </summary>
        private bool _isLocal;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="mainViewModel">メインビューモデル</param>
        public KeyboardModel(MainViewModel mainViewModel)
        {
			if (mainViewModel == null) throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
			_mainViewModel = mainViewModel;

            // Read once at construction. It decides for the object's lifetime whether Left and
            // Right do anything.
            _isLocal = Application.Current.IsRunningOutOfBrowser;

            // No CanExecute predicate is given, so every key event reaches Execute and the
            // filtering happens there.
            Command = new Command(Execute);
        }

        /// <summary>キー押下処理</summary>
        private void Execute(object sender)
		{
			// Escape is handled before the media checks, so it works even when nothing is loaded.
			KeyEventArgs args = sender as KeyEventArgs;
			if (args.Key == Key.Escape) Esc();

			if (_mainViewModel.MediaElement == null) return;
			// With no media playing or paused, the remaining keys are ignored.
			if (!_mainViewModel.MediaElement.IsPlaying && !_mainViewModel.MediaElement.IsPaused) return;

			switch (args.Key)
			{
				case Key.Enter: Enter(); break;
				case Key.Left: Left(); break;
				case Key.Right: Right(); break;
				case Key.Up: Up(); break;
				case Key.Down: Down(); break;
			}
        }

        /// <summary>処理名</summary>
        public Command Command { get; private set; }

		/// <summary>Enterキー</summary>
		private void Enter()
		{
			// Enter toggles: playing media is paused and paused media resumes.
			if (_mainViewModel.MediaElement.IsPlaying) _mainViewModel.Media.Pause();
			else if (_mainViewModel.MediaElement.IsPaused) _mainViewModel.Media.Play();
		}
		/// <summary>←キー</summary>
		private void Left()
		{
            if (_isLocal)
            {
                MainLocalViewModel e = _mainViewModel as MainLocalViewModel;
                if (e == null) return;

                // Checking CanExecute first runs the chapter jump only under the same conditions
                // the on-screen button needs, which also covers the handler's unchecked play info.
                if (e.Chapter.PrevChapterButtonCommand.CanExecute(null)) e.Chapter.PrevChapterButtonCommand.Execute(null);
            }
		}
        /// <summary>→キー</summary>
		private void Right()
		{
            if (_isLocal)
            {
                MainLocalViewModel e = _mainViewModel as MainLocalViewModel;
                if (e == null) return;

                if (e.Chapter.NextChapterButtonCommand.CanExecute(null)) e.Chapter.NextChapterButtonCommand.Execute(null);
            }
		}
		/// <summary>↑キー</summary>
		private void Up()
		{
			// At the edge of the list no item is returned and the selection stays as it is.
			IPlaylistItem item = _mainViewModel.GetPlayableBeforeNow();
			if (item != null)
			{
                log.Debug(string.Format("プレイリスト前再生(キーボード上) index={0} Name={1}", item.Index, item.Name));
				_mainViewModel.SelectedPlaylistItem = item;
			}
		}
		/// <summary>↓キー</summary>
		private void Down()
		{
			IPlaylistItem item = _mainViewModel.GetPlayableAfterNow();
			if (item != null)
			{
                log.Debug(string.Format("プレイリスト次再生(キーボード下) index={0} Name={1}", item.Index, item.Name));
				_mainViewModel.SelectedPlaylistItem = item;
			}
		}
		/// <summary>Escキー</summary>
		private void Esc()
		{
			// The display-mode switch is called only when already full screen, so Escape can leave
			// full screen but never enter it.
			if (Application.Current.Host.Content.IsFullScreen) _mainViewModel.ChangeDisplayMode.ChangeDisplayMode();
		}
	}
}
