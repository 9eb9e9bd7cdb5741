/*
 * Adds, removes and jumps between chapter marks for local media. Each action is a command, and
 * every predicate needs the media element to be playing or paused. Add and remove change the
 * chapter list and draw a short fading marker over the seek bar at the chapter's pixel offset.
 * They then hand the chapter data to the seek bar and playlist panel, refresh the commands through
 * ChangeStatus, and write the chapter file, logging a CommonError without rethrowing it. Previous
 * and next only move the media position.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Microsoft.SilverlightMediaFramework.Core;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Silverlight.Model.WebAPI;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
    /// <summary>
    /// チャプター管理クラス
    /// </summary>
    public class ChapterModel
    {
        /// <summary>ログ </summary>
        private static Logger log = new Logger(typeof(ChapterModel));
        /// <summary>エラータイプ </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Logic_Control, MinorCode.MODEL_LOCAL, ProcessType.MODEL_CHAPTER);

        /// <summary>メインビューモデル</summary>
        private MainLocalViewModel _mainViewModel;

        /// <summary>チャプター追加シェイプ </summary>
        private AddChapterMaker _addMakers = new AddChapterMaker();

        /// <summary>チャプター削除シェイプ </summary>
        private RemoveChapterMaker _removeMakers;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="mainViewModel">メインビューモデル</param>
        public ChapterModel(MainLocalViewModel mainViewModel)
        {
            // Every handler dereferences the view model, so a null one is rejected here rather
            // than failing later inside a command.
            if (mainViewModel == null) throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
            _mainViewModel = mainViewModel;

            // Each command pairs a handler with its predicate. The predicates are re-read only
            // when ChangeStatus raises CanExecuteChanged.
            AddChapterCommand = new Command(AddChapter, CanAddChapter);
            RemoveChapterCommand = new Command(RemoveChapter, CanRemoveChapter);
            PrevChapterButtonCommand = new Command(PrevChapterButton, CanPrevChapterButton);
            NextChapterButtonCommand = new Command(NextChapterButton, CanNextChapterButton);
        }

        /// <summary>状態変更</summary>
        public void ChangeStatus()
        {
            // Adding or removing a chapter can change what remove and next allow, so all four
            // commands and the playlist panel's chapter delete command are re-evaluated together.
            AddChapterCommand.RaiseCanExecuteChanged();
            RemoveChapterCommand.RaiseCanExecuteChanged();
            PrevChapterButtonCommand.RaiseCanExecuteChanged();
            NextChapterButtonCommand.RaiseCanExecuteChanged();
            _mainViewModel.PlayListContext.ChapterDeleteButtonCommand.RaiseCanExecuteChanged();
        }
        #region 追加
        /// <summary>チャプター追加</summary>
        private void AddChapter(object sender)
        {
            // Only LocalPlayInfo carries chapters, so other play info makes the command do
            // nothing.
            LocalPlayInfo info = _mainViewModel.PlayInfo as LocalPlayInfo;
            if (info == null) return;

            // The chapter is stored at the current position before any drawing. If the seek bar is
            // missing below, the method ends with the chapter added but without refreshing the
            // displays or writing the file.
            info.Chapter.AddChapter(_mainViewModel.MediaElement.Position);

			// Stopping and removing the previous marker keeps at most one add marker on screen. On
			// the first call the field holds a marker that was never added, so Remove finds
			// nothing.
			_addMakers.AddChapterFadeOut.Stop();
			_mainViewModel.ControlContener.Children.Remove(_addMakers);

			Control.SeekBarSlider SeekBarLocal = _mainViewModel.SeekBar.SeekBar;
			if (SeekBarLocal == null) return;

			// Seconds are mapped to pixels over the usable track (slider width minus thumb width),
			// plus half a thumb so the point matches the thumb centre. For example, 30 s with
			// Maximum 120, slider 500 and thumb 20 gives 30*480/120+10 = 130.
			double MarginX = Math.Round((_mainViewModel.MediaElement.Position.TotalSeconds
										 * (SeekBarLocal.ActualWidth - SeekBarLocal.m_horizontalThumb.ActualWidth)
										 / SeekBarLocal.Maximum)
										+ (SeekBarLocal.m_horizontalThumb.ActualWidth / 2));

			_addMakers = new AddChapterMaker();
			// The marker's left edge is set 13.5 px left of the computed point, and −21 lifts it
			// above its cell. With the example point of 130, the margin is 116.5.
			_addMakers.Margin = new Thickness(MarginX - 13 - 0.5, -21, 0, 0);
			_addMakers.HorizontalAlignment = HorizontalAlignment.Left;
			_addMakers.VerticalAlignment = VerticalAlignment.Top;
			// Top-left alignment in grid column 2 makes the margin act as an offset from that
			// cell's corner.
			_addMakers.SetValue(Grid.ColumnProperty, 2);
			_mainViewModel.ControlContener.Children.Add(_addMakers);
			_addMakers.AddChapterFadeOut.Begin();

			// Re-assigning the chapter data makes the seek bar redraw its marks and the playlist
			// panel re-list the chapters.
			_mainViewModel.SeekBar.SeekBar.ChapterInfo = info.Chapter;
			_mainViewModel.PlayListContext.ChapterList = info.Chapter.Item;
			ChangeStatus();

			// チャプターファイル更新
			try { info.Chapter.WriteChapter(); }
			catch (CommonError ex) { log.Error("チャプターファイル保存失敗", ex); }
        }
        /// <summary>チャプター追加有効判定</summary>
        private bool CanAddChapter(object o)
        {
			// The chapter time is taken from the current position, so adding needs loaded media
			// that is playing or paused.
			if (_mainViewModel.MediaElement == null) return false;
			return _mainViewModel.MediaElement.IsPlaying || _mainViewModel.MediaElement.IsPaused;
        }

        /// <summary>チャプター追加</summary>
        public Command AddChapterCommand { get; private set; }
        #endregion
        #region 削除
        /// <summary>チャプター削除</summary>
        private void RemoveChapter(object sender)
        {
            LocalPlayInfo info = _mainViewModel.PlayInfo as LocalPlayInfo;
            if (info == null) return;

            // The chapter removed is whichever one GetPrevChapter returns for the current
            // position. When it returns none, nothing changes.
            ChapterItem item = info.Chapter.GetPrevChapter(_mainViewModel.MediaElement.Position);
            if (item == null) return;

            info.Chapter.RemoveChapter(item);

			// Unlike the add marker, this field starts null and is set only after the first
			// removal, so it is checked first.
			if (_removeMakers != null)
			{
				_removeMakers.FadeOut.Stop();
				_mainViewModel.ControlContener.Children.Remove(_removeMakers);
			}

			Control.SeekBarSlider SeekBarLocal = _mainViewModel.SeekBar.SeekBar;
			if (SeekBarLocal == null) return;

			// Same pixel mapping as AddChapter, but it uses the removed chapter's time so the
			// marker shows where that mark was.
			double MarginX = Math.Round((item.Time.TotalSeconds
										 * (SeekBarLocal.ActualWidth - SeekBarLocal.m_horizontalThumb.ActualWidth) 
										 / SeekBarLocal.Maximum) 
										+ (SeekBarLocal.m_horizontalThumb.ActualWidth / 2));

			_removeMakers = new RemoveChapterMaker();
			_removeMakers.Margin = new Thickness(MarginX - 13 - 0.5, -21, 0, 0);
			_removeMakers.HorizontalAlignment = HorizontalAlignment.Left;
			_removeMakers.VerticalAlignment = VerticalAlignment.Top;
			_removeMakers.SetValue(Grid.ColumnProperty, 2);
			_mainViewModel.ControlContener.Children.Add(_removeMakers);
			_removeMakers.FadeOut.Begin();
			
			_mainViewModel.SeekBar.SeekBar.ChapterInfo = info.Chapter;
			_mainViewModel.PlayListContext.ChapterList = info.Chapter.Item;
			ChangeStatus();

			// チャプターファイル更新
			try { info.Chapter.WriteChapter(); }
			catch (CommonError ex) { log.Error("チャプターファイル保存失敗", ex); }
        }
        /// <summary>チャプター削除有効判定</summary>
        private bool CanRemoveChapter(object o)
        {
            // The predicate repeats each precondition the handler relies on: media playing or
            // paused, local play info and chapter data.
            if (_mainViewModel.MediaElement == null || (!_mainViewModel.MediaElement.IsPlaying && !_mainViewModel.MediaElement.IsPaused)) return false;

            LocalPlayInfo info = _mainViewModel.PlayInfo as LocalPlayInfo;
            if (info == null || info.Chapter == null) return false;

            ChapterItem item = info.Chapter.GetPrevChapter(_mainViewModel.MediaElement.Position);
            // A chapter at exactly 0 s is never removable, because the check requires a positive
            // time.
            if (item != null) return item.Time.TotalSeconds > 0;
            else return false;
        }
		/// <summary>チャプター削除</summary>
		public Command RemoveChapterCommand { get; private set; }
        #endregion

        #region 前のチャプター再生ボタン
        /// <summary>前のチャプターボタン</summary>
        private void PrevChapterButton(object sender)
        {
            // info is not checked for null here; the command is reached only through the
            // CanExecute check, which allows it only for local media with chapters that is playing
            // or paused.
            LocalPlayInfo info = _mainViewModel.PlayInfo as LocalPlayInfo;
            // The search starts 2 s before the position, so a press shortly after a chapter start
            // can reach an earlier chapter instead of restarting the current one.
            ChapterItem item = info.Chapter.GetPrevChapter(_mainViewModel.MediaElement.Position - TimeSpan.FromSeconds(2));
            // item==nullはチャプターの先頭位置

            _mainViewModel.MediaElement.Position = (item != null) ? item.Time : new TimeSpan();
        }
        /// <summary>前のチャプターボタン有効判定</summary>
        private bool CanPrevChapterButton(object o)
        {
            // The predicate doesn't ask for an earlier chapter, because the handler falls back to
            // position zero when none is found.
            if (_mainViewModel.MediaElement == null || (!_mainViewModel.MediaElement.IsPlaying && !_mainViewModel.MediaElement.IsPaused)) return false;
            LocalPlayInfo info = _mainViewModel.PlayInfo as LocalPlayInfo;
            return info != null && info.Chapter != null;
        }
		/// <summary>前のチャプターボタン</summary>
		public Command PrevChapterButtonCommand { get; private set; }
        #endregion

        #region 次のチャプター再生ボタン
        /// <summary>次のチャプターボタン</summary>
        public void NextChapterButton(object sender)
        {
            LocalPlayInfo info = _mainViewModel.PlayInfo as LocalPlayInfo;
            // The search starts 2 s ahead, so a chapter less than 2 s after the position is passed
            // over. When nothing is found, the position stays unchanged.
            ChapterItem item = info.Chapter.GetNextChapter(_mainViewModel.MediaElement.Position + TimeSpan.FromSeconds(2));
            if (item != null) _mainViewModel.MediaElement.Position = item.Time;
        }
        /// <summary>次のチャプターボタン有効判定</summary>
        private bool CanNextChapterButton(object o)
        {
            if (_mainViewModel.MediaElement == null || (!_mainViewModel.MediaElement.IsPlaying && !_mainViewModel.MediaElement.IsPaused)) return false;

            LocalPlayInfo info = _mainViewModel.PlayInfo as LocalPlayInfo;
            if (info == null || info.Chapter == null) return false;

            ChapterItem item = info.Chapter.GetNextChapter(_mainViewModel.MediaElement.Position);
			// A found chapter at 0 s counts as unavailable, matching the rule in CanRemoveChapter.
			if (item != null) return item.Time.TotalSeconds > 0;
			else return false;
        }
        /// <summary>次のチャプターボタン</summary>
        public Command NextChapterButtonCommand { get; private set; }
        #endregion
    }
}
