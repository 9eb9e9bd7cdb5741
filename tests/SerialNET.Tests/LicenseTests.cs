/*
 * Checks that assigning a known invalid key to `License.LicenseKey` throws, with a message
 * starting "License key is invalid."
 */
using System;
using SerialNET;
using Xunit;

public class LicenseTests
{
	[Fact]
	public void LicenseKeyRefusesTheShippedPlaceholder()
	{
		Exception e = Assert.ThrowsAny<Exception>(() => new License().LicenseKey = "YOUR-SERIALNET-LICENSE-KEY");
		Assert.StartsWith("License key is invalid.", e.Message);
	}
}
