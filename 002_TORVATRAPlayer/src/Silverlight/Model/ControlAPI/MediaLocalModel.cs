/*
 * Extends the shared media event handling for the local player. On load it checks a cached
 * player-info JSON stored under the running application version, then requests fresh player info,
 * runs base loading and plays a .wmv handed over through file association. On open it passes the
 * LocalPlayInfo chapter data to the seek bar, the playlist context and the chapter view. On stop
 * it clears the seek bar chapters and shows the welcome screen when nothing is selected. The
 * overrides call the base MediaModel before their own steps, except MediaLoaded, which calls it
 * part way through or not at all.
 */
using System;
using System.Windows;
using TORVATRA.Log;
using TORVATRA.Error;
using TORVATRA.Common;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Model;
using TORVATRA.Player.Silverlight.Model.WebAPI;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Player.SmoothStreaming;
using TORVATRA.Player.ViewModel;
using TORVATRA.Environment;
using TORVATRA.Util;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// メディアのイベントの担当
	/// </summary>
	/// <since>16.0</since>
	public class MediaLocalModel : MediaModel
	{

		#region メンバーフィールド
		//< Log

		private static Logger log = new Logger(typeof(MainBrowserViewModel));

		// プロセス分類
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.PMM, MinorCode.ZZZEMPTY, ProcessType.PMMINIT);

		// メインビューモデル
		private MainLocalViewModel _mainLocalViewModel = null;
		//> メンバーフィールド
		#endregion

		#region コンストラクタ
		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="mainLocalViewModel">メインビューモデル</param>
		public MediaLocalModel(MainLocalViewModel mainLocalViewModel)
			: base(mainLocalViewModel)
		{
			// Kept as the local-typed view model so local members such as OpenFile, Chapter and
			// LocalFolderPathSettings can be reached. The callback assigned below goes through the
			// type name, so every LocalPlaylistItem shares one handler.
			_mainLocalViewModel = mainLocalViewModel;

			//< チャプターリストメニューのコールバック登録
			LocalPlaylistItem.PlayChackChangedProc = PlayChackChangedProc;
			//> チャプターリストメニューのコールバック登録

		}

		/// <summary>
		/// メディアロード時
		/// </summary>
		/// <param name="parameter">パラメータ</param>
		protected override void MediaLoaded(object parameter)
		{
			//ローカルプレーヤー情報キャッシュ取得
			var settings = EvteNorSettings.getInstance();
			// A blank cache skips the checks and goes straight to the player-info request.
			var json = settings.LocalPlayerInfo;
			if (!String.IsNullOrWhiteSpace(json))
			{
				//バージョンチェック
				var version = EvteNorSettings.getInstance().LocalPlayerInfoSetVersion;
				// The cached info is used only if it was stored under the running application
				// version.
				if (ServiceCode.Instance.ApplicationVersion.Equals(version))
				{
					var local = new LocalPlayerInfo(json);
					// When an update is required, the information window is shown and the method
					// returns early, skipping the info request, base loading and file association.
					if (local.updateMust)
					{
						_mainLocalViewModel.ShowInformationWindow(local);
						return;
					}
				}
				// Reached on a version mismatch or when no update is required, so the stored
				// version is reset in both cases.
				EvteNorSettings.getInstance().LocalPlayerInfoSetVersion = null;
			}
			// ローカルプレーヤー情報取得
			new GetPlayerInfoModel(_mainLocalViewModel).execute();

			// Base loading runs only after the player-info request has been issued.
			base.MediaLoaded(parameter);

			var fileAssociation = LocalFileAssociationSettings.getInstance();

			// エクスプローラから渡されたファイルパスを再生する
			if (!String.IsNullOrWhiteSpace(fileAssociation.FileName))
			{
				// Only .wmv names are played. CurrentPath and FileName are joined with no
				// separator, so CurrentPath must already end with one.
				if (fileAssociation.FileName.HasExtension(".wmv"))
				{
					// wmvの場合は再生準備を行う
					// 引数で渡されたのは既に登録済みのファイルなので、
					// そのまま再生準備を行う
					_mainLocalViewModel.OpenFile.PlayWMVFile(fileAssociation.CurrentPath + fileAssociation.FileName);
				}
			}
		}

		/// <summary>
		/// メディアオープン時
		/// </summary>
		/// <param name="parameter">パラメータ</param>
		protected override void MediaOpened(object parameter)
		{
			base.MediaOpened(parameter);

			// PlayInfo must be a LocalPlayInfo with a non-null Chapter. The seek bar markers and
			// the playlist chapter list both come from this one object.
			_mainLocalViewModel.SeekBar.SeekBar.ChapterInfo = (_mainLocalViewModel.PlayInfo as LocalPlayInfo).Chapter;

			_mainLocalViewModel.PlayListContext.ChapterList = (_mainLocalViewModel.PlayInfo as LocalPlayInfo).Chapter.Item;

			// Chapter state is refreshed only after both lists are in place.
			_mainLocalViewModel.Chapter.ChangeStatus();



		}

		/// <summary>
		/// 更新
		/// </summary>
		protected override void Update(object o, EventArgs e)
		{
			base.Update(o, e);

			// Chapter state is re-evaluated after each base update, as well as when media opens.
			_mainLocalViewModel.Chapter.ChangeStatus();
		}

		/// <summary>
		/// ストップ
		/// </summary>
		public override void Stop(object obj = null)
		{
			// SeekBar stays null until the seek bar's Loaded command has run, hence the check.
			base.Stop(obj);

			// チャプターリストを空にする
			if (_mainLocalViewModel.SeekBar.SeekBar != null)
			{
				_mainLocalViewModel.SeekBar.SeekBar.ChapterInfo = null;
			}

			// 選択中のアイテムが無ければウェルカム画面を表示する
			if (_mainLocalViewModel.SelectedPlaylistItem == null)
			{
				// When an item is still selected, the welcome screen stays hidden.
				_mainLocalViewModel.WelcomeWindowVisibility = Visibility.Visible;
			}
		}
		#endregion
	}
}
