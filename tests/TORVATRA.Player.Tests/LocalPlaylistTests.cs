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
	public void ListsTheVideosSortedWithPlayInfoAndChapters()
	{
		Directory.CreateDirectory(root + "chapter");
		File.WriteAllText(root + "chapter/a.chp", "00:01:00\r\n00:00:30\r\n");

		LocalPlaylist playlist = MakePlaylist();

		Assert.Equal(new[] { "10", "a", "b" }, playlist.Item.Select(n => n.Name));
		Assert.Equal(new[] { 0, 1, 2 }, playlist.Item.Select(n => n.Index));
		LocalPlayInfo info = (LocalPlayInfo)playlist.Item[1].PlayInfo;
		Assert.Equal(new Uri("file://" + root + "playlist/a.wmv"), info.SelectPlayUri.Url);
		Assert.Equal(new[] { "00:00:30", "00:01:00" }, info.Chapter.Item.Select(n => n.DispTime));
		Assert.Empty(((LocalPlayInfo)playlist.Item[0].PlayInfo).Chapter.Item);
	}

	[Fact]
	public void RefusesOtherExtensionsWithItsOwnError()
	{
		ArgumentAssert e = Assert.Throws<ArgumentAssert>(() => new LocalPlaylistItem(MakePlaylist(), root + "playlist/notes.txt"));
		Assert.Equal(100 + (int)CommonType.ArgumentError, e.ErrorNumber);
	}

	[Fact]
	public void ChaptersAreAddedInOrderFoundAroundAPositionAndWritten()
	{
		IChapterInfo chapter = ((LocalPlayInfo)MakePlaylist().Item[2].PlayInfo).Chapter;
		chapter.AddChapter(TimeSpan.FromSeconds(90));
		chapter.AddChapter(TimeSpan.FromSeconds(10));
		chapter.AddChapter(TimeSpan.FromSeconds(10));

		Assert.Equal(TimeSpan.FromSeconds(10), chapter.GetPrevChapter(TimeSpan.FromSeconds(89)).Time);
		Assert.Equal(TimeSpan.FromSeconds(90), chapter.GetNextChapter(TimeSpan.FromSeconds(10)).Time);
		Assert.Null(chapter.GetNextChapter(TimeSpan.FromSeconds(90)));
		Assert.Null(chapter.GetPrevChapter(TimeSpan.FromSeconds(5)));

		chapter.RemoveChapter(chapter.Item[1]);
		chapter.WriteChapter();
		Assert.Equal(new[] { "00:00:10" }, ((LocalPlayInfo)MakePlaylist().Item[2].PlayInfo).Chapter.Item.Select(n => n.DispTime));
	}

	[Fact]
	public void AnUnreadableChapterFileLeavesTheVideoPlayableWithoutChapters()
	{
		Directory.CreateDirectory(root + "chapter");
		File.WriteAllText(root + "chapter/b.chp", "not a time\r\n");

		LocalPlayInfo info = (LocalPlayInfo)MakePlaylist().Item[2].PlayInfo;

		Assert.Equal("b", info.Parent.Name);
		Assert.Empty(info.Chapter.Item);
	}
}
