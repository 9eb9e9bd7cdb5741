/*
 * Runs the RenmeVo App through PlayerRun, with the local Store server answering its web requests.
 * The tests check its LOD viewer, licence handling, analytics, protocol file and licence UID
 * set-up. Each test gets its own temp folder. Dispose deletes that folder and clears the
 * OpenApiSettings and cached LocalPlayerInfo that a RenmeVo run leaves in the shared settings, so
 * later EvteNor tests start without them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Xml.Linq;
using System.Windows;
using System.Windows.Controls;
using Microsoft.Web.Media.SmoothStreaming;
using org.OpenVideoPlayer;
using StoreServer;
using TORVATRA.Error;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Silverlight.EvteNor.MediaElement;
using TORVATRA.Player.Silverlight.RenmeVo.Model;
using TORVATRA.Player.Silverlight.RenmeVo.ViewModel;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Silverlight.ViewModel;
using Xunit;
using RenmeVoApp = TORVATRA.Player.Silverlight.RenmeVo.App;
using RenmeVoLocal = TORVATRA.Player.Silverlight.RenmeVo.Settings.LicenseProcessLocalSettings;

/// <summary>RenmeVo (006): its screen, LOD viewer and their rules, with the store's stand-in as the store.</summary>
public class RenmeVoJobTests : IDisposable
{
	/// <summary>
	/// A per-test folder for private manifests, catalogues and protocol files, so that no test sees
	/// another's files.
	/// </summary>
	readonly string elsewhere = Path.Combine(Path.GetTempPath(), "torvatra-" + Guid.NewGuid().ToString("N"));

	public RenmeVoJobTests() { Directory.CreateDirectory(elsewhere); }

	public void Dispose()
	{
		Directory.Delete(elsewhere, true);
		PlayerRun.Stored.OpenApiSettings = null;   // the RenmeVo App sets its sign-in; EvteNor has none
		// LocalPlayerInfo is only cleared once ServiceCode has an instance. R4 seeds this cache
		// before startup.
		if (TORVATRA.Environment.ServiceCode.Instance != null) PlayerRun.Stored.LocalPlayerInfo = null;
	}

	/// <summary>Starts RenmeVo in the browser on a page naming the live product, and waits for its LOD viewer.</summary>
	static LODViewer Start(string product, Action beforeStartup = null)
	{
		// The App is launched in the browser with shop_name lod and the product as product_id.
		// beforeStartup runs after the App is made and before Startup, which lets a test seed
		// settings that the App reads on start.
		Application app = PlayerRun.Launch(false, new Dictionary<string, string> { { "shop_name", "lod" }, { "product_id", product } }, beforeStartup, () => new RenmeVoApp());
		Grid screen = ((FrameworkElement)app.RootVisual).Find<Grid>("LayoutRoot");
		// The viewer appears only after startup, so the dispatcher is pumped until the grid holds
		// one, and Single then requires exactly one.
		PlayerRun.Until(() => screen.Children.OfType<LODViewer>().Any());
		return screen.Children.OfType<LODViewer>().Single();
	}

	[Fact]
	public void R1_TheLodViewerGetsItsInitFromTheServerAndPlaysTheChosenCamera()
	{
		// The shared store keeps every earlier request, so the count is taken first and only this
		// run's livelod requests are read.
		int since = PlayerRun.RequestCount;
		LODViewer viewer = Start("live01");
		LODLiveBrowserViewModel main = Assert.IsType<LODLiveBrowserViewModel>(viewer.DataContext);
		Received init = PlayerRun.Requests("livelod", since).First();
		// The first livelod request carries the page's product_id as pid and its shop_name as
		// shop.
		Assert.Equal(new[] { "live01", "lod" }, new[] { init.Parameters["pid"], init.Parameters["shop"] });
		Assert.Equal("Live stage", main.Playlist.Item[0].Name);   // the title that the server gave
		PlayerRun.Until(() => PlayerRun.Plays(main, "Live stage"));

		ComboBox cameras = viewer.Find<ComboBox>("CamComboCtrl");
		Assert.Equal(new[] { "Front", "Side" }, cameras.Items.Cast<LODLiveStageInfo>().Select(c => c.CamName));
		Assert.Equal("Front", ((LODLiveStageInfo)cameras.SelectedItem).CamName);
		// Picking the second camera should switch the played info to the Side stage. The bitrate
		// button is expected to read 1500/1500kbps.
		UserInput.Select(cameras, cameras.Items[1]);
		PlayerRun.Until(() => PlayerRun.Plays(main, "Live stage") && ((LODLiveStageInfo)main.MediaElement.PlayInfo).CamName == "Side");
		Assert.Equal("1500/1500kbps", viewer.Find<Button>("CtrBitrate").Content);
	}

	/// <summary>A store of its own: protected live stages, a trial product that the code names, whose header names no licence server, and one whose header names it (as the example data's do).</summary>
	Store ProtectedStages()
	{
		// Every camera here points at a manifest under elsewhere/manifests through two URLs that
		// differ only in their u query value, so requests show which address was tried.
		string manifests = Path.Combine(elsewhere, "manifests");
		Directory.CreateDirectory(manifests);
		// This manifest's ProtectionHeader holds plain text rather than an encoded header, so it
		// names no licence server.
		File.WriteAllText(Path.Combine(manifests, "Manifest"), "<SmoothStreamingMedia TimeScale=\"10000000\" Duration=\"36000000000\"><Protection><ProtectionHeader>PlayReady</ProtectionHeader></Protection></SmoothStreamingMedia>");
		File.Copy(Path.Combine(PlayerRun.Root(), "stubs", "StoreServer", "data", "manifests", "p01", "Manifest"), Path.Combine(manifests, "Named"));
		XElement gone = XElement.Load(Path.Combine(manifests, "Named"));   // its header names a server that no one answers at
		XElement header = gone.Descendants("ProtectionHeader").Single();
		string named = "http://mediarights.videostore.example/playready/rightsmanager.asmx";
		// The code decodes the header from base64 as UTF-16 text and swaps the licence URL for an
		// address on port 1. That address is padded with x to the old length, and the text is then
		// encoded again. No server answers there, which gives the Gone stage its failure.
		header.Value = Convert.ToBase64String(Encoding.Unicode.GetBytes(Encoding.Unicode.GetString(Convert.FromBase64String(header.Value.Trim())).Replace(named, "http://127.0.0.1:1/".PadRight(named.Length, 'x'))));
		gone.Save(Path.Combine(manifests, "Gone"));
		// {0} is the content ID and {1} the manifest file name.
		string cam = "<cam no=\"1\" name=\"Front\" cid=\"{0}\"><url>/manifests/{1}?u=1</url><url>/manifests/{1}?u=2</url></cam>";
		// The catalogue lists three lod stages, trial, paid and gone, each with rates 300 to 1500
		// and one Front camera.
		File.WriteAllText(Path.Combine(elsewhere, "catalogue.xml"), "<catalogue isdev=\"yes\" license=\"/playready/rightsmanager.asmx\" page=\"2\">"
			+ "<stage pid=\"trial\" shop=\"lod\" name=\"Trial\" min_rate=\"300\" max_rate=\"1500\">" + string.Format(cam, "ske48trial00", "Manifest") + "</stage>"
			+ "<stage pid=\"paid\" shop=\"lod\" name=\"Paid\" min_rate=\"300\" max_rate=\"1500\">" + string.Format(cam, "lp01", "Named") + "</stage>"
			+ "<stage pid=\"gone\" shop=\"lod\" name=\"Gone\" min_rate=\"300\" max_rate=\"1500\">" + string.Format(cam, "lp02", "Gone") + "</stage></catalogue>");
		return new Store(elsewhere);
	}

	[Fact]
	public void R2_ALiveLicenceErrorTriesTheNextUrlAndIsSilentForTheTrialProductsThatTheCodeNamesAndARefusedGuestGetsTheLoginOverlay()
	{
		Store store = ProtectedStages();
		IWebProxy proxy = WebRequest.DefaultWebProxy;
		// DefaultWebProxy is process-wide, so it is pointed at this store only for the test and
		// restored in finally for the tests that use the shared store.
		WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + store.Start(0), true);
		try
		{
			int shown = MessageBox.Shown.Count;
			Start("trial");
			// The test expects three requests for the trial manifest, with u values 1, 1 and 2:
			// the first URL twice, then the next one.
			PlayerRun.Until(() => store.Requests.Count(r => r.Path == "/manifests/Manifest") == 3);
			// The extra pump gives a late message box time to appear before the count is compared.
			PlayerRun.Pump(300);
			Assert.Equal(new[] { "1", "1", "2" }, store.Requests.Where(r => r.Path == "/manifests/Manifest").Select(r => r.Parameters["u"]));
			Assert.Equal(shown, MessageBox.Shown.Count);

			LODViewer paid = Start("paid");
			// The paid stage's licence request goes to the host that its header names, routed
			// through the proxy. A guest's refusal shows the error_login overlay with no message
			// box.
			PlayerRun.Until(() => paid.Find<UIElement>("error_login").Visibility == Visibility.Visible);
			Assert.Equal("mediarights.videostore.example", store.Requests.Single(r => r.Path == "/playready/rightsmanager.asmx").Host);   // the server that its header names
			Assert.Equal(shown, MessageBox.Shown.Count);

			// Message waits for a new message box and returns its text. For the unreachable
			// licence server it starts with the request-failed prefix.
			Assert.StartsWith("Http Request failed.Message=", PlayerRun.Message(() => Start("gone")));   // a licence server that can't be reached
		}
		finally
		{
			WebRequest.DefaultWebProxy = proxy;
			store.Stop();
		}
	}

	[Fact]
	public void R4_TheLiveModelShowsACachedMandatoryUpdateAsksForNoticesAndAnimatesWhileOpening()
	{
		int notices = PlayerRun.Requests("info").Length;
		// A mandatory update is cached before startup. The test expects the information window, a
		// new info request, the mediaopen animation while opening, and then playback with no
		// storyboard still running.
		LODViewer viewer = Start("live01", () => PlayerRun.Stored.LocalPlayerInfo = "<info><message>Please%20update.</message><update_must>1</update_must></info>");   // cached for this version
		MainViewModel main = (MainViewModel)viewer.DataContext;

		PlayerRun.Until(() => ChildWindow.Open.OfType<InformationWindow>().Any());
		PlayerRun.Until(() => PlayerRun.Requests("info").Length > notices);
		PlayerRun.Until(() => viewer.Find<System.Windows.Media.Animation.Storyboard>("mediaopen_animation").IsRunning);
		PlayerRun.Until(() => PlayerRun.Playing(main));
		Assert.False(PlayerRun.Animating(viewer));
	}

	[Fact]
	public void R3_TheLiveManagerStartsAnalyticsForTheLiveChannelsOnly()
	{
		// An out-of-browser EvteNor run supplies the MainViewModel that the manager is built on.
		MainViewModel main = PlayerRun.Start(true).Main();
		LODLiveMediaElementManager manager = new LODLiveMediaElementManager(main, new SmoothStreamingMediaElement());
		IPlayInfo live = new SamplePlaylist("<list><item><name>Live</name><url>http://" + PlayerRun.StoreHost + "/liveske48hd/Manifest</url></item></list>").Item[0].PlayInfo;
		// The selected URI is set before SetPlayInfo, which receives a ready play info.
		live.SelectPlayUri = live.PlayUris[0];
		int calls = MediaAnalyticsHelper.Calls.Count;

		// The live channel's manifest gives three analytics calls: the configuration file first
		// and the playerName data last.
		manager.SetPlayInfo(live);
		string[] made = MediaAnalyticsHelper.Calls.Skip(calls).ToArray();
		Assert.Equal(3, made.Length);
		Assert.EndsWith("AnalyticsConfigurationSKE.xml", made[0]);
		Assert.Equal("SetData playerName=ExpEncoder3Player", made[2]);

		IPlayInfo other = new SamplePlaylist("<list><item><name>Other</name><url>http://" + PlayerRun.StoreHost + "/manifests/trailer/Manifest</url></item></list>").Item[0].PlayInfo;
		other.SelectPlayUri = other.PlayUris[0];
		// A manifest of another channel adds no calls, so the total stays at calls + 3.
		manager.SetPlayInfo(other);
		Assert.Equal(calls + 3, MediaAnalyticsHelper.Calls.Count);
	}

	[Fact]
	public void R5_TheProtocolFileGivesItsTypeFreeFlagAndLicenceUid()
	{
		GetProtocolInfo protocol = new GetProtocolInfo();
		protocol.protocolFilePath = Path.Combine(elsewhere, "Protocol.txt");
		// The test expects Type play from Play, IsFree true from free=1, LicenseUID decoded from
		// the base64 of its UTF-8 bytes in lid, and pid in Parameters.
		File.WriteAllText(protocol.protocolFilePath, "renmevo:Play:pid=live01&free=1&lid=" + Convert.ToBase64String(Encoding.UTF8.GetBytes("uid-42")) + "\n");
		// isUpdate is true while the written file is unread and false once checkFile has read it.
		Assert.True(protocol.isUpdate());

		protocol.checkFile();
		Assert.Equal(new object[] { "play", true, "uid-42", "live01" }, new object[] { protocol.Type, protocol.IsFree, protocol.LicenseUID, protocol.Parameters["pid"] });
		Assert.False(protocol.isUpdate());

		// A file holding only spaces makes parse throw CommonError.
		File.WriteAllText(protocol.protocolFilePath, "  ");
		Assert.Throws<CommonError>(() => protocol.parse());
	}

	[Fact]
	public void R6_TheStartEmptiesTheStoredAppIdAndTheLicenceUidIsSetUpInItsOrder()
	{
		PlayerRun.Stored.AppId = "app-prev-session";
		// Clearing the static instance makes getInstance load again, as a new process would. The
		// test expects the RenmeVo start to reset AppId to empty.
		typeof(EvteNorSettings).GetField("_evteNorSettings", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);   // a new process
		Start("live01");
		Assert.Equal("", PlayerRun.Stored.AppId);
		PlayerRun.Stored.OpenApiSettings = null;   // EvteNor, started below, has no OpenAPI sign-in

		MainViewModel main = PlayerRun.Start(true).Main();
		// ExcuteLicenseUidSetting is tried in four states, and each one changes the stored values
		// first.
		RenmeVoLocal settings = new RenmeVoLocal();
		int checks = PlayerRun.Requests("isdev").Length;
		try
		{
			// A licence UID with no AppId returns false and opens the login window.
			PlayerRun.Stored.LicenseUid = "u-1";
			Assert.False(settings.ExcuteLicenseUidSetting(main));
			PlayerRun.Until(() => ChildWindow.Open.OfType<LoginWindow>().Any());

			// An empty licence UID returns false and sends one isdev request.
			PlayerRun.Stored.LicenseUid = "";
			Assert.False(settings.ExcuteLicenseUidSetting(main));
			PlayerRun.Until(() => PlayerRun.Requests("isdev").Length == checks + 1);

			// A licence UID that differs from CurrentLicenseUid, with an AppId set, returns false
			// and sends another isdev request.
			PlayerRun.Stored.LicenseUid = "u-1";
			PlayerRun.Stored.AppId = "a-1";
			PlayerRun.Stored.CurrentLicenseUid = "u-0";
			Assert.False(settings.ExcuteLicenseUidSetting(main));
			PlayerRun.Until(() => PlayerRun.Requests("isdev").Length == checks + 2);

			// When the two UIDs match, the call returns true and calls the callback with null
			// before returning, so ready is already set.
			PlayerRun.Stored.CurrentLicenseUid = "u-1";
			bool ready = false;
			Assert.True(settings.ExcuteLicenseUidSetting(main, info => ready = info == null));
			Assert.True(ready);
		}
		finally
		{
			// Reset in finally so a failed assert leaves no licence UID or AppId for later tests.
			PlayerRun.Stored.LicenseUid = null;
			PlayerRun.Stored.CurrentLicenseUid = null;
			PlayerRun.Stored.AppId = "";
		}
	}
}
