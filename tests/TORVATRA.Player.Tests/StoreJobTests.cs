/*
 * Drives EvteNor through PlayerRun against the shared local Store server, checking each job that
 * talks to it. These cover browser init parameters, licence server choice, paged purchased
 * playlists, bitrate choice, live stages, licence refusals, subtitles, downloads, sign-in, notices
 * and the web login pages. Each test has its own temp folder. The constructor and Dispose clear
 * the stored licence info, and Dispose also clears the licence UID, key and caption language, so
 * one test's settings don't reach the next. Purchases on the shared store do persist across tests.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using StoreServer;
using TORVATRA.Player.AdvancedSystemFormat;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Silverlight.EvteNor.Settings;
using TORVATRA.Player.Silverlight.Model.WebAPI;
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Silverlight.ViewModel;
using Xunit;

/// <summary>EvteNor's jobs that talk to the store, with the store's stand-in (StoreServer) as the store.</summary>
public class StoreJobTests : IDisposable
{
	/// <summary>
	/// The store's licence endpoint path. Tests count requests to it and compare licence URIs
	/// against it.
	/// </summary>
	const string Licence = "/playready/rightsmanager.asmx";
	readonly string elsewhere = Path.Combine(Path.GetTempPath(), "torvatra-" + Guid.NewGuid().ToString("N"));

	public StoreJobTests()
	{
		Directory.CreateDirectory(elsewhere);
		// Every test starts with no stored licence info.
		PlayerRun.Stored.LicenseInfo = null;
	}

	public void Dispose()
	{
		PlayerRun.Stored.SelectedCaptionLanguage = null;
		Directory.Delete(elsewhere, true);
		PlayerRun.Stored.LicenseInfo = null;
		PlayerRun.Stored.LicenseUid = null;
		PlayerRun.Stored.LicenseKey = null;
	}

	static string Host { get { return PlayerRun.StoreHost; } }

	static string At(string path) { return "http://" + Host + path; }

	/// <summary>Starts in the browser on a page with these init parameters.</summary>
	static MainBrowserViewModel StartPage(params string[] nameValues)
	{
		// Category is the store host, and later pairs may override it. An odd count throws on the
		// last name.
		Dictionary<string, string> page = new Dictionary<string, string> { { "Category", Host } };
		for (int i = 0; i < nameValues.Length; i += 2) page[nameValues[i]] = nameValues[i + 1];
		// The same dictionary goes to InitParams in beforeStartup and to the runtime, so the
		// singleton holds this page when the App starts.
		return (MainBrowserViewModel)PlayerRun.Start(false, page, () => InitParams.UpdateInstance(page)).Main();   // the page's parameters, as a new start reads them
	}

	static string Purchased(string pid, string name)
	{
		// A one-item purchased list in the form the playlist action reads, with index 0, shop
		// videos and part 1. The name may hold %20.
		return "<list><item><index>0</index><name>" + name + "</name><pid>" + pid + "</pid><shop>videos</shop><part>1</part></item></list>";
	}

	[Fact]
	public void B1_TheBrowserStartReadsEachInitParameterAndAutoplaysFirstPlay()
	{
		string trailer = "<url>" + At("/manifests/trailer/Manifest") + "</url>";
		int since = PlayerRun.RequestCount;
		// FirstPlay 1 picks the second item, so playback of Two confirms a zero-based index.
		MainBrowserViewModel main = StartPage("AutoPlay", "True", "Action", "sample", "Service", "videos", "GroupId", "7",
			"List", "<list><item><name>One</name>" + trailer + "</item><item><name>Two</name>" + trailer + "</item></list>",
			"FirstPlay", "1", "st48m", "1", "viewflag", "2", "Volume", "30", "Time", "120");
		PlayerRun.Until(() => PlayerRun.Plays(main, "Two"));

		InitParams page = InitParams.getInstance();
		Assert.True(page.AutoPlay && page.IsPlaySample && page.ST48m);
		// GroupId, FirstPlay, Volume and Time read as ints, ViewFlag stays a string, and Category
		// holds the store host that becomes WebAPIHost.
		Assert.Equal(new object[] { "videos", 7, 1, Host, "2", 30, 120 }, new object[] { page.Service, page.GroupID, page.FirstPlay, page.Category, page.ViewFlag, page.Volume, page.Time });
		Assert.Equal(new[] { "One", "Two" }, page.Playlist.Item.Select(i => i.Name));
		Assert.Equal(Host, main.WebServerSettings.WebAPIHost);
		Assert.Equal(Host, PlayerRun.Requests("sample", since).Single().Host);
		// Volume 30 becomes a media volume of 0.3, compared to three decimal places.
		Assert.Equal(0.3, main.MediaElement.Volume, 3);
		Assert.NotNull(main.BitrateDisplay);
	}

	[Fact]
	public void B2_ProtectedSamplesAskTheLicenceServerThatSampleNames()
	{
		// Licence requests are counted before starting, since the shared store keeps those of
		// every earlier test.
		int before = PlayerRun.Store.Requests.Count(r => r.Path == Licence);
		MainBrowserViewModel main = StartPage("AutoPlay", "True", "Action", "sample",
			"List", "<list><item><name>Protected</name><url>" + At("/manifests/p01/Manifest") + "</url></item></list>");

		PlayerRun.Until(() => PlayerRun.Store.Requests.Count(r => r.Path == Licence) > before);
		// Both the settings and the sample's play info hold the licence URI on the store named for
		// the protected manifest.
		Assert.Equal(new Uri(At(Licence)), main.LicenseProcessSettings.LicenseUri);
		Assert.Equal(new Uri(At(Licence)), ((SamplePlayInfo)main.Playlist.Item[0].PlayInfo).LisenseServerUri);
	}

	[Fact]
	public void B3_ThePurchasedPlaylistIsPagedAndEachItemGetsItsPlayInfoOnlyWhenPurchased()
	{
		// p01 and p02 are bought on the shared store, and the purchases stay for later tests.
		PlayerRun.Store.Purchase("p01");
		PlayerRun.Store.Purchase("p02");
		int since = PlayerRun.RequestCount;
		MainBrowserViewModel main = StartPage("AutoPlay", "True", "Action", "playlist", "Service", "videos", "FirstPlay", "0", "List", Purchased("p01", "First%20video"));

		PlayerRun.Until(() => main.PlayInfo is PurchasedPlayInfo);
		// The list starts with one item and is paged. nextlist requests with index 0 and then 2
		// fill it to three named items and set IsEndOfList.
		PlayerRun.Until(() => main.Playlist.Item.Count == 3 && ((PurchasedPlaylist)main.Playlist).IsEndOfList);
		Assert.Equal(new[] { "First video", "Second video 1", "Second video 2" }, main.Playlist.Item.Select(i => i.Name));
		Assert.Equal(new[] { "0", "2" }, PlayerRun.Requests("nextlist", since).Select(r => r.Parameters["index"]));
		// The purchased play info carries content ID c01 and the store's licence URI.
		Assert.Equal("c01", ((PurchasedPlayInfo)main.PlayInfo).ContentID);
		Assert.Equal(new Uri(At(Licence)), ((PurchasedPlayInfo)main.PlayInfo).LisenseServerUri);

		// Unbought p03 under service monthly is refused with a message that starts with the login
		// error code text followed by 201. The last playlist request names p03.
		string refused = PlayerRun.Message(() => StartPage("AutoPlay", "True", "Action", "playlist", "Service", "monthly", "FirstPlay", "0", "List", Purchased("p03", "Third%20video")));
		Assert.StartsWith(main.MessageResource.ERR_LoginWindow_ErrorCode + "201", refused);
		Assert.Equal("p03", PlayerRun.Requests("playlist", since).Last().Parameters["pid"]);
	}

	static string Url(int bitrate, string query = "")
	{
		// Gives a url element with the given bitrate attribute for the trailer manifest. An
		// optional query tells otherwise equal URLs apart.
		return "<url bitrate=\"" + bitrate + "\">" + At("/manifests/trailer/Manifest" + query) + "</url>";
	}

	/// <summary>Starts a sample with these play addresses and gives the bitrate that the player chose.</summary>
	static int Chosen(params string[] urls)
	{
		// Each call starts a new page, and the result is read from the selected URI once Clip
		// plays.
		MainBrowserViewModel main = StartPage("AutoPlay", "True", "Action", "sample", "List", "<list><item><name>Clip</name>" + string.Concat(urls) + "</item></list>");
		PlayerRun.Until(() => PlayerRun.Plays(main, "Clip"));
		return ((StreamingPlayUri)main.PlayInfo.SelectPlayUri).Bitrate;
	}

	[Fact]
	public void B4_TheBitrateIsChosenInItsOrderAChangeKeepsThePositionAndALiveStageShowsItsRate()
	{
		try
		{
			// With LastSelectedBitrate 1000 and the override on, the test expects 800 when that
			// URL has a rate query and the bitrate-0 URL otherwise. With the override off it
			// expects 800. A stored 1500 picks 1500, and a stored 500 also picks 1500 from 800 and
			// 1500.
			PlayerRun.Stored.LastSelectedBitrate = 1000;
			Assert.Equal(800, Chosen(Url(0), Url(800, "?rate=800"), Url(1500)));
			Assert.Equal(0, Chosen(Url(0), Url(800), Url(1500)));
			PlayerRun.Stored.IsOverrideSmoothStreaming = false;
			Assert.Equal(800, Chosen(Url(0), Url(800), Url(1500)));
			PlayerRun.Stored.LastSelectedBitrate = 1500;
			Assert.Equal(1500, Chosen(Url(800), Url(1500)));
			PlayerRun.Stored.LastSelectedBitrate = 500;
			Assert.Equal(1500, Chosen(Url(800), Url(1500)));

			MainBrowserViewModel main = (MainBrowserViewModel)((Player)Application.Current.RootVisual).Main();
			ComboBox bitrates = ((Player)Application.Current.RootVisual).Find<ComboBox>("BitrateComboBox");
			// The combo lists the last clip's streaming URIs highest first.
			Assert.Equal(new[] { 1500, 800 }, bitrates.Items.Cast<StreamingPlayUri>().Select(u => u.Bitrate));
			// Position is set to 20 s before the switch. The test waits until the clip plays again
			// at or past that point on the 800 URI, which is then saved as LastSelectedBitrate.
			main.MediaElement.Position = TimeSpan.FromSeconds(20);
			UserInput.Select(bitrates, bitrates.Items[1]);
			PlayerRun.Until(() => PlayerRun.Plays(main, "Clip") && main.MediaElement.Position >= TimeSpan.FromSeconds(20));
			Assert.Equal(800, ((StreamingPlayUri)main.MediaElement.PlayInfo.SelectPlayUri).Bitrate);
			Assert.Equal(800, PlayerRun.Stored.LastSelectedBitrate);

			MainBrowserViewModel live = StartPage("Action", "livelod",
				"List", "<list><item><index>0</index><name>Live</name><pid>live01</pid><shop>lod</shop><category>general</category><stage>1</stage></item></list>");
			Player view = (Player)Application.Current.RootVisual;
			// A livelod page shows the stage's rate in BitrateText as 1500/1500kbps.
			PlayerRun.Until(() => view.Find<TextBlock>("BitrateText").Text == "1500/1500kbps");
		}
		finally
		{
			// Restores the values that the other tests expect: override on and 1000.
			PlayerRun.Stored.IsOverrideSmoothStreaming = true;
			PlayerRun.Stored.LastSelectedBitrate = 1000;
		}
	}

	[Fact]
	public void B5_ALiveStageGetsEveryCameraAndPlaysTheFirst()
	{
		int since = PlayerRun.RequestCount;
		// Time 30 is expected in the stage request's time parameter, together with is_all_cam_info
		// 1 and the pid. The reply lists every camera.
		MainBrowserViewModel main = StartPage("Action", "livelod", "Time", "30",
			"List", "<list><item><index>0</index><name>Live</name><pid>live01</pid><shop>lod</shop><category>general</category><stage>1</stage><camno>1</camno></item></list>");

		PlayerRun.Until(() => main.PlayInfo is LODLiveStageInfo);
		Assert.Equal(new[] { "Front", "Side" }, main.CamList.Cast<LODLiveStageInfo>().Select(c => c.CamName));
		// The first camera's stage info becomes the play info, on the live01-1 manifest.
		Assert.Same(main.CamList[0], main.PlayInfo);
		Assert.Equal(new Uri(At("/manifests/live01-1/Manifest")), main.PlayInfo.PlayUris[0].Url);
		Received stage = PlayerRun.Requests("livelod", since).Last();
		Assert.Equal(new[] { "1", "30", "live01" }, new[] { stage.Parameters["is_all_cam_info"], stage.Parameters["time"], stage.Parameters["pid"] });
		Assert.NotNull(main.BitrateDisplay);
	}

	[Fact]
	public void B6_T8_ARefusedLicenceForAGuestShowsTheLoginOverlayAndForAUserTheCodesMessage()
	{
		PlayerRun.Store.Purchase("p01");
		// p01 is bought, but with no licence UID the licence is refused for a guest. The
		// LoginErrorText overlay shows and no loading animation keeps running.
		MainBrowserViewModel main = StartPage("AutoPlay", "True", "Action", "playlist", "Service", "videos", "FirstPlay", "0", "List", Purchased("p01", "First%20video"));
		Player player = (Player)Application.Current.RootVisual;

		PlayerRun.Until(() => player.Find<UIElement>("LoginErrorText").Visibility == Visibility.Visible);
		Assert.False(PlayerRun.Animating(player));

		PlayerRun.Stored.LicenseUid = "u-1";   // a signed-in user's licence UID, sent as the licenseUID cookie
		int since = PlayerRun.RequestCount;
		string refused = PlayerRun.Message(() => StartPage("AutoPlay", "True", "Action", "playlist", "Service", "videos", "FirstPlay", "0", "List", Purchased("p01", "First%20video")));
		// Exactly one licence request follows since, and its Cookie header carries the UID.
		Assert.Contains("licenseUID=u-1", PlayerRun.Store.Requests.Skip(since).Single(r => r.Path == Licence).Cookie);
		// For a signed-in user the refusal shows the not-yet-purchased message instead of the
		// overlay.
		Assert.Equal(main.MessageResource.Err_PlayerContenerIF_MediaFailed_Not_yet_purchased, refused);
	}

	[Fact]
	public void T7_APurchasedStreamGetsItsSubtitlesAndTheLanguageListAndADownloadAsksForItsUser()
	{
		PlayerRun.Store.Purchase("p01");
		int since = PlayerRun.RequestCount;
		MainBrowserViewModel main = StartPage("AutoPlay", "True", "Action", "playlist", "Service", "videos", "FirstPlay", "0", "List", Purchased("p01", "First%20video"));
		Player player = (Player)Application.Current.RootVisual;

		// The caption button shows once one subtitlestype request, carrying the content's cid, pid
		// and part, has been answered.
		PlayerRun.Until(() => player.Find<UIElement>("CaptionListBtn").Visibility == Visibility.Visible);
		Received types = PlayerRun.Requests("subtitlestype", since).Single();
		Assert.Equal(new[] { "c01", "p01", "1" }, new[] { types.Parameters["cid"], types.Parameters["pid"], types.Parameters["part"] });
		PlayerRun.Until(() => main.CaptionsPresenter.IsSelectableLanguage("en") && main.CaptionsPresenter.IsSelectableLanguage("ja"));
		ListBox languages = player.Find<ListBox>("CaptionLanguageList");
		// The language list holds ja, en and then the code that getUILangageCode(0) gives.
		Assert.Equal(new[] { "ja", "en", main.MessageResource.getUILangageCode(0) }, languages.Items.Cast<CaptionListItem>().Select(l => l.Code));

		Assert.Equal("en", languages.SelectedValue);   // the default language, while none was chosen
		UserInput.Click(player.Find<ToggleButton>("CaptionListBtn"));
		// Selecting ja stores it in SelectedCaptionLanguage and unchecks the caption list toggle.
		UserInput.Select(languages, languages.Items.Cast<CaptionListItem>().Single(l => l.Code == "ja"));
		Assert.Equal("ja", PlayerRun.Stored.SelectedCaptionLanguage);
		Assert.False(player.Find<ToggleButton>("CaptionListBtn").IsChecked);

		// ChosenFile is the file that the open dialog returns. Opening it sends subtitlestype with
		// the file's content ID and a 40-character hash, then asks for sign-in.
		SilverlightRuntime.ChosenFile = PlayerRun.Wmv(elsewhere, "downloaded.wmv", 30, "c01");
		Player local = PlayerRun.Start(true);
		since = PlayerRun.RequestCount;
		UserInput.Click(local.Find<Button>("FileOpenBtn"));
		PlayerRun.Until(() => ChildWindow.Open.OfType<LoginWindow>().Any());
		Received download = PlayerRun.Requests("subtitlestype", since).Single();
		Assert.Equal("c01", download.Parameters["cid"]);
		Assert.Equal(40, download.Parameters["hash"].Length);
	}

	[Fact]
	public void L8_T8_AProtectedVideoAsksToSignInAndTheStoreRefusesTheLogin()
	{
		// An out-of-browser run opens a protected download for c02.
		SilverlightRuntime.ChosenFile = PlayerRun.Wmv(elsewhere, "bought.wmv", 30, "c02");
		Player player = PlayerRun.Start(true);
		MainViewModel main = player.Main();
		int since = PlayerRun.RequestCount;

		UserInput.Click(player.Find<Button>("FileOpenBtn"));
		PlayerRun.Until(() => ChildWindow.Open.OfType<LoginWindow>().Any());
		LoginWindow login = ChildWindow.Open.OfType<LoginWindow>().Last();
		// Opening the file requests the PPV licence path and shows a login window.
		PlayerRun.Until(() => PlayerRun.Store.Requests.Skip(since).Any(r => r.Path == "/ppv/rightsmanager.asmx"));

		// OK with empty fields sends a dl request with an empty id. The refusal shows the
		// missing-account message.
		string empty = PlayerRun.Message(() => UserInput.Click(login.Find<Button>("OKButton")));
		Assert.Equal(main.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_MissingAccount, empty);
		Assert.Equal("", PlayerRun.Requests("dl", since).Single().Parameters["id"]);

		PlayerRun.Until(() => ChildWindow.Open.OfType<LoginWindow>().Any(w => w != login));   // the refusal asks again
		LoginWindow again = ChildWindow.Open.OfType<LoginWindow>().Last();
		again.Find<TextBox>("IDBox").Text = "user@example.test";
		again.Find<PasswordBox>("PasswordBox").Password = "secret";
		// A filled-in sign-in sends id and pass in the dl request and is refused with the same
		// message.
		string refused = PlayerRun.Message(() => UserInput.Click(again.Find<Button>("OKButton")));
		Assert.Equal(main.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_MissingAccount, refused);
		Received signIn = PlayerRun.Requests("dl", since).Last();
		Assert.Equal(new[] { "user@example.test", "secret" }, new[] { signIn.Parameters["id"], signIn.Parameters["pass"] });
		// The stored LicenseInfo is expected to be null once the third window is open.
		PlayerRun.Until(() => ChildWindow.Open.OfType<LoginWindow>().Any(w => w != login && w != again));   // asked again, the refused licence forgotten
		Assert.Null(PlayerRun.Stored.LicenseInfo);

		PlayerRun.Stored.LicenseKey = "k-1";   // the key that an earlier sign-in stored
		Player keyed = PlayerRun.Start(true);
		// With a stored key, opening the file sends it as license_key before any login window. Its
		// refusal then asks for sign-in.
		string byKey = PlayerRun.Message(() => UserInput.Click(keyed.Find<Button>("FileOpenBtn")));
		Assert.Equal(main.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_MissingAccount, byKey);
		Assert.Equal("k-1", PlayerRun.Requests("dl", since).Last().Parameters["license_key"]);
		PlayerRun.Until(() => ChildWindow.Open.OfType<LoginWindow>().Any());
	}

	[Fact]
	public void L9_TheNoticesShowInTheInformationWindowAndAMandatoryUpdateClosesTheApp()
	{
		// The shared store's notices give one text and one hyperlink in MainPanel. OK closes the
		// window but not the App.
		Player player = PlayerRun.Start(true);
		PlayerRun.Until(() => player.Find<UIElement>("InformationBtn").Visibility == Visibility.Visible);
		UserInput.Click(player.Find<Button>("InformationBtn"));
		PlayerRun.Until(() => ChildWindow.Open.OfType<InformationWindow>().Any(w => w.Find<StackPanel>("MainPanel").Children.Count == 2));
		InformationWindow notice = ChildWindow.Open.OfType<InformationWindow>().Last();
		Assert.Equal("Welcome to the video store.", ((TextBlock)notice.Find<StackPanel>("MainPanel").Children[0]).Text);
		Assert.Equal(new Uri("http://www.videostore.example/news/"), ((HyperlinkButton)notice.Find<StackPanel>("MainPanel").Children[1]).NavigateUri);
		UserInput.Click(notice.Find<Button>("OKButton"));
		Assert.False(notice.IsOpen);
		Assert.False(Application.Current.MainWindow.IsClosed);

		// A second store whose catalogue holds only a mandatory update notice.
		string data = Path.Combine(elsewhere, "store");
		Directory.CreateDirectory(data);
		File.WriteAllText(Path.Combine(data, "catalogue.xml"), "<catalogue isdev=\"yes\" license=\"" + Licence + "\" page=\"2\"><notice update=\"1\" must=\"1\"><message>Please update.</message></notice></catalogue>");
		Store updating = new Store(data);
		IWebProxy proxy = WebRequest.DefaultWebProxy;
		// The proxy and WebAPIHost are process-wide, so both are saved here and restored in
		// finally, along with the LocalPlayerInfo that this run caches.
		string host = WebServerSettings.getInstance().WebAPIHost;
		WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + updating.Start(0), true);
		WebServerSettings.getInstance().WebAPIHost = "www.videostore.example";
		try
		{
			PlayerRun.Start(true);
			PlayerRun.Until(() => ChildWindow.Open.OfType<InformationWindow>().Any(w => w.IsOpen && w.Find<StackPanel>("MainPanel").Children.Count == 1));
			UserInput.Click(ChildWindow.Open.OfType<InformationWindow>().Last().Find<Button>("OKButton"));
			// Confirming the mandatory notice closes the main window.
			Assert.True(Application.Current.MainWindow.IsClosed);
		}
		finally
		{
			WebRequest.DefaultWebProxy = proxy;
			WebServerSettings.getInstance().WebAPIHost = host;
			updating.Stop();
			PlayerRun.Stored.LocalPlayerInfo = null;
		}
	}

	/// <summary>The library's caller: a web login window that tells when the pages are done.</summary>
	class ShopLogin : WebLoginViewModel
	{
		public bool Completed;
		public ShopLogin(MainViewModel main, ChildWindow window, WebInitParam pages) : base(main, window, pages) { }
		/// <summary>
		/// The completion hook only records completion, so the test can wait on Completed.
		/// </summary>
		protected override void LoginComplatedExecute() { Completed = true; }
	}

	[Fact]
	public void W1_TheWebLoginGoesOverThePpvAndShopPagesUntilEachSuccessAddress()
	{
		string file = PlayerRun.Wmv(elsewhere, "downloaded.wmv", 30, "c01");
		MainViewModel main = PlayerRun.Start(true).Main();
		string reply;
		using (WebClient client = new WebClient())
		{
			client.Headers[HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded";
			// The init parameters come from the store's initdlparam endpoint for c01, posted as a
			// form.
			reply = client.UploadString(At("/service/-/silverlight_torvatra/initdlparam/"), "content_id=c01");
		}
		using (ASFFileStream asf = new ASFFileStream(file))
		{
			ChildWindow window = new ChildWindow();
			WebBrowser browser = new WebBrowser();
			ShopLogin login = new ShopLogin(main, window, new WebInitParam(reply, asf));
			window.Show();
			// LoadedCommand starts the page sequence in the given browser.
			login.LoadedCommand.Execute(browser);

			PlayerRun.Until(() => browser.Source != null);
			// The PPV page comes first. A page that isn't a success address leaves LoginUri at two
			// entries. The PPV done address moves on to the shop page, and the shop done address
			// completes the login and closes the window.
			Assert.Equal(new Uri(At("/ppv/p01")), browser.Source);
			browser.Source = new Uri(At("/ppv/p01/help"));   // another page: not a success address
			PlayerRun.Pump(100);
			Assert.Equal(2, login.LoginUri.Count);
			browser.Source = new Uri(At("/ppv/p01/done"));   // where the PPV page goes once paid
			PlayerRun.Until(() => browser.Source == new Uri(At("/shop/p01")));
			Assert.True(window.IsOpen);
			browser.Source = new Uri(At("/shop/p01/done"));
			PlayerRun.Until(() => login.Completed);
			Assert.False(window.IsOpen);
		}
	}

	[Fact]
	public void W2_ADownloadsSignInAddressesAndItsPurchaseDataComeFromTheStore()
	{
		string file = PlayerRun.Wmv(elsewhere, "downloaded.wmv", 30, "c04");
		MainLocalViewModel main = (MainLocalViewModel)PlayerRun.Start(true).Main();
		int since = PlayerRun.RequestCount;
		using (ASFFileStream asf = new ASFFileStream(file))
		{
			// Asks initdlparam with the file's content ID, sets the licence URI on the store and
			// opens a login window.
			new GetLoginUriModel(main, asf).execute();
			PlayerRun.Until(() => ChildWindow.Open.OfType<LoginWindow>().Any());
			Assert.Equal(Licence, main.LicenseProcessSettings.LicenseUri.AbsolutePath);
			Assert.Equal("c04", PlayerRun.Requests("initdlparam", since).Single().Parameters["content_id"]);

			WebInitParam shop = new WebInitParam("<initdlparam><license_url>" + At(Licence) + "</license_url><shop_url>" + At("/shop/p04") + "</shop_url><shop>videos</shop></initdlparam>", asf);
			// Before p04 is bought, purchasedata is refused with code 201. Once bought, it stores
			// LicenseInfo with the store's licence URI and a 40-character UID, sending shop
			// videos.
			string refused = PlayerRun.Message(() => new GetPurchasedDataModel(main, shop).execute());
			Assert.StartsWith(main.MessageResource.ERR_LoginWindow_ErrorCode + "201", refused);

			PlayerRun.Store.Purchase("p04");
			new GetPurchasedDataModel(main, shop).execute();
			PlayerRun.Until(() => PlayerRun.Stored.LicenseInfo != null);
			Assert.Equal(new Uri(At(Licence)), PlayerRun.Stored.LicenseInfo.ServerUri);
			Assert.Equal(40, PlayerRun.Stored.LicenseInfo.UID.Length);
			Assert.Equal("videos", PlayerRun.Requests("purchasedata", since).Last().Parameters["shop"]);
		}
	}

	[Fact]
	public void W3_InitParametersAreBuiltFromTheStore()
	{
		MainViewModel main = PlayerRun.Start(true).Main();
		object answer = null;
		// The callback receives a result code. 0 is expected, after which InitParams holds a
		// playlist action in service videos for p01.
		new GetInitParamsModel(main.WebServerSettings, new Dictionary<string, string> { { "pid", "p01" } }, code => answer = code).execute();
		PlayerRun.Until(() => answer != null);
		InitParams page = InitParams.getInstance();
		Assert.Equal(new object[] { 0, "playlist", "videos", "p01" }, new object[] { answer, page.Action, page.Service, ((PurchasedPlaylistItem)page.Playlist.Item[0]).ProductID });
	}
}
