using System;
using System.Collections.Generic;
using System.Linq;
using TORVATRA.Environment;
using TORVATRA.Error;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Settings;
using TORVATRA.Util;
using Xunit;

public class InitParamsTests
{
	public InitParamsTests()
	{
		StringConvertUtil.UrlDecode = Uri.UnescapeDataString;
		ServiceCode.Initialize(ServiceCode.AppType.Silverlight5, ServiceCode.RunType.Browser, ServiceCode.ServiceType.TORVATRA, ServiceCode.Language.Japanese, "1.2.3");
	}

	static InitParams Make(params string[] pairs)
	{
		Dictionary<string, string> dict = new Dictionary<string, string>();
		for (int i = 0; i < pairs.Length; i += 2)
		{
			dict[pairs[i]] = pairs[i + 1];
		}
		return InitParams.UpdateInstance(dict);
	}

	const string SampleList = "<list><item><name>Trailer</name><url bitrate=\"800\">http://media.test/t800.wmv</url><url>http://media.test/t.ism/Manifest</url></item>" +
		"<item><name>Second</name><url>http://media.test/s.wmv</url></item></list>";

	[Fact]
	public void SampleStartReadsEveryParameterAndItsPlaylist()
	{
		InitParams p = Make("AutoPlay", "True", "Action", "sample", "List", SampleList, "FirstPlay", "1", "Category", "api.test",
			"st48m", "1", "viewflag", "v", "Volume", "40", "Time", "90", "GroupId", "7");

		Assert.Same(p, InitParams.getInstance());
		Assert.True(p.AutoPlay);
		Assert.True(p.IsPlaySample);
		Assert.False(p.IsPlayPurchased);
		Assert.Equal(1, p.FirstPlay);
		Assert.Equal(new[] { "Trailer", "Second" }, p.Playlist.Item.Select(n => n.Name));
		StreamingPlayUri first = (StreamingPlayUri)p.Playlist.Item[0].PlayInfo.SelectPlayUri;
		Assert.Equal("800kbps", first.DisplayBitrate);
		Assert.Equal("auto", ((StreamingPlayUri)p.Playlist.Item[0].PlayInfo.PlayUris[1]).DisplayBitrate);
		Assert.Equal("api.test", p.Category);
		Assert.True(p.ST48m);
		Assert.Equal("v", p.ViewFlag);
		Assert.Equal(40, p.Volume);
		Assert.Equal(90, p.Time);
		Assert.Equal(7, p.GroupID);
		Assert.Equal("1.2.3", p.ApplicationVersion);
	}

	[Fact]
	public void PurchasedAndLiveListsAndTheirRules()
	{
		InitParams p = Make("Action", "playlist", "Service", "monthly", "FirstPlay", "0",
			"List", "<list><item><name>Movie</name><pid>p1</pid><shop>s</shop><part>2</part></item></list>");
		Assert.True(p.IsPlayMonthly);
		Assert.Equal(-1, p.Volume);
		Assert.Equal(new Dictionary<string, string> { { "pid", "p1" }, { "shop", "s" }, { "part", "2" } },
			((PurchasedPlaylistItem)p.Playlist.Item[0]).getPurchasedPlayInfoRequestParameter());

		p = Make("Action", "livelod", "Time", "30", "List", "<list><item><shop>s</shop><pid>p1</pid><category>c</category></item></list>");
		Assert.True(p.AutoPlay);
		Assert.Equal(new Dictionary<string, string> { { "pid", "p1" }, { "shop", "s" }, { "time", "30" } },
			((LODLivePlaylistItem)p.Playlist.Item[0]).getLODLiveStageInfoRequestParameter());

		Assert.Equal(200 + (int)CommonType.PARSE_MISTYPE, Assert.Throws<ParameterException>(() => Make("Action", "play")).ErrorNumber);
		Assert.Equal(300 + (int)CommonType.PARSE_MISTYPE, Assert.Throws<ParameterException>(() => Make("Action", "sst", "Service", "rental", "List", "<list/>")).ErrorNumber);
		Assert.Equal(500 + (int)CommonType.ParameterNull, Assert.Throws<ParameterNullException>(() => Make("Action", "sample")).ErrorNumber);
		Assert.Equal(600 + (int)CommonType.PARSE_MISTYPE, Assert.Throws<ParameterException>(() => Make("Action", "sample", "List", SampleList, "FirstPlay", "2")).ErrorNumber);
		Assert.Equal(1000 + (int)CommonType.PARSE_MISTYPE, Assert.Throws<ParameterException>(() => Make("Action", "promotion", "Volume", "101")).ErrorNumber);
		Assert.Equal(1100 + (int)CommonType.ParameterParse, Assert.Throws<ParameterParseFailed>(() => Make("Action", "promotion", "Time", "soon")).ErrorNumber);
	}

	[Fact]
	public void PromotionPlaylistHoldsOneItemFromXmlOrFromAUri()
	{
		InitParams p = Make("Action", "promotion");
		PromotionPlaylist playlist = (PromotionPlaylist)p.Playlist;
		Assert.Empty(playlist.Item);

		playlist.SetItem("http://media.test/a.wmv", 500);
		SamplePlaylistItem item = playlist.SetItem("http://media.test/b.isml/Manifest");
		Assert.Same(item, Assert.Single(playlist.Item));
		Assert.Equal(new Uri("http://media.test/b.isml/Manifest"), item.PlayInfo.SelectPlayUri.Url);

		PromotionPlaylist fromXml = new PromotionPlaylist("<item><name>Promo</name><url bitrate=\"1500\">http://media.test/p.wmv</url></item>");
		Assert.Equal("Promo", Assert.Single(fromXml.Item).Name);
		Assert.Equal(1500, ((StreamingPlayUri)fromXml.Item[0].PlayInfo.SelectPlayUri).Bitrate);
	}
}
