/*
 * Checks that InitParams, built from a name/value dictionary, refuses bad actions, services, lists
 * and values. Each error number is a base for the case refused plus a CommonType code. A promotion
 * playlist keeps a single item. The constructor sets the URL decoder and ServiceCode before every
 * test, and Make turns alternating names and values into the dictionary that UpdateInstance reads.
 */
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
		// xUnit makes a new class instance for each test, so this setup runs before every test
		// rather than once.
		ServiceCode.Initialize(ServiceCode.AppType.Silverlight5, ServiceCode.RunType.Browser, ServiceCode.ServiceType.TORVATRA, ServiceCode.Language.Japanese, "1.2.3");
	}

	static InitParams Make(params string[] pairs)
	{
		Dictionary<string, string> dict = new Dictionary<string, string>();
		// Pairs are read two at a time, so Make("Action", "play") gives {Action: play}. An odd
		// count throws IndexOutOfRangeException on the last name, and a repeated name keeps its
		// later value.
		for (int i = 0; i < pairs.Length; i += 2)
		{
			dict[pairs[i]] = pairs[i + 1];
		}
		return InitParams.UpdateInstance(dict);
	}

	const string SampleList = "<list><item><name>Trailer</name><url bitrate=\"800\">http://media.test/t800.wmv</url><url>http://media.test/t.ism/Manifest</url></item>" +
		"<item><name>Second</name><url>http://media.test/s.wmv</url></item></list>";

	[Fact]
	public void WrongActionsServicesListsAndValuesAreRefusedWithTheirCodes()
	{
		// The base changes with the case refused. Volume 101 gives 1000 plus PARSE_MISTYPE, a
		// non-numeric Time gives 1100 plus ParameterParse, and a sample with no List at all gives
		// 500 plus ParameterNull.
		Assert.Equal(200 + (int)CommonType.PARSE_MISTYPE, Assert.Throws<ParameterException>(() => Make("Action", "play")).ErrorNumber);
		Assert.Equal(300 + (int)CommonType.PARSE_MISTYPE, Assert.Throws<ParameterException>(() => Make("Action", "sst", "Service", "rental", "List", "<list/>")).ErrorNumber);
		Assert.Equal(500 + (int)CommonType.ParameterNull, Assert.Throws<ParameterNullException>(() => Make("Action", "sample")).ErrorNumber);
		// SampleList has two items, and FirstPlay 1 picks the second in StoreJobTests, so index 2
		// lies past the end and is refused.
		Assert.Equal(600 + (int)CommonType.PARSE_MISTYPE, Assert.Throws<ParameterException>(() => Make("Action", "sample", "List", SampleList, "FirstPlay", "2")).ErrorNumber);
		Assert.Equal(1000 + (int)CommonType.PARSE_MISTYPE, Assert.Throws<ParameterException>(() => Make("Action", "promotion", "Volume", "101")).ErrorNumber);
		Assert.Equal(1100 + (int)CommonType.ParameterParse, Assert.Throws<ParameterParseFailed>(() => Make("Action", "promotion", "Time", "soon")).ErrorNumber);
	}

	[Fact]
	public void PromotionPlaylistHoldsOneItemFromXmlOrFromAUri()
	{
		// A promotion action needs no List and starts with an empty PromotionPlaylist.
		InitParams p = Make("Action", "promotion");
		PromotionPlaylist playlist = (PromotionPlaylist)p.Playlist;
		Assert.Empty(playlist.Item);

		// SetItem replaces the item rather than adding one. After two calls only the second
		// remains, and it is the same object that SetItem returned.
		playlist.SetItem("http://media.test/a.wmv", 500);
		SamplePlaylistItem item = playlist.SetItem("http://media.test/b.isml/Manifest");
		Assert.Same(item, Assert.Single(playlist.Item));
		Assert.Equal(new Uri("http://media.test/b.isml/Manifest"), item.PlayInfo.SelectPlayUri.Url);

		// This constructor takes a single item element, not a list. The url's bitrate attribute
		// becomes the StreamingPlayUri's Bitrate.
		PromotionPlaylist fromXml = new PromotionPlaylist("<item><name>Promo</name><url bitrate=\"1500\">http://media.test/p.wmv</url></item>");
		Assert.Equal("Promo", Assert.Single(fromXml.Item).Name);
		Assert.Equal(1500, ((StreamingPlayUri)fromXml.Item[0].PlayInfo.SelectPlayUri).Bitrate);
	}
}
