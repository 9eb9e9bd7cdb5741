/*
 * Opens a local .wmv file chosen in a dialog or dropped on the player, and also plays
 * file-association paths through PlayWMVFile. Both entry commands first note whether playback is
 * stopped and reset the display. They clear the source when playback was stopped and check the
 * extension. Then they pass the full path to PlayWMVFile, which wraps it in a new
 * LocalPlaylistItem and makes it the selected playlist item. Rejections and failures show a
 * message and may bring the welcome screen back.
 */
using System;
using System.Windows;
using System.IO;
using System.Windows.Controls;
using TORVATRA.Common;
using TORVATRA.Log;
using TORVATRA.File;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Player.SmoothStreaming;
using TORVATRA.Player.ViewModel;
using TORVATRA.Util;
using TORVATRA.Error;
using TORVATRA.Player.Silverlight.Control;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// ファイルを開く 担当
	/// </summary>
	/// <since>16.0</since>
	public class OpenFileModel
	{

		#region メンバーフィールド
		/// <summary>
		/// ログ
		/// </summary>
		private static Logger log = new Logger(typeof(OpenFileModel));
		/// <summary>
		/// プロセス分類
		/// </summary>
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.CONTROL, MinorCode.ZZZEMPTY, ProcessType.FILEOPEN);

		/// <summary>
		/// ローカルメインビューモデル
		/// </summary>
		private MainLocalViewModel _mainViewModel;

		/// <summary>
		/// メッセージリソース
		/// </summary>
		private MessageResourceViewModel _message;
		#endregion

		#region プロパティ
		/// <summary>
		/// ダイアログ表示OK/NG
		/// </summary>
		public Command ShowDialogCommnad { get; private set; }

		/// <summary>
		/// ファイル D＆D
		/// </summary>
		public Command FileDropCommand { get; private set; }
		#endregion


		#region コンストラクタ

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="mainMainViewModel">メインローカルビューモデルのインスタンス</param>
		public OpenFileModel(
			MainLocalViewModel mainLocalViewModel
			)
		{
			// A null view model fails construction, so the commands below can use _mainViewModel
			// without checking it.
			if (null == mainLocalViewModel)
			{
				throw new ArgumentNullAssert("mainLovalViewModel", 0, _errorType);
			}			

			// ローカルメインビューモデルのインスタンスを保持
			_mainViewModel = mainLocalViewModel;

			// メッセージリソースを保持する
			_message = _mainViewModel.MessageResource;

			// コマンドの初期化
			ShowDialogCommnad = new Command(ShowDialog);
			// ShowDialog is private, so binding through ShowDialogCommnad is the only way to reach
			// it.
			FileDropCommand = new Command(FileDrop);
		}
		#endregion

		/// <summary>
		/// Hides the welcome view and closes the playlist and settings panels. CloseSetting reads
		/// the settings toggle directly, so the settings button must have loaded before this runs.
		/// </summary>
		private void InitializeDisplay()
		{
			// プレーヤー起動時全体表示にする
			_mainViewModel.WelcomeWindowVisibility = Visibility.Collapsed;

			// プレイリスト開いていれば閉じる
			_mainViewModel.PlayListButton.ClosePlayList();

			// 設定が開いていれば閉じる
			_mainViewModel.SettingButton.CloseSetting();

			//フルスクリーンなら通常に戻す
			if (Application.Current.Host.Content.IsFullScreen)
			{
				// Runs only while full screen is on, to switch back to the normal window.
				_mainViewModel.ChangeDisplayMode.ChangeDisplayMode(null);
			}
		}

		/// <summary>
		/// WMVファイル再生準備を行う
		/// </summary>
		/// <param name="path">WMVファイルのパス</param>
		public void PlayWMVFile(string path)
		{
			// A new LocalPlaylist is built from the configured playlist and chapter folders on
			// every call.
			try
			{
				// プレイリストの作成
				LocalPlaylist localPlaylist = new LocalPlaylist(new LocalFile(),
					_mainViewModel.LocalFolderPathSettings.Playlist,
					_mainViewModel.LocalFolderPathSettings.Chapter);

				// プレイリストアイテムの作成
				LocalPlaylistItem local = new LocalPlaylistItem(localPlaylist, path);

				// プレーヤーラインに反映する
				_mainViewModel.SelectedPlaylistItem = local;
			}
			catch (CommonError e)
			{
				// CommonError failures are shown with their details; any other exception is shown
				// with the message alone.
				_mainViewModel.ShowErrorMessage(_message.Err_PlayerContenerIF_DL_FileOpen_Exception, true, e);
			}
			catch (Exception)
			{
				_mainViewModel.ShowErrorMessage(_message.Err_PlayerContenerIF_DL_FileOpen_Exception, true);
			}
		}

		/// <summary>
		/// ファイルドロップ
		/// </summary>
		/// <param name="parameter">パラメータ</param>
		public void FileDrop(object parameter)
		{
			// isStop is taken before InitializeDisplay. The original playback state then decides
			// both whether the source is cleared and whether the welcome view returns on a
			// rejection.
			FileInfo file = null;

			// プレイヤー動作状況による赤初
			bool isStop = !(_mainViewModel.MediaElement.IsPaused || _mainViewModel.MediaElement.IsPlaying);
			try
			{
				InitializeDisplay();

				// 停止中であれば、ソースをクリアしておく
				if (isStop)
				{
					_mainViewModel.MediaElement.ClearSource();
				}

				// A parameter that is not a FileInfo array, or an empty array, ends silently. By
				// then the display has already been reset and the source may have been cleared.
				FileInfo[] files = parameter as FileInfo[];

				// 単一ファイルのD&Dで返ってくる配列の数は必ず1です。
				if (files == null || files.Length == 0)
				{
					return;
				}

				// Only the first dropped file is used.
				file = files[0];

				// Extension includes the leading dot and is lower-cased, so "Movie.WMV" gives
				// ".wmv" and passes.
				string extension = file.Extension.ToLower();

				if (!".wmv".Equals(extension))
				{
					// ストップを解除する（全体表示に戻す）
					if (isStop)
					{
						// InitializeDisplay hid the welcome view, so it is restored only if
						// nothing was playing or paused before the drop.
						_mainViewModel.WelcomeWindowVisibility = Visibility.Visible;
					}

					// WMVでないならエラーにして抜ける
					_mainViewModel.ShowErrorMessage(_message.Err_PlayerContenerIF_DL_DragAndDrop_NotSupported, false);
					return;
				}

				PlayWMVFile(file.FullName);
			}
			catch (Exception)
			{
				// ストップを解除する（全体表示に戻す）
				if (_mainViewModel.MediaElement.IsOpen == false)
				{
					// On an unexpected failure, IsOpen rather than isStop decides whether to
					// restore the welcome view.
					_mainViewModel.WelcomeWindowVisibility = Visibility.Visible;
				}

				_mainViewModel.ShowErrorMessage(_message.Err_PlayerContenerIF_DL_DragAndDrop_Extension_Exception, false);
			}

		}

		/// <summary>
		/// Same flow as FileDrop, but the file comes from a single-selection dialog whose filter is
		/// taken from the message resources.
		/// </summary>
		private void ShowDialog(object sender)
		{
			FileInfo file = null;

			// プレイヤー動作状況による赤初
			bool isStop = !(_mainViewModel.MediaElement.IsPaused || _mainViewModel.MediaElement.IsPlaying);
			try
			{
				InitializeDisplay();

				OpenFileDialog openFileDlg = new OpenFileDialog();

				// ファイルを開くダイアログの設定
				openFileDlg.Filter = _message.SYS_PlayerContenerIF_DL_FileOpen_FileFilter;
				openFileDlg.Multiselect = false;

				// 停止中であれば、ソースをクリアしておく
				if (isStop)
				{
					_mainViewModel.MediaElement.ClearSource();
				}

				bool? dialogResult = null;

				// ダイアログを表示する
				try
				{
					// If showing the dialog throws, the error is shown and logged and the method
					// returns without restoring the welcome view.
					dialogResult = openFileDlg.ShowDialog();
				}
				catch( Exception e )
				{
					// ファイルオープンが失敗した場合
					_mainViewModel.ShowErrorMessage(_message.Err_PlayerContenerIF_DL_DragAndDrop_NotSupported, false);

					log.Error("ファイルオープン失敗", e);

					return;
				}

				// ファイルが選択されなかったら
				if (dialogResult == null || dialogResult == false)
				{
					// ストップを解除する（全体表示に戻す）
					if (isStop)
					{
						// A null or false result means the dialog was cancelled.
						_mainViewModel.WelcomeWindowVisibility = Visibility.Visible;
					}


					// 何もせず終了
					return;
				}

				// FullName of this FileInfo supplies the path passed to PlayWMVFile.
				file = openFileDlg.File;

				string extension = file.Extension.ToLower();

				// ファイルの拡張子がwmvなら
				if (!".wmv".Equals(extension))
				{
					// ストップを解除する（全体表示に戻す）
					if (_mainViewModel.MediaElement.IsOpen == false)
					{
						// Unlike the cancel and drop paths, a rejected extension here checks
						// IsOpen rather than isStop.
						_mainViewModel.WelcomeWindowVisibility = Visibility.Visible;
					}

					// wmvでなければエラーにして抜ける
					_mainViewModel.ShowErrorMessage(_message.Err_PlayerContenerIF_DL_DragAndDrop_NotSupported, false);
					return;
				}

				PlayWMVFile(file.FullName);
			}
			catch (Exception)
			{
				// ストップを解除する（全体表示に戻す）
				if (_mainViewModel.MediaElement.IsOpen == false)
				{
					// Any failure after the dialog closes reports the file-open message.
					_mainViewModel.WelcomeWindowVisibility = Visibility.Visible;
				}

				_mainViewModel.ShowErrorMessage(_message.Err_PlayerContenerIF_DL_FileOpen_Exception, false);
			}
		}
	}
}
