using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Player.Model.ControlAPI;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Settings;
using Xunit;

public class WebAPITests : IDisposable
{
	class ServerSettings : IWebServerSettings
	{
		public string WebAPIHost { get; set; }
		public string WebAPIPath { get { return "/api/"; } }
		public Uri WebAPIHTTPUri { get { return new Uri("http://" + WebAPIHost + WebAPIPath); } }
		public Uri WebAPIHTTPSUri { get { return new Uri("https://" + WebAPIHost + WebAPIPath); } }
		public ActionSettingType ActionSettingType { get; set; }
		public bool IsDevelopment { get; set; }
		public string ApplicationType { get { return "8"; } }
	}

	class LicenseUID : GetLicenseUIDModelBase
	{
		public readonly ManualResetEvent Done = new ManualResetEvent(false);
		public string Response;
		public int ErrorCode;

		public LicenseUID(IWebServerSettings settings, LoginModelBase login, string key) : base(settings, login, key) { }
		protected override bool IsSSL { get { return true; } }
		protected override void Succsess(string response) { Response = response; ErrorCode = 0; Done.Set(); }
		protected override void Failed(string response, int errorCode) { Response = response; ErrorCode = errorCode; Done.Set(); }
	}

	readonly HttpListener listener = new HttpListener();
	readonly ServerSettings settings = new ServerSettings { IsDevelopment = true };
	string requestPath, requestBody, reply = "<ok/>";
	int status = 200;

	public WebAPITests()
	{
		TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
		probe.Start();
		settings.WebAPIHost = "127.0.0.1:" + ((IPEndPoint)probe.LocalEndpoint).Port;
		probe.Stop();
		listener.Prefixes.Add("http://" + settings.WebAPIHost + "/");
		listener.Start();
		new Thread(Serve) { IsBackground = true }.Start();
	}

	void Serve()
	{
		while (listener.IsListening)
		{
			HttpListenerContext context;
			try { context = listener.GetContext(); } catch (Exception) { return; }
			requestPath = context.Request.Url.AbsolutePath;
			requestBody = new StreamReader(context.Request.InputStream).ReadToEnd();
			context.Response.StatusCode = status;
			using (StreamWriter writer = new StreamWriter(context.Response.OutputStream)) { writer.Write(reply); }
		}
	}

	public void Dispose()
	{
		listener.Close();
	}

	LicenseUID Execute(LoginModelBase login, string key)
	{
		LicenseUID model = new LicenseUID(settings, login, key);
		model.execute();
		Assert.True(model.Done.WaitOne(10000));
		return model;
	}

	[Fact]
	public void ExecuteSendsItsActionAndParametersAndEndsInSuccsess()
	{
		settings.ActionSettingType = ActionSettingType.PARAM;
		LicenseUID model = Execute(null, "KEY 1");
		Assert.Equal("/api/", requestPath);
		Assert.Equal("license_key=KEY%201&action=dl", requestBody);
		Assert.Equal("<ok/>", model.Response);

		settings.ActionSettingType = ActionSettingType.URL;
		LoginModelBase login = new LoginModelBase(new ViewModelBase(), o => { }, o => { });
		login.ID = "user";
		login.Password = "pw";
		Execute(login, "");
		Assert.Equal("/api/dl/", requestPath);
		Assert.Equal("id=user&pass=pw", requestBody);
	}

	[Fact]
	public void AnErrorReplyEndsInFailedWithItsCode()
	{
		settings.ActionSettingType = ActionSettingType.PARAM;
		reply = "<ERROR><code>301</code></ERROR>";
		Assert.Equal(301, Execute(null, "K").ErrorCode);

		reply = "<ERROR><code>none</code></ERROR>";
		Assert.Equal(-1, Execute(null, "K").ErrorCode);

		status = 500;
		reply = "server down";
		LicenseUID model = Execute(null, "K");
		Assert.Equal(-1, model.ErrorCode);
		Assert.Equal("server down", model.Response);
	}

	[Fact]
	public void LoginModelRaisesChangesUnderTheViewNamesAndRunsItsButtons()
	{
		ViewModelBase vm = new ViewModelBase();
		List<string> changed = new List<string>();
		vm.PropertyChanged += (s, e) => changed.Add(e.PropertyName);
		object ok = null, close = null;
		LoginModelBase login = new LoginModelBase(vm, o => ok = o, o => close = o, "LoginID", "LoginPassword");
		int canExecuteChanged = 0;
		login.OKButtonCommand.CanExecuteChanged += (s, e) => canExecuteChanged++;

		login.ID = "user";
		login.Password = "pw";
		Assert.Equal(new[] { "LoginID", "LoginPassword" }, changed);
		Assert.Equal(2, canExecuteChanged);
		Assert.True(login.OKButtonCommand.CanExecute(null));
		login.OKButtonCommand.Execute("ok");
		login.CloseButtonCommand.Execute("close");
		Assert.Equal("ok", ok);
		Assert.Equal("close", close);

		Assert.Equal(300 + (int)CommonType.ArgumentEmpty,
			Assert.Throws<ArgumentEmptyAssert>(() => new LoginModelBase(vm, o => { }, o => { }, " ")).ErrorNumber);
	}
}
