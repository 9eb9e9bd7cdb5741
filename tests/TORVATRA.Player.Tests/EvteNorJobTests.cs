/*
 * Plays the TORVATRA player the way a user would, using `PlayerRun` to start it and wait, and
 * `UserInput` to click, select, drop, drag and press keys. Each test makes its own videos in the
 * shared playlist folder under a random prefix, starts a player, and checks the view model, named
 * view elements, chapter and settings files, and error messages. Out-of-browser runs use
 * `PlayerRun.Start(true)`. In-browser runs pass page parameters and read them through
 * `InitParams.UpdateInstance`. `Dispose` deletes the test's prefixed playlist and chapter files
 * and its temporary folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media.Animation;
using Microsoft.Web.Media.SmoothStreaming;
using TORVATRA.Environment;
using TORVATRA.Player.Data;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Silverlight.Control;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Silverlight.ViewModel;
using Xunit;

/// <summary>EvteNor's jobs out of the browser (and T5 in it), played through its views as a user plays them.</summary>
public class EvteNorJobTests : IDisposable
{
	/// <summary>
	/// xUnit builds a new instance per test, so each test gets its own six-character prefix.
	/// `Dispose` deletes only files with that prefix, and list checks filter by it to ignore other
	/// files in the shared folders.
	/// </summary>
	readonly string prefix = "t" + Guid.NewGuid().ToString("N").Substring(0, 6) + "-";
	/// <summary>
	/// Holds files that should not appear in the local playlist, such as chosen, dropped and
	/// address-named videos.
	/// </summary>
	readonly string elsewhere = Path.Combine(Path.GetTempPath(), "torvatra-" + Guid.NewGuid().ToString("N"));

	public EvteNorJobTests()
	{
		Directory.CreateDirectory(elsewhere);
		// The welcome list shows local playlist items only with this setting on. Resetting full
		// screen keeps T6's toggling from carrying into the next test.
		PlayerRun.Stored.IsUseLocalPlayList = true;
		if (Application.Current != null) Application.Current.Host.Content.IsFullScreen = false;
	}

	public void Dispose()
	{
		// The prefix pattern covers both the test's `.wmv` files and the `.chp` chapter files the
		// player writes for them.
		foreach (string file in Directory.GetFiles(PlayerRun.Playlist, prefix + "*").Concat(Directory.GetFiles(PlayerRun.Chapter, prefix + "*"))) File.Delete(file);
		Directory.Delete(elsewhere, true);
	}

	/// <summary>
	/// Returns the created path, which L6 uses to delete one video after the list has been shown.
	/// </summary>
	string Video(string name, double seconds) { return PlayerRun.Wmv(PlayerRun.Playlist, prefix + name + ".wmv", seconds); }

	/// <summary>
	/// `Single` throws if no item, or more than one, ends with the name, so each test's names must
	/// stay distinct at their ends.
	/// </summary>
	static IPlaylistItem Item(ListBox list, string name) { return list.Items.Cast<IPlaylistItem>().Single(i => i.Name.EndsWith(name)); }

	/// <summary>Starts out of the browser and plays the named playlist video from the welcome list.</summary>
	Player PlayFromWelcome(string name)
	{
		// Items are looked up in the list the new player shows, so the videos must exist before
		// this is called.
		Player player = PlayerRun.Start(true);
		ListBox welcome = player.Find<ListBox>("WelcomeWindow", "playlist");
		UserInput.Select(welcome, Item(welcome, name));
		PlayerRun.Until(() => PlayerRun.Plays(player.Main(), prefix + name));
		return player;
	}

	[Fact]
	public void L1_TheWelcomeListShowsTheLocalPlaylistAndSelectingAnItemPlaysIt()
	{
		Video("a", 5);
		Video("b", 5);
		Player player = PlayFromWelcome("b");

		MainViewModel main = player.Main();
		// The title is the file name without its extension, and choosing an item hides the welcome
		// window and clears the list's selection.
		Assert.Equal(prefix + "b", main.Media.Title);
		Assert.Equal(Visibility.Collapsed, player.Find<UIElement>("WelcomeWindow").Visibility);
		Assert.Equal(-1, player.Find<ListBox>("WelcomeWindow", "playlist").SelectedIndex);
		Assert.Equal(TimeSpan.FromSeconds(5), main.MediaElement.Duration);
	}

	[Fact]
	public void L2_TheFileDialogOpensTheChosenVideo()
	{
		// The file dialog returns this path when `FileOpenBtn` is clicked, so it is set first.
		SilverlightRuntime.ChosenFile = PlayerRun.Wmv(elsewhere, "chosen.wmv", 5);
		Player player = PlayerRun.Start(true);

		UserInput.Click(player.Find<Button>("FileOpenBtn"));
		PlayerRun.Until(() => PlayerRun.Playing(player.Main()));

		Assert.Equal("chosen", player.Main().Media.Title);
	}

	[Fact]
	public void L3_ADroppedVideoPlaysAndAnotherFileIsRefusedWithTheCodesMessage()
	{
		Player player = PlayerRun.Start(true);
		UIElement dropArea = player.Find<UIElement>("WelcomeWindow", "Drag");
		string notes = Path.Combine(elsewhere, "notes.txt");
		File.WriteAllText(notes, "");

		// A non-video drop raises the drag-and-drop message, and the welcome window stays up.
		Assert.Equal(player.Main().MessageResource.Err_PlayerContenerIF_DL_DragAndDrop_NotSupported, PlayerRun.Message(() => UserInput.Drop(dropArea, new FileInfo(notes))));
		Assert.Equal(Visibility.Visible, player.Main().WelcomeWindowVisibility);

		UserInput.Drop(dropArea, new FileInfo(PlayerRun.Wmv(elsewhere, "dropped.wmv", 5)));
		PlayerRun.Until(() => PlayerRun.Playing(player.Main()));
		Assert.Equal("dropped", player.Main().Media.Title);
	}

	[Fact]
	public void L4_TheFileNamedInThePageAddressPlaysAtTheStart()
	{
		PlayerRun.Wmv(elsewhere, "passed.wmv", 5);
		// The page address names the folder in `dir` and the file in `file`.
		SilverlightRuntime.Source = new Uri("http://localhost/ClientBin/Player.xap?dir=" + elsewhere + "&file=passed.wmv");
		new Application();   // the settings type reads the current application when it is first used
		// The settings object is cached in a static field. Replacing it with a fresh instance,
		// built through its non-public constructor, makes it read the current `Source`.
		FieldInfo instance = typeof(LocalFileAssociationSettings).GetField("_instance", BindingFlags.NonPublic | BindingFlags.Static);
		try
		{
			SilverlightRuntime.OutOfBrowser = true;
			instance.SetValue(null, Activator.CreateInstance(typeof(LocalFileAssociationSettings), true));   // read the address as a new start does
			Player player = PlayerRun.Start(true);
			PlayerRun.Until(() => PlayerRun.Playing(player.Main()));
			Assert.Equal("passed", player.Main().Media.Title);
			SilverlightRuntime.Source = new Uri("http://localhost/ClientBin/Player.xap?dir=&file=passed.wmv");
			// With `dir` empty, `CurrentPath` is expected to be empty.
			Assert.Equal("", ((LocalFileAssociationSettings)Activator.CreateInstance(typeof(LocalFileAssociationSettings), true)).CurrentPath);   // an empty dir stays empty
		}
		finally
		{
			// `Source` is cleared and a fresh settings object cached, so later tests don't start
			// with this file.
			SilverlightRuntime.Source = null;
			instance.SetValue(null, Activator.CreateInstance(typeof(LocalFileAssociationSettings), true));
		}
	}

	[Fact]
	public void L5_L10_TheSettingsPanelShowsWithItsToggleTheVersionAndSwitchesTheSortedLocalPlaylistAndHidesWhenThePlaylistOpens()
	{
		// The videos are made as b then a, next to a text file. The list is expected sorted by
		// name and without the text file.
		Video("b", 5);
		Video("a", 5);
		File.WriteAllText(Path.Combine(PlayerRun.Playlist, prefix + "c.txt"), "");
		// With the local playlist off at start, the panel list is empty until the switch is
		// clicked.
		PlayerRun.Stored.IsUseLocalPlayList = false;
		Player player = PlayerRun.Start(true);
		ToggleButton playlistSwitch = player.Find<ToggleButton>("SettingWindow", "PlayListSettingBtn");
		ListBox panelList = player.Find<ListBox>("PlayListWindow", "playlist");
		UIElement settings = player.Find<UIElement>("SettingWindow");
		Assert.Equal(Visibility.Collapsed, settings.Visibility);
		UserInput.Click(player.Find<ToggleButton>("SettingBtn"));
		Assert.Equal(Visibility.Visible, settings.Visibility);

		MessageResourceViewModel texts = player.Main().MessageResource;
		// The version line is the prefix text, `ServiceCode`'s application version and the suffix
		// text joined together.
		Assert.Equal(texts.UI_Setting_VersionInfomation_Prefix + ServiceCode.Instance.ApplicationVersion + texts.UI_Setting_VersionInfomation_Suffix, player.Find<TextBlock>("SettingWindow", "VersionText").Text);
		Assert.False(playlistSwitch.IsChecked);
		Assert.Empty(panelList.Items);

		UserInput.Click(playlistSwitch);
		PlayerRun.Pump(100);
		// The switch writes its state back to the stored settings.
		Assert.True(PlayerRun.Stored.IsUseLocalPlayList);
		string[] ours = panelList.Items.Cast<IPlaylistItem>().Select(i => i.Name).Where(n => n.StartsWith(prefix)).ToArray();
		Assert.Equal(new[] { prefix + "a", prefix + "b" }, ours);
		Assert.Equal(Visibility.Visible, player.Find<UIElement>("PlayListWindow", "PlayListON").Visibility);

		UserInput.Click(playlistSwitch);
		PlayerRun.Pump(100);
		Assert.False(PlayerRun.Stored.IsUseLocalPlayList);
		Assert.Empty(panelList.Items);
		Assert.Equal(Visibility.Visible, player.Find<UIElement>("PlayListWindow", "PlayListOFF").Visibility);

		// Opening the playlist panel unchecks the settings toggle and hides the settings window.
		UserInput.Click(player.Find<ToggleButton>("PlayListBtn"));
		Assert.False(player.Find<ToggleButton>("SettingBtn").IsChecked);
		Assert.Equal(Visibility.Collapsed, settings.Visibility);
	}

	[Fact]
	public void L6_ALocalVideoPlaysFromItsFileAndAMissingFileGetsTheCodesMessage()
	{
		Video("a", 7);
		// "gone" is deleted after the player has listed it, so selecting it hits a missing file.
		string gone = Video("gone", 5);
		Player player = PlayerRun.Start(true);
		ListBox welcome = player.Find<ListBox>("WelcomeWindow", "playlist");
		MainViewModel main = player.Main();

		UserInput.Select(welcome, Item(welcome, "a"));
		PlayerRun.Until(() => PlayerRun.Playing(main));
		Assert.Equal(TimeSpan.FromSeconds(7), main.MediaElement.Duration);
		// This label uses a full-width colon, not the ASCII one used in `SeekTimeText`.
		Assert.Equal("00：07", main.TotalTime);

		File.Delete(gone);
		string unreadable = System.Environment.OSVersion.Platform == PlatformID.MacOSX ? main.MessageResource.Err_PlayerContenerIF_DL_FileOpen_IOException_Mac : main.MessageResource.Err_PlayerContenerIF_DL_FileOpen_IOException_Win;
		// The expected message depends on the platform, and only the first line of the shown
		// message is compared.
		Assert.Equal(unreadable, PlayerRun.Message(() => UserInput.Select(welcome, Item(welcome, "gone"))).Split('\n')[0]);
		Assert.False(main.MediaElement.IsOpen);
	}

	[Fact]
	public void L7_ChaptersAreAddedRemovedFollowedAndTheMarkedOnesDeletedInTheChapterFile()
	{
		Video("a", 30);
		Player player = PlayFromWelcome("a");
		MainViewModel main = player.Main();
		string file = Path.Combine(PlayerRun.Chapter, prefix + "a.chp");
		UserInput.Click(player.Find<ToggleButton>("PlayPauseButton"));   // pause, so that the position stays where it is set

		main.MediaElement.Position = TimeSpan.FromSeconds(5);
		UserInput.Click(player.Find<Button>("AddChapterCtr"));
		main.MediaElement.Position = TimeSpan.FromSeconds(12);
		UserInput.Click(player.Find<Button>("AddChapterCtr"));
		// Each chapter is one "hh:mm:ss" line ending in CRLF, kept in order of time.
		Assert.Equal("00:00:05\r\n00:00:12\r\n", File.ReadAllText(file));

		UserInput.Click(player.Find<ToggleButton>("PlayPauseButton"));   // play on: the buttons follow the position as it plays
		PlayerRun.Pump(100);
		UserInput.Click(player.Find<Button>("PrevCtr"));
		// The range allows up to half a second of play after the jump.
		Assert.InRange(main.MediaElement.Position.TotalSeconds, 5, 5.5);
		PlayerRun.Pump(100);
		UserInput.Click(player.Find<Button>("NextCtr"));
		Assert.InRange(main.MediaElement.Position.TotalSeconds, 12, 12.5);
		PlayerRun.Pump(100);

		// Playback is just past 12 s here, and removal leaves only the 5 s chapter.
		UserInput.Click(player.Find<Button>("RemoveChapterCtr"));
		Assert.Equal("00:00:05\r\n", File.ReadAllText(file));

		ListBox chapters = player.Find<ListBox>("PlayListWindow", "chapterlist");
		UserInput.Select(chapters, chapters.Items[0]);
		Assert.InRange(main.MediaElement.Position.TotalSeconds, 5, 5.5);
		PlayerRun.Pump(100);

		Button delete = player.Find<Button>("PlayListWindow", "ChapterDeleteBtn");
		Assert.False(delete.IsEnabled);
		UserInput.Click(PlayerRun.Below(chapters).OfType<CheckBox>().Single());   // the chapter's check box in the list
		// The delete button turns on only once a chapter is checked; the wait allows for that
		// update.
		PlayerRun.Until(() => delete.IsEnabled);
		UserInput.Click(delete);
		Assert.Equal("", File.ReadAllText(file));
		Assert.Empty(chapters.Items);
	}

	[Fact]
	public void T1_PlayPauseTheTimeLabelAndAutoAdvanceToTheEndWhereItStops()
	{
		Video("a", 70);
		Video("b", 70);
		Player player = PlayFromWelcome("a");
		MainViewModel main = player.Main();
		ToggleButton playPause = player.Find<ToggleButton>("PlayPauseButton");

		UserInput.Click(playPause);
		Assert.True(main.MediaElement.IsPaused);
		UserInput.Click(playPause);
		Assert.True(main.MediaElement.IsPlaying);
		// 65 s shows as "01：05", minutes and seconds with a full-width colon.
		main.MediaElement.Position = TimeSpan.FromSeconds(65);
		PlayerRun.Until(() => player.Find<TextBlock>("CurrentTimeElement").Text == "01：05");

		// Jumping near the end of "a" moves play on to "b". Near the end of "b", the last item,
		// play stops, the selection clears and the welcome window returns.
		main.MediaElement.Position = TimeSpan.FromSeconds(69.8);
		PlayerRun.Until(() => PlayerRun.Plays(main, prefix + "b"));
		main.MediaElement.Position = TimeSpan.FromSeconds(69.8);
		PlayerRun.Until(() => main.SelectedPlaylistItem == null);
		Assert.True(main.MediaElement.IsStopped);
		Assert.Equal(Visibility.Visible, main.WelcomeWindowVisibility);
		Assert.False(playPause.IsChecked);
		int ticks = 0;
		// Counts `PositionValue` notifications for 300 ms after stopping; none are expected.
		main.PropertyChanged += (s, e) => ticks += e.PropertyName == "PositionValue" ? 1 : 0;
		PlayerRun.Pump(300);
		Assert.Equal(0, ticks);   // no item's progress timer runs on once stopped
	}

	[Fact]
	public void T2_TheSeekBarDragsClicksShowsTheHoverTimeAndAClickAtTheEndGoesToTheNextItem()
	{
		Video("a", 20);
		Video("b", 20);
		Player player = PlayFromWelcome("a");
		MainViewModel main = player.Main();
		SeekBarSlider seekBar = player.Find<SeekBarSlider>("SeekBar");

		// Dragging the thumb to 8 s seeks there without pausing.
		UserInput.DragThumb(seekBar.m_horizontalThumb, seekBar, 8);
		Assert.InRange(main.MediaElement.Position.TotalSeconds, 8, 9);
		Assert.True(main.MediaElement.IsPlaying);

		seekBar.Value = 3;
		// The click lands at the left edge, so a position near 3 s shows that a click seeks to the
		// bar's `Value`, not to the point.
		UserInput.MouseLeftButtonDown(seekBar, new Point());
		Assert.InRange(main.MediaElement.Position.TotalSeconds, 3, 4);

		// With a width of 100, hovering at 50 is half of the 20 s video, 10 s; hovering at 30
		// gives 6 s.
		seekBar.Width = 100;
		UserInput.MouseEnter(seekBar, new Point(50, 0));
		PlayerRun.Pump(200);
		Assert.Equal(Visibility.Visible, player.Find<UIElement>("SeekTimerArea").Visibility);
		Assert.Equal("00:00:10", player.Find<TextBlock>("SeekTimeText").Text);
		UserInput.MouseLeave(seekBar);
		PlayerRun.Pump(200);
		Assert.Equal(Visibility.Collapsed, player.Find<UIElement>("SeekTimerArea").Visibility);
		UserInput.Click(player.Find<ToggleButton>("PlayPauseButton"));
		UserInput.MouseEnter(seekBar, new Point(30, 0));
		PlayerRun.Pump(200);
		Assert.Equal(Visibility.Visible, player.Find<UIElement>("SeekTimerArea").Visibility);   // paused, with no progress ticks
		Assert.Equal("00:00:06", player.Find<TextBlock>("SeekTimeText").Text);
		UserInput.MouseLeave(seekBar);
		UserInput.Click(player.Find<ToggleButton>("PlayPauseButton"));

		// A click at the end of the bar moves to the next item.
		seekBar.Value = seekBar.Maximum;
		UserInput.MouseLeftButtonDown(seekBar, new Point(100, 0));
		PlayerRun.Until(() => PlayerRun.Plays(main, prefix + "b"));
	}

	[Fact]
	public void T3_VolumeAndMuteAreKeptInTheSettingsFile()
	{
		Video("a", 20);
		Player player = PlayFromWelcome("a");
		VolumeButton volume = player.Find<VolumeButton>("volumeButton");

		volume.Volume = 0.8;
		Assert.Equal(0.8, player.Main().MediaElement.Volume);
		// Clicking the volume button mutes both the button and the media; a second click restores
		// 0.8.
		UserInput.Click(volume);
		Assert.Equal(0.0, player.Main().MediaElement.Volume);
		Assert.Equal(0.0, volume.Volume);
		UserInput.Click(volume);
		Assert.Equal(0.8, player.Main().MediaElement.Volume);
		// The volume is stored as a whole percentage, 0.8 as 80.
		Assert.Contains("<value key=\"Volume\" type=\"Int32\">80</value>", File.ReadAllText(PlayerRun.Settings));

		// A second player reads the stored volume and starts unmuted.
		Player again = PlayFromWelcome("a");
		Assert.Equal(0.8, again.Main().MediaElement.Volume);
		Assert.Equal(0.8, again.Find<VolumeButton>("volumeButton").Volume);
		Assert.False(again.Find<VolumeButton>("volumeButton").IsChecked);
	}

	[Fact]
	public void T4_TheKeysPlayPauseAndMoveChaptersAndItems()
	{
		Video("a", 30);
		Video("b", 30);
		// The chapter file is written before the player starts so that the chapters are loaded
		// with "a".
		File.WriteAllText(Path.Combine(PlayerRun.Chapter, prefix + "a.chp"), "00:00:10\r\n00:00:20\r\n");
		Player player = PlayFromWelcome("a");
		MainViewModel main = player.Main();
		UIElement focus = player.Find<UIElement>("focus_label");

		// Enter pauses, so the chapter jumps below land exactly on 10 s and 20 s. Right goes to
		// the next chapter and Left to the previous one.
		UserInput.PressKey(focus, Key.Enter);
		Assert.True(main.MediaElement.IsPaused);
		UserInput.PressKey(focus, Key.Right);
		Assert.Equal(TimeSpan.FromSeconds(10), main.MediaElement.Position);
		UserInput.PressKey(focus, Key.Right);
		Assert.Equal(TimeSpan.FromSeconds(20), main.MediaElement.Position);
		UserInput.PressKey(focus, Key.Left);
		Assert.Equal(TimeSpan.FromSeconds(10), main.MediaElement.Position);
		UserInput.PressKey(focus, Key.Enter);
		Assert.True(main.MediaElement.IsPlaying);

		// Down moves to the next playlist item, and Up moves back.
		UserInput.PressKey(focus, Key.Down);
		PlayerRun.Until(() => PlayerRun.Plays(main, prefix + "b"));
		UserInput.PressKey(focus, Key.Up);
		PlayerRun.Until(() => PlayerRun.Plays(main, prefix + "a"));
	}

	[Fact]
	public void T5_ThePlaylistPanelShowsWithItsToggleAndHidesAndPlaysTheSelectionAndTheBrowserVersionHidesChapters()
	{
		Video("a", 20);
		Video("b", 20);
		Player player = PlayFromWelcome("a");
		ToggleButton panelButton = player.Find<ToggleButton>("PlayListBtn");
		UIElement panel = player.Find<UIElement>("PlayListWindow");
		ListBox panelList = player.Find<ListBox>("PlayListWindow", "playlist");
		Assert.Equal(prefix + "a", ((IPlaylistItem)panelList.SelectedItem).Name);
		Assert.Equal(Visibility.Collapsed, panel.Visibility);

		UserInput.Click(panelButton);
		Assert.Equal(Visibility.Visible, panel.Visibility);
		UserInput.Click(panelButton);
		Assert.Equal(Visibility.Collapsed, panel.Visibility);
		UserInput.Click(panelButton);

		// Choosing an item in the panel closes the panel, unchecks its toggle and plays the item.
		UserInput.Select(panelList, Item(panelList, "b"));
		Assert.False(panelButton.IsChecked);
		Assert.Equal(Visibility.Collapsed, panel.Visibility);
		PlayerRun.Until(() => PlayerRun.Plays(player.Main(), prefix + "b"));
		Assert.Equal(Visibility.Visible, player.Find<UIElement>("PlayListWindow", "ChapterArea").Visibility);

		Dictionary<string, string> sample = new Dictionary<string, string> { { "Action", "sample" }, { "List", "<list><item><name>Trailer</name><url>http://127.0.0.1:9/t.isml/Manifest</url></item></list>" } };
		// The parameters are loaded before the in-browser start, which shows one item named in
		// `List` and no chapter area.
		InitParams.UpdateInstance(sample);   // the page's parameters, as a new start reads them
		Player inBrowser = PlayerRun.Start(false, sample);
		Assert.Equal(Visibility.Collapsed, inBrowser.Find<UIElement>("PlayListWindow", "ChapterArea").Visibility);
		Assert.Equal("Trailer", inBrowser.Find<ListBox>("PlayListWindow", "playlist").Items.Cast<IPlaylistItem>().Single().Name);
	}

	[Fact]
	public void T6_TheWindowSizeIsRestoredAndFullScreenAndItsToggleStayInStep()
	{
		PlayerRun.Stored.WindowWidth = 800;
		PlayerRun.Stored.WindowHeight = 450;
		Player player = PlayerRun.Start(true);
		// The window opens at the stored size.
		Assert.Equal(800, Application.Current.MainWindow.Width);
		Assert.Equal(450, Application.Current.MainWindow.Height);

		ToggleButton toggle = player.Find<ToggleButton>("fullScreenToggle");
		UserInput.Click(toggle);
		Assert.True(Application.Current.Host.Content.IsFullScreen);
		UserInput.Click(toggle);
		Assert.False(Application.Current.Host.Content.IsFullScreen);

		UserInput.Click(toggle);
		// Escape leaves full screen, and the toggle follows.
		UserInput.PressKey(player.Find<UIElement>("focus_label"), Key.Escape);
		Assert.False(Application.Current.Host.Content.IsFullScreen);
		Assert.False(toggle.IsChecked);

		UserInput.Click(toggle);
		SilverlightRuntime.ChosenFile = PlayerRun.Wmv(elsewhere, "chosen.wmv", 5);
		// Opening a file through the dialog also leaves full screen.
		UserInput.Click(player.Find<Button>("FileOpenBtn"));
		Assert.False(Application.Current.Host.Content.IsFullScreen);
		Assert.False(toggle.IsChecked);

		Dictionary<string, string> sample = new Dictionary<string, string> { { "Action", "sample" }, { "AutoPlay", "True" }, { "List", "<list><item><name>Trailer</name><url>http://" + PlayerRun.StoreHost + "/manifests/trailer/Manifest</url></item></list>" } };
		// Only page calls made after this count are searched, so calls from earlier starts are
		// ignored.
		int calls = PlayerRun.CallCount;
		PlayerRun.Start(false, sample, () => InitParams.UpdateInstance(sample));
		PlayerRun.Until(() => System.Windows.Browser.HtmlPage.Window.Calls.Skip(calls).Contains("resizePlayer(1280, 720)"));   // the page fits the video once it opens
	}

	[Fact]
	public void T9_LoadingAnimationsRunWhileOpeningAndAnErrorShowsItsMessageAndResets()
	{
		Video("a", 20);
		// A `.wmv` file with text content is used to make opening fail.
		File.WriteAllText(Path.Combine(PlayerRun.Playlist, prefix + "broken.wmv"), "not a video");
		Player player = PlayerRun.Start(true);
		MainViewModel main = player.Main();
		ListBox welcome = player.Find<ListBox>("WelcomeWindow", "playlist");
		Storyboard opening = player.Find<Storyboard>("mediaopen_animation");

		UserInput.Select(welcome, Item(welcome, "a"));
		// The opening animation runs while the video opens, and no animation is left running once
		// it plays.
		PlayerRun.Until(() => opening.IsRunning);
		PlayerRun.Until(() => PlayerRun.Playing(main));
		Assert.False(PlayerRun.Animating(player));

		string message = PlayerRun.Message(() => UserInput.Select(welcome, Item(welcome, "broken")));
		// The message begins with the parameter error text and a line break.
		Assert.StartsWith(main.MessageResource.Err_PlayerContenerIF_DL_FileOpen_ParameterException + "\n", message);
		PlayerRun.Pump(100);
		Assert.False(PlayerRun.Animating(player));
		Assert.Equal(Visibility.Visible, player.Find<UIElement>("WelcomeWindow").Visibility);
		Assert.False(main.MediaElement.IsOpen);
	}
}
