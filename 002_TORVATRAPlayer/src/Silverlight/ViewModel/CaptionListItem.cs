/*
 * One caption language, with its code and its display name.
 */
using System.Collections.Generic;

namespace TORVATRA.Player.Silverlight.ViewModel
{
	/// <summary>
	/// 字幕リストの1言語
	/// </summary>
	public class CaptionListItem
	{
		/// <param name="captionList">字幕リスト</param>
		/// <param name="language">言語コードと表示名</param>
		public CaptionListItem(CaptionListViewModel captionList, KeyValuePair<string, string> language)
		{
			// The pair's key is the language code and its value is the display name.
			Code = language.Key;
			Name = language.Value;
		}

		/// <summary>言語コード</summary>
		public string Code { get; private set; }

		/// <summary>表示名</summary>
		public string Name { get; private set; }
	}
}
