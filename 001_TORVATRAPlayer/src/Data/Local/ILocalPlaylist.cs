#region Using


using TORVATRA.File;

#endregion

namespace TORVATRA.Player.Data.Local
{
	/// <summary>
	/// ローカルプレイリストインタフェース
	/// </summary>
	public interface ILocalPlaylist : IPlaylist
	{
		/// <summary>ファイル</summary>
		IFile File { get; }

		/// <summary>プレイリストパス</summary>
		string PlaylistPath { get; }

		/// <summary>チャプターパス</summary>
		string ChapterPath { get; }
	}
}
