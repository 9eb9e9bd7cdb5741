using System.Collections.Generic;

namespace TORVATRA.Player.Data
{
	/// <summary>
	/// プレイリスト情報インタフェース
	/// </summary>
	public interface IPlaylist
	{
		/// <summary>
		/// プレイリストのリストを取得します。
		/// </summary>
		IList<IPlaylistItem> Item { get; }

		/// <summary>
		/// プレイリスト名を取得します。
		/// </summary>
		string Name { get; }
	}

	/// <summary>
	/// プレイリスト項目インタフェース
	/// </summary>
	public interface IPlaylistItem
	{
		/// <summary> index番号 </summary>
		int Index { get; }

		/// <summary> 名前 </summary>
		string Name { get; }

		/// <summary> 商品ＩＤ </summary>
		string ShortName { get; }

		/// <summary>再生情報インタフェース </summary>
		IPlayInfo PlayInfo { get; set; }

		/// <summary>
		/// 再生中かどうかをフラグチェック
		/// </summary>
		bool IsPlay { get; set; }

		/// <summary>
		/// 親のプレイリストを返します。
		/// </summary>
		IPlaylist Parent { get; }
	}
}
