/*
 * Starts the player in the browser and out of it, then checks the view model chosen as
 * `DataContext` and the named elements found in the player view. The in-browser start is given a
 * sample list and is expected to resize the page to 640 by 480.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Browser;
using Microsoft.Web.Media.SmoothStreaming;
using TORVATRA.Player.Silverlight.Control;
using TORVATRA.Player.Silverlight.EvteNor;
using TORVATRA.Player.Silverlight.EvteNor.ViewModel;
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Silverlight.ViewModel;
using Xunit;

public class EvteNorStartTests
{
	[Fact]
	public void InTheBrowserThePlayerViewHasItsElementsAndTheBrowserViewModel()
	{
		// The count is taken first so only the calls made by this start are checked.
		int calls = PlayerRun.CallCount;
		Player player = PlayerRun.Start(false, new Dictionary<string, string>
		{
			{ "Action", "sample" },
			{ "List", "<list><item><name>Trailer</name><url>http://127.0.0.1:9/t.isml/Manifest</url></item></list>" },
		});

		Assert.IsType<MainBrowserViewModel>(player.DataContext);
		Assert.IsType<SmoothStreamingMediaElement>(player.FindName("mediaElement"));
		Assert.IsType<SeekBarSlider>(player.FindName("SeekBar"));
		Assert.IsType<VolumeButton>(player.FindName("volumeButton"));
		Assert.IsType<PlayList>(player.FindName("PlayListWindow"));
		Assert.IsType<System.Windows.Media.Animation.Storyboard>(player.FindName("licensing_animation"));
		Assert.Contains("resizePlayer(640, 480)", HtmlPage.Window.Calls.Skip(calls));
	}

	[Fact]
	public void OutOfTheBrowserTheDataContextIsTheLocalViewModel()
	{
		// Out of the browser no page parameters are given.
		Player player = PlayerRun.Start(true, new Dictionary<string, string>());

		Assert.IsType<MainLocalSilverlightViewModel>(player.DataContext);
		Assert.IsType<SmoothStreamingMediaElement>(player.FindName("mediaElement"));
	}
}
