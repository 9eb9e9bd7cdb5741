using System;
using TORVATRA.Environment;
using TORVATRA.Error;
using Xunit;

public class ErrorTests
{
	[Fact]
	public void ErrorsNumberTheArgumentAndKindAndDisplayTheirCodes()
	{
		ServiceCode.Initialize(ServiceCode.AppType.Silverlight5, ServiceCode.RunType.Install, ServiceCode.ServiceType.LOD, ServiceCode.Language.Japanese, "2.0");
		ErrorCodesAndType type = new ErrorCodesAndType(MajorCode.Play, MinorCode.STSS, ProcessType.MediaModel);

		ArgumentAssert argument = new ArgumentAssert("rate", 3, type, CommonType.ArgumentRange, "x");
		Assert.Equal(303, argument.ErrorNumber);
		Assert.Equal("x", argument.Added0);
		Assert.Equal("エラーコード：5231-2.0-6-6-42-303", argument.DisplayMessage);

		Exception inner = new FormatException("bad");
		ParameterParseFailed parse = new ParameterParseFailed("Volume", 10, inner, MajorCode.Setting, MinorCode.Other, ProcessType.InitParam);
		Assert.Equal(1015, parse.ErrorNumber);
		Assert.Same(inner, parse.InnerException);
		Assert.Equal("エラーコード：5231-2.0-5-9-1-1015", parse.DisplayMessage);

		Assert.Equal(201, new ArgumentNullAssert("item", 2, type).ErrorNumber);
		Assert.Equal(1099, new CommonError("WebAPI Error.", type, 1000 + 99).ErrorNumber);
		Assert.Equal((int)CommonType.NetworkError, new CommonError("Network Error.", inner, type, CommonType.NetworkError).ErrorNumber);
	}
}
