/*
 * Tests start the Player via PlayerRun.Start with a WelveTia App factory, in and out of the
 * browser, and check its view model and the shared ServiceCode.Instance values.
 */
using System.Collections.Generic;
using TORVATRA.Environment;
using TORVATRA.Player.Silverlight.EvteNor.ViewModel;
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Silverlight.ViewModel;
using Xunit;

/// <summary>WelveTia (003) starts EvteNor's Player view, in the browser and out of it.</summary>
public class WelveTiaStartTests
{
	static Player Start(bool outOfBrowser, Dictionary<string, string> page)
	{
		// Each call builds a new WelveTia App through the lambda.
		return PlayerRun.Start(outOfBrowser, page, null, () => new TORVATRA.Player.Silverlight.WelveTia.App());
	}

	[Fact]
	public void InTheBrowserWelveTiaRunsTheBrowserViewModelAsThePlayer()
	{
		// The page carries an Action and a one-item List whose url uses PlayerRun.StoreHost.
		Player player = Start(false, new Dictionary<string, string> { { "Action", "sample" }, { "List", "<list><item><name>Trailer</name><url>http://" + PlayerRun.StoreHost + "/manifests/trailer/Manifest</url></item></list>" } });

		Assert.IsType<MainBrowserViewModel>(player.DataContext);
		// ServiceCode.Instance is shared, so these checks read what the Start call above left
		// there.
		Assert.Equal(ServiceCode.RunType.Browser, ServiceCode.Instance.RunTypeValue);
		Assert.Equal(ServiceCode.AppType.TORVATRA_Silverlight, ServiceCode.Instance.AppTypeValue);
	}

	[Fact]
	public void OutOfTheBrowserWelveTiaRunsTheLocalViewModelInstalled()
	{
		Player player = Start(true, new Dictionary<string, string>());

		Assert.IsType<MainLocalSilverlightViewModel>(player.DataContext);
		Assert.Equal(ServiceCode.RunType.Install, ServiceCode.Instance.RunTypeValue);
		Assert.Equal(ServiceCode.ServiceType.TORVATRA, ServiceCode.Instance.ServiceTypeValue);
	}
}
