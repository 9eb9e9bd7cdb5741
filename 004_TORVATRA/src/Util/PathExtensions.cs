/*
 * Case-insensitive checks of whether a file name or URI ends with any of the given suffixes.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;

namespace TORVATRA.Util
{
public static class PathExtensions
{
	public static bool HasExtension( this string filename, params string[] extensions )
	{
		return extensions.Any( extension => filename.EndsWith( extension, StringComparison.OrdinalIgnoreCase ) );
	}

	public static bool HasExtension( this Uri uri, params string[] extensions )
	{
		// Strips everything from the first question mark on, so "a.png?v=2" matches ".png".
		return HasExtension( Regex.Replace( uri.OriginalString, @"\?.*$", "" ), extensions );
	}
}
}
