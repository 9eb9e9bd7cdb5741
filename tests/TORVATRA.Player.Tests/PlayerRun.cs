using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using StoreServer;
using System.Windows;
using TORVATRA.Player.Silverlight.EvteNor;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Silverlight.ViewModel;
using Xunit;

/// <summary>Starts EvteNor as the runtime does and plays the user: its settings file, videos and the dispatcher.</summary>
static class PlayerRun
{
	public static readonly string Settings = Path.Combine(Path.GetTempPath(), "torvatra-settings-" + Guid.NewGuid().ToString("N") + ".xml");

	/// <summary>The local folders of EvteNor (MyVideos/EvteNor): its playlist and chapters.</summary>
	public static readonly string Playlist = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyVideos), "EvteNor", "playlist");
	public static readonly string Chapter = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyVideos), "EvteNor", "chapter");

	/// <summary>The store's stand-in on its example catalogue, and its address (the Category of a page in the browser).</summary>
	public static readonly Store Store = new Store(Path.Combine(Root(), "stubs", "StoreServer", "data"));
	public static readonly string StoreHost = "127.0.0.1:" + Store.Start(0);

	static PlayerRun()
	{
		System.Environment.SetEnvironmentVariable("SILVERLIGHT_SETTINGS", Settings);
		Directory.CreateDirectory(Playlist);
		Directory.CreateDirectory(Chapter);
		WebRequest.DefaultWebProxy = new WebProxy("http://" + StoreHost, true);   // as http_proxy does: every store host is the stand-in
	}

	public static string Root()
	{
		string folder = AppDomain.CurrentDomain.BaseDirectory;
		while (!File.Exists(Path.Combine(folder, "TORVATRA.sln"))) folder = Path.GetDirectoryName(folder.TrimEnd('/'));
		return folder;
	}

	/// <summary>EvteNor's settings, kept in the file Settings.</summary>
	public static EvteNorSettings Stored { get { return EvteNorSettings.getInstance(); } }

	/// <summary>Starts EvteNor (or the App that make makes); beforeStartup runs once the App is made, before the runtime raises Startup.</summary>
	public static Player Start(bool outOfBrowser, Dictionary<string, string> initParams = null, Action beforeStartup = null, Func<Application> make = null)
	{
		Application app = Launch(outOfBrowser, initParams, beforeStartup, make);
		Player player = Assert.IsType<Player>(app.RootVisual);
		Until(() => player.Main().MediaElement != null);   // the views' Loaded has run
		Pump(100);
		return player;
	}

	/// <summary>Makes the App and raises Startup as the runtime does, after the previous run's video has stopped.</summary>
	public static Application Launch(bool outOfBrowser, Dictionary<string, string> initParams, Action beforeStartup, Func<Application> make)
	{
		// The previous run's video stops, so that its clock no longer ticks on the dispatcher.
		MainViewModel previous = Application.Current == null ? null : MainOf(Application.Current.RootVisual);
		if (previous != null && previous.MediaElement != null) previous.Media.Stop();
		foreach (System.Windows.Controls.ChildWindow window in System.Windows.Controls.ChildWindow.Open) window.Close();
		SilverlightRuntime.OutOfBrowser = outOfBrowser;
		Application app = make == null ? new App() : make();
		if (beforeStartup != null) beforeStartup();
		SilverlightRuntime.Start(app, initParams ?? new Dictionary<string, string>());
		return app;
	}

	public static MainViewModel Main(this Player player) { return (MainViewModel)player.DataContext; }

	/// <summary>The view model of the screen shown: the root's, or (RenmeVo's Main) that of the view it holds.</summary>
	public static MainViewModel MainOf(UIElement root)
	{
		FrameworkElement element = root as FrameworkElement;
		if (element == null) return null;
		if (element.DataContext is MainViewModel) return (MainViewModel)element.DataContext;
		System.Windows.Controls.Panel layout = element.FindName("LayoutRoot") as System.Windows.Controls.Panel;
		return layout == null ? null : layout.Children.OfType<FrameworkElement>().Select(c => c.DataContext).OfType<MainViewModel>().FirstOrDefault();
	}

	/// <summary>The elements below this one in the visual tree, parents first.</summary>
	public static IEnumerable<DependencyObject> Below(DependencyObject element)
	{
		for (int i = 0; i < System.Windows.Media.VisualTreeHelper.GetChildrenCount(element); i++)
		{
			DependencyObject child = System.Windows.Media.VisualTreeHelper.GetChild(element, i);
			yield return child;
			foreach (DependencyObject below in Below(child)) yield return below;
		}
	}

	/// <summary>Whether one of the view's loading animations (its storyboards) runs.</summary>
	public static bool Animating(FrameworkElement view) { return view.Resources.Values.OfType<System.Windows.Media.Animation.Storyboard>().Any(s => s.IsRunning); }

	public static bool Playing(MainViewModel main) { return main.MediaElement != null && main.MediaElement.IsPlaying; }

	/// <summary>The named item is the selected one and its video is the one playing.</summary>
	public static bool Plays(MainViewModel main, string name)
	{
		return main.SelectedPlaylistItem != null && main.SelectedPlaylistItem.Name == name && Playing(main) && main.MediaElement.PlayInfo == main.SelectedPlaylistItem.PlayInfo;
	}

	public static T Find<T>(this FrameworkElement view, params string[] names)
	{
		object found = view;
		foreach (string name in names) found = ((FrameworkElement)found).FindName(name);
		return (T)found;
	}

	/// <summary>Runs the dispatcher until the condition holds; fails after ten seconds.</summary>
	public static void Until(Func<bool> condition)
	{
		Assert.True(SilverlightRuntime.DoEventsUntil(condition, TimeSpan.FromSeconds(10)));
	}

	/// <summary>How many requests the store has received so far: a test's own are those that come after.</summary>
	public static int RequestCount { get { return Store.Requests.Count; } }

	/// <summary>The requests for the action that the store received after the first since of them all, oldest first.</summary>
	public static Received[] Requests(string action, int since = 0)
	{
		return Store.Requests.Skip(since).Where(r => r.Action == action).ToArray();
	}

	/// <summary>Does what the user does and gives the text of the message box that it brings.</summary>
	/// <summary>How many script calls the page's window has had so far: a test's own are those that come after.</summary>
	public static int CallCount { get { return System.Windows.Browser.HtmlPage.Window.Calls.Count; } }

	public static string Message(Action user)
	{
		int shown = MessageBox.Shown.Count;
		user();
		Until(() => MessageBox.Shown.Count > shown);
		return MessageBox.Shown[shown];
	}

	public static void Pump(int milliseconds)
	{
		SilverlightRuntime.DoEvents(TimeSpan.FromMilliseconds(milliseconds), TimeSpan.FromMilliseconds(milliseconds));
	}

	/// <summary>Writes a .wmv whose ASF header declares the given play duration (with a preroll of 3 s), encrypted for the content ID when one is given.</summary>
	public static string Wmv(string folder, string name, double seconds, string cid = null)
	{
		byte[] encryption = new byte[0];
		if (cid != null)
		{
			byte[] header = System.Text.Encoding.Unicode.GetBytes("<WRMHEADER><DATA><CID>" + cid + "</CID></DATA></WRMHEADER>");
			encryption = BitConverter.GetBytes(header.Length).Concat(header).ToArray();
		}
		byte[] properties = new byte[80];
		Guid.NewGuid().ToByteArray().CopyTo(properties, 0);
		BitConverter.GetBytes((long)((seconds + 3) * TimeSpan.TicksPerSecond)).CopyTo(properties, 40);
		BitConverter.GetBytes(3000L).CopyTo(properties, 56);
		string path = Path.Combine(folder, name);
		using (BinaryWriter w = new BinaryWriter(File.Create(path)))
		{
			w.Write(new Guid("75B22630-668E-11CF-A6D9-00AA0062CE6C").ToByteArray());
			w.Write((ulong)(30 + 24 + properties.Length + (cid == null ? 0 : 24 + encryption.Length)));
			w.Write(cid == null ? 1u : 2u);
			w.Write((short)0x0201);
			w.Write(new Guid("8CABDCA1-A947-11CF-8EE4-00C00C205365").ToByteArray());
			w.Write((ulong)(24 + properties.Length));
			w.Write(properties);
			if (cid != null)
			{
				w.Write(new Guid("298AE614-2622-4C17-B935-DAE07EE9289C").ToByteArray());
				w.Write((ulong)(24 + encryption.Length));
				w.Write(encryption);
			}
		}
		return path;
	}
}
