/*
 * Parses WebVTT text into caption items, each with a begin time, an end time and text. ParseWebVTT
 * scans line by line for timing lines, collects the non-blank lines that follow as the cue text,
 * and converts both timestamps with ParseTime. Items are produced lazily, so the parsing runs
 * while the caller enumerates the result.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace TORVATRA.Player.Silverlight.ViewModel
{
	/// <summary>
	/// 字幕の1項目（表示の開始・終了時刻と本文）
	/// </summary>
	public class CaptionItem
	{
		/// <summary>
		/// Hours are optional, and anything after the end timestamp, such as cue settings, is
		/// ignored. ExplicitCapture keeps only the named groups.
		/// </summary>
		private static readonly Regex TimingLine = new Regex(
			@"^\s*(?<begin>(\d+:)?\d{2}:\d{2}\.\d{3})\s+-->\s+(?<end>(\d+:)?\d{2}:\d{2}\.\d{3})", RegexOptions.ExplicitCapture);

		public TimeSpan Begin { get; private set; }
		public TimeSpan End { get; private set; }
		public string Content { get; private set; }

		/// <summary>
		/// WebVTTの文字列から字幕項目を読み出します。キューの識別子とタイミングの設定は読み飛ばし、
		/// タイミング行に続く空行までの行を本文（改行区切り）にします。
		/// </summary>
		public static IEnumerable<CaptionItem> ParseWebVTT(string vtt)
		{
			// CRLF and lone CR both become LF before splitting; null input counts as empty and
			// yields no items.
			string[] lines = (vtt ?? "").Replace("\r\n", "\n").Replace('\r', '\n').Split('\n');
			for (int i = 0; i < lines.Length; i++)
			{
				Match m = TimingLine.Match(lines[i]);
				if (!m.Success) continue;
				List<string> text = new List<string>();
				// Text ends at the first blank or whitespace-only line, or at the end of input.
				// Advancing i means text lines are never tested again as timing lines.
				while (i + 1 < lines.Length && lines[i + 1].Trim().Length > 0)
				{
					text.Add(lines[++i]);
				}
				yield return new CaptionItem
				{
					Begin = ParseTime(m.Groups["begin"].Value),
					End = ParseTime(m.Groups["end"].Value),
					Content = string.Join("\n", text),
				};
			}
		}

		private static TimeSpan ParseTime(string text)
		{
			string[] parts = text.Split(':');
			// "01:02:03.500" gives 1 h 2 min 3.5 s; "02:03.500" has two parts, so the hours are 0.
			int hours = parts.Length == 3 ? int.Parse(parts[0], CultureInfo.InvariantCulture) : 0;
			int minutes = int.Parse(parts[parts.Length - 2], CultureInfo.InvariantCulture);
			double seconds = double.Parse(parts[parts.Length - 1], CultureInfo.InvariantCulture);
			// Seconds are rounded to whole milliseconds so that double error cannot shift them:
			// 3.5 becomes 3500 ms.
			return new TimeSpan(hours, minutes, 0) + TimeSpan.FromMilliseconds(Math.Round(seconds * 1000));
		}
	}
}
