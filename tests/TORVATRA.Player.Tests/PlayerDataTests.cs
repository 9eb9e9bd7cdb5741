/*
 * Parses the player's XML payloads directly, without starting an App: notices, LOD live playlists
 * and stage info, the init parameters of a downloaded file, and fragment URIs. The constructor
 * sets the URL decoder, because the tests expect %20 in names and messages to come back as spaces.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using TORVATRA.Error;
using TORVATRA.Player.AdvancedSystemFormat;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.DMV;
using TORVATRA.Util;
using Xunit;

public class PlayerDataTests
{
	public PlayerDataTests()
	{
		StringConvertUtil.UrlDecode = Uri.UnescapeDataString;
	}

	[Fact]
	public void PlayerInfoGivesNoticesInOrderAndTheUpdateFlags()
	{
		LocalPlayerInfo info = new LocalPlayerInfo(
			"<info><message>New%20version</message><notice><link>http://player.test/update</link></notice>" +
			"<link>not a uri</link><message>Bye</message><is_update>1</is_update><update_must>true</update_must></info>");

		// Contents keeps document order and mixes messages with links. The link inside notice
		// becomes a Uri, the bare link that isn't a URI is left out, and %20 is decoded. is_update
		// 1 reads as true, while update_must written as the word true is expected to read false.
		Assert.Equal(new object[] { "New version", new Uri("http://player.test/update"), "Bye" }, info.Contents);
		Assert.True(info.isUpdate);
		Assert.False(info.updateMust);
	}

	const string StageXml =
		"<response><content><url_size>2</url_size><url0>http://live.test/a.isml/Manifest</url0><url1>http://live.test/b.isml/Manifest</url1>" +
		"<min_rate>300</min_rate><max_rate>1500</max_rate><pid>p1</pid><cid>c1</cid><camno>2</camno></content></response>";

	[Fact]
	public void LodLivePlaylistDropsARepeatedProduct()
	{
		LODLivePlaylist playlist = new LODLivePlaylist(
			"<list><item><name>Stage%20one</name><shop>s</shop><pid>p1</pid><category>c</category><stage>1</stage></item>" +
			"<item><shop>s</shop><pid>p1</pid><category>c</category></item>" +
			"<item><shop>s</shop><pid>p2</pid><category>c</category><camno>3</camno></item></list>");
		// The second item repeats pid p1 and is dropped. Products keep their first-seen order, and
		// the first item's name is decoded.
		Assert.Equal(new[] { "p1", "p2" }, playlist.Item.Select(n => ((LODLivePlaylistItem)n).ProductID));
		Assert.Equal("Stage one", playlist.Item[0].Name);
	}

	[Fact]
	public void LodLiveErrorsTellWhichFieldFailed()
	{
		// An item with no pid fails with 600 plus XMLElementNotFound.
		CommonError item = Assert.Throws<CommonError>(() => new LODLivePlaylist("<list><item><shop>s</shop><category>c</category></item></list>"));
		Assert.Equal(600 + (int)CommonType.XMLElementNotFound, item.ErrorNumber);

		// A stage reply whose max_rate is not a number fails with 600 plus ArgumentParse.
		// ThrowsAny lets a subclass of CommonError through.
		CommonError stage = Assert.ThrowsAny<CommonError>(() => new LODLiveStageInfo(new LODLivePlaylist("<list><item><shop>s</shop><pid>p</pid><category>c</category></item></list>").Item[0], StageXml.Replace("<max_rate>1500</max_rate>", "<max_rate>fast</max_rate>")));
		Assert.Equal(600 + (int)CommonType.ArgumentParse, stage.ErrorNumber);

		// A reply with no content element gives the bare XmlContentParseError code, with no base
		// added, even for a promotion item.
		Assert.Equal((int)CommonType.XmlContentParseError, Assert.Throws<CommonError>(() => new LODLiveStageInfo(new PromotionPlaylist().SetItem("http://a.test/v"), "<response/>")).ErrorNumber);
	}

	[Fact]
	public void WebInitParamNeedsAShopOrPpvUrl()
	{
		string folder = Path.Combine(Path.GetTempPath(), "torvatra-" + Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(folder);
		try
		{
			// The file's encryption header names content c01. The init XML gives a licence URL but
			// no shop or PPV URL, so WebInitParam throws with 800 plus ParameterEmpty.
			using (ASFFileStream asf = new ASFFileStream(PlayerRun.Wmv(folder, "downloaded.wmv", 30, "c01")))
			{
				ParameterEmptyException e = Assert.Throws<ParameterEmptyException>(() => new WebInitParam("<init><license_url>http://license.test/ppv</license_url></init>", asf));
				Assert.Equal(800 + (int)CommonType.ParameterEmpty, e.ErrorNumber);
			}
		}
		finally { Directory.Delete(folder, true); }
	}

	[Fact]
	public void FragmentUriGivesTrackAndTimeOrRefusesAnotherUri()
	{
		// The track name and the number after it are read from the Fragments segment. A Manifest
		// URL has no such segment and throws FormatException.
		FragmentUri uri = new FragmentUri(new Uri("http://media.test/v.ism/QualityLevels(800)/Fragments(Video=123450000)/"));
		Assert.Equal("Video", uri.TrackType);
		Assert.Equal(123450000L, uri.TimeOffset);
		Assert.Throws<FormatException>(() => new FragmentUri("http://media.test/v.ism/Manifest"));
	}
}
