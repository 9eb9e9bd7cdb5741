#region Using

using System;
using System.Collections.Generic;

#endregion

namespace TORVATRA.Player.Data
{
	/// <summary>
	/// チャプター情報管理インターフェース
	/// </summary>
	public interface IChapterInfo
	{
		/// <summary>
		/// チャプターリストの対象となる再生情報を取得します。
		/// </summary>
		IPlayInfo PlayInfo { get; }

		/// <summary>
		/// チャプターのリストを取得します。
		/// </summary>
		IList<ChapterItem> Item { get; }

		/// <summary>
		/// チャプターファイルを書き込みます。
		/// </summary>
		void WriteChapter();

		/// <summary>
		/// チャプターへ新規チャプターを追加します。
		/// </summary>
		/// <param name="position">再生地点</param>
		void AddChapter(TimeSpan position);

		/// <summary>
		/// チャプターから削除する
		/// </summary>
		/// <param name="chapterItem">対象のチャプター項目</param>
		void RemoveChapter(ChapterItem chapterItem);

		/// <summary>
		/// チャプターから指定ポジションの前に境界されるチャプターを取得します。
		/// </summary>
		/// <param name="position">ポジション</param>
		/// <returns>チャプター項目</returns>
		ChapterItem GetPrevChapter(TimeSpan position);

		/// <summary>
		/// チャプターから指定ポジションの後に境界されるチャプターを取得します。
		/// </summary>
		/// <param name="position">ポジション</param>
		/// <returns>チャプター項目</returns>
		ChapterItem GetNextChapter(TimeSpan position);

		/// <summary>ファイル名（本体）</summary>
		String FileName { get; }

		/// <summary>ファイル名（フルパス）</summary>
		String FileFullPath { get; }
	}
}
