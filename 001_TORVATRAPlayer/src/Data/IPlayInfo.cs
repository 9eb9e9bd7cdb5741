#region Using

using System;
using System.Collections.Generic;

#endregion

namespace TORVATRA.Player.Data
{
	/// <summary>
	/// 再生情報インタフェース
	/// </summary>
	public interface IPlayInfo
	{
		/// <summary>
		/// Url
		/// </summary>
		IPlayUri SelectPlayUri { get; set; }

		/// <summary>
		/// The play URLs that SelectPlayUri is chosen from.
		/// </summary>
		IList<IPlayUri> PlayUris { get; }

		/// <summary>
		/// The playlist item that this play information belongs to.
		/// </summary>
		IPlaylistItem Parent { get; }
	}

	/// <summary>
	/// 再生URLインタフェース
	/// </summary>
	public interface IPlayUri
	{
		// 再生urlオブジェクト
		Uri Url { get; }
	}
}
