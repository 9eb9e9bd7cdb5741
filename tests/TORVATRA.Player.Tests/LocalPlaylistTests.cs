/*
 * Tests LocalPlaylist against a fresh temporary folder. The constructor writes three empty .wmv
 * files and one .txt file into playlist/, and Dispose deletes the whole folder. The assembly
 * attribute turns off parallel runs for every test class, since the classes share process-wide
 * state such as InitParams, the stored settings and the running App.
 */
using System;
using System.IO;
using System.Linq;
using TORVATRA.Environment;
using TORVATRA.Error;
using TORVATRA.File;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.Local;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class LocalPlaylistTests : IDisposable
{
	readonly string root = Path.Combine(Path.GetTempPath(), "torvatra-" + Guid.NewGuid().ToString("N")) + "/";

	public LocalPlaylistTests()
	{
		OSVersion.Initialize(OSVersion.Type.Linux, 6, 1, 0);
		Directory.CreateDirectory(root + "playlist");
		foreach (string name in new[] { "b.wmv", "a.wmv", "10.wmv", "notes.txt" })
		{
			File.WriteAllText(root + "playlist/" + name, "");
		}
	}

	public void Dispose()
	{
		Directory.Delete(root, true);
	}

	LocalPlaylist MakePlaylist()
	{
		LocalPlaylist playlist = new LocalPlaylist(new LocalFile(), root + "playlist/", root + "chapter/");
		playlist.MakePlaylist();
		return playlist;
	}

	[Fact]
	public void RefusesOtherExtensionsWithItsOwnError()
	{
		// Building an item straight from a file with another extension throws ArgumentAssert,
		// numbered 100 plus ArgumentError.
		ArgumentAssert e = Assert.Throws<ArgumentAssert>(() => new LocalPlaylistItem(MakePlaylist(), root + "playlist/notes.txt"));
		Assert.Equal(100 + (int)CommonType.ArgumentError, e.ErrorNumber);
	}

	[Fact]
	public void AnUnreadableChapterFileLeavesTheVideoPlayableWithoutChapters()
	{
		Directory.CreateDirectory(root + "chapter");
		// The chapter file shares the video's name without its extension. Its only line is not a
		// time.
		File.WriteAllText(root + "chapter/b.chp", "not a time\r\n");

		// The test expects index 2 to be b, which fits ordinal name order 10, a, b. The unreadable
		// chapter file gives an empty chapter list instead of an exception.
		LocalPlayInfo info = (LocalPlayInfo)MakePlaylist().Item[2].PlayInfo;

		Assert.Equal("b", info.Parent.Name);
		Assert.Empty(info.Chapter.Item);
	}
}
