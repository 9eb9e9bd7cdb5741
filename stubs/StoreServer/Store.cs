// Stand-in for the video store's web API and its PlayReady licence server, on this machine. It
// answers the player's requests, as an HTTP server or as the proxy that http_proxy names (it then
// answers for any host), from the catalogue in its data folder (catalogue.xml, and the manifests and
// subtitle files that the catalogue names, served as they are). What it refuses: sign-in (dl) always;
// the licence server (a PlayReady licence request, at any address) always; a purchased play info and purchase data unless the product was
// purchased, which only a caller in the same process can record (Purchase); the purchased list holds
// only such purchases, so it starts empty.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Web;
using System.Xml.Linq;

namespace StoreServer
{
    /// <summary>A request that the store received: the host asked for, the path, the action and the parameters.</summary>
    public sealed class Received
    {
        public string Host { get; internal set; }
        public string Path { get; internal set; }
        public string Action { get; internal set; }
        public IDictionary<string, string> Parameters { get; internal set; }
        public string Cookie { get; internal set; }
    }

    public sealed class Store
    {
        private const string ApiPath = "/service/-/silverlight_torvatra/";
        private const int NotSignedIn = 301;
        private const int NotPurchased = 201;
        private const int NotFound = 404;

        private readonly string folder;
        private readonly XElement catalogue;
        private readonly HashSet<string> purchased = new HashSet<string>();
        private readonly List<Received> received = new List<Received>();
        private TcpListener listener;

        public Store(string dataFolder)
        {
            folder = System.IO.Path.GetFullPath(dataFolder);
            catalogue = XElement.Load(System.IO.Path.Combine(folder, "catalogue.xml"));
        }

        /// <summary>Listens on 127.0.0.1 (port 0: any free port) and answers the port.</summary>
        public int Start(int port)
        {
            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            new Thread(Accept) { IsBackground = true }.Start();
            return ((IPEndPoint)listener.LocalEndpoint).Port;
        }

        public void Stop() { listener.Stop(); }

        /// <summary>What the store received so far, oldest first.</summary>
        public IList<Received> Requests { get { lock (received) return received.ToList(); } }

        /// <summary>Records that the user bought the product. No request can do this: only a caller in this process.</summary>
        public void Purchase(string pid) { lock (purchased) purchased.Add(pid); }

        private bool IsPurchased(XElement product) { lock (purchased) return product != null && purchased.Contains((string)product.Attribute("pid")); }

        private void Accept()
        {
            while (true)
            {
                TcpClient client;
                try { client = listener.AcceptTcpClient(); }
                catch (SocketException) { return; }
                catch (ObjectDisposedException) { return; }
                ThreadPool.QueueUserWorkItem(o => Serve(client));
            }
        }

        private void Serve(TcpClient client)
        {
            using (client)
            using (NetworkStream stream = client.GetStream())
            {
                string[] head = ReadHead(stream).Split(new[] { "\r\n" }, StringSplitOptions.None);
                string[] line = head[0].Split(' ');
                Dictionary<string, string> headers = head.Skip(1).Where(h => h.Contains(":"))
                    .GroupBy(h => h.Substring(0, h.IndexOf(':')).Trim(), StringComparer.OrdinalIgnoreCase)
                    .ToDictionary(g => g.Key, g => g.First().Substring(g.First().IndexOf(':') + 1).Trim(), StringComparer.OrdinalIgnoreCase);
                string length;
                byte[] body = new byte[headers.TryGetValue("Content-Length", out length) ? int.Parse(length) : 0];
                for (int read = 0; read < body.Length;) read += stream.Read(body, read, body.Length - read);

                // A proxy request names the whole address; a plain one names the path and the Host header.
                string host;
                Uri uri = line[1].StartsWith("http", StringComparison.OrdinalIgnoreCase) ? new Uri(line[1])
                    : new Uri("http://" + (headers.TryGetValue("Host", out host) ? host : "localhost") + line[1]);
                Dictionary<string, string> parameters = Form(uri.Query.TrimStart('?'));
                string type;
                if (headers.TryGetValue("Content-Type", out type) && type.StartsWith("application/x-www-form-urlencoded"))
                {
                    foreach (KeyValuePair<string, string> p in Form(Encoding.UTF8.GetString(body))) parameters[p.Key] = p.Value;
                }
                string cookie;
                Received request = new Received
                {
                    Host = uri.Authority,
                    Path = uri.AbsolutePath,
                    Parameters = parameters,
                    Cookie = headers.TryGetValue("Cookie", out cookie) ? cookie : "",
                };
                if (request.Path.StartsWith(ApiPath, StringComparison.Ordinal))
                {
                    string action;
                    request.Action = parameters.TryGetValue("action", out action) ? action : request.Path.Substring(ApiPath.Length).Trim('/');
                }
                lock (received) received.Add(request);

                int status = 200;
                byte[] answer;
                if (request.Action != null) answer = Encoding.UTF8.GetBytes(Api(request).ToString(SaveOptions.DisableFormatting));
                else if (headers.ContainsKey("msprdrm_server_redirect_compat")) answer = Encoding.UTF8.GetBytes(Licence(request).ToString(SaveOptions.DisableFormatting));
                else
                {
                    string file = System.IO.Path.GetFullPath(System.IO.Path.Combine(folder, Uri.UnescapeDataString(request.Path).TrimStart('/')));
                    bool found = file.StartsWith(folder + System.IO.Path.DirectorySeparatorChar, StringComparison.Ordinal) && File.Exists(file);
                    status = found ? 200 : 404;
                    answer = found ? File.ReadAllBytes(file) : new byte[0];
                }
                byte[] response = Encoding.ASCII.GetBytes("HTTP/1.1 " + status + (status == 200 ? " OK" : " Not Found") + "\r\nContent-Type: text/xml; charset=utf-8\r\nContent-Length: "
                    + answer.Length + "\r\nConnection: close\r\n\r\n");
                stream.Write(response, 0, response.Length);
                stream.Write(answer, 0, answer.Length);
            }
        }

        private static string ReadHead(Stream stream)
        {
            StringBuilder head = new StringBuilder();
            while (!head.ToString().EndsWith("\r\n\r\n", StringComparison.Ordinal))
            {
                int b = stream.ReadByte();
                if (b < 0) break;
                head.Append((char)b);
            }
            return head.ToString();
        }

        private static Dictionary<string, string> Form(string text)
        {
            return text.Split('&').Where(p => p.Length > 0)
                .Select(p => p.Split(new[] { '=' }, 2))
                .ToDictionary(p => HttpUtility.UrlDecode(p[0]), p => p.Length > 1 ? HttpUtility.UrlDecode(p[1]) : "");
        }

        /// <summary>An address of the catalogue's (a path) made whole with the host that the player asked for.</summary>
        private static string Address(Received request, string path)
        {
            return path.StartsWith("/", StringComparison.Ordinal) ? "http://" + request.Host + path : path;
        }

        private static string Get(Received request, string name)
        {
            string value;
            return request.Parameters.TryGetValue(name, out value) ? value : null;
        }

        private static XElement Error(int code) { return new XElement("ERROR", new XElement("code", code)); }

        private IEnumerable<XElement> Products { get { return catalogue.Elements("product"); } }

        private XElement Product(string attribute, string value)
        {
            return Products.FirstOrDefault(p => (string)p.Attribute(attribute) == value);
        }

        private XElement Api(Received request)
        {
            switch (request.Action)
            {
                case "isdev":
                    return new XElement("isdev", (string)catalogue.Attribute("isdev"));
                case "sample":
                    return new XElement("license_server_uri", Address(request, (string)catalogue.Attribute("license")));
                case "info":
                    return Info(request);
                case "PLAYERINIT":
                    return PlayerInit(request);
                case "livelod":
                    return Live(request);
                case "nextlist":
                    return NextList(request);
                case "dl":
                    return Error(NotSignedIn);
                case "initdlparam":
                    return DownloadParameters(request);
                case "purchasedata":
                    return PurchaseData(request);
                case "subtitlestype":
                case "subtitlesurl":
                    return Subtitles(request);
                default:
                    return PlayInfo(request);
            }
        }

        /// <summary>The notices for the player's version (a notice without a version is for every version).</summary>
        private XElement Info(Received request)
        {
            string version = Get(request, "player_ver");
            XElement[] notices = catalogue.Elements("notice").Where(n => n.Attribute("version") == null || (string)n.Attribute("version") == version).ToArray();
            return new XElement("info",
                notices.SelectMany(n => n.Elements()).Select(e => e.Name == "message" ? new XElement("message", Uri.EscapeDataString(e.Value)) : new XElement(e)),
                new XElement("is_update", notices.Any(n => (string)n.Attribute("update") == "1") ? "1" : "0"),
                new XElement("update_must", notices.Any(n => (string)n.Attribute("must") == "1") ? "1" : "0"));
        }

        /// <summary>The page's init parameters: the product's purchased playlist when one is asked for, else the samples.</summary>
        private XElement PlayerInit(Received request)
        {
            XElement product = Product("pid", Get(request, "pid"));
            XElement list = product == null
                ? new XElement("list", catalogue.Elements("sample").Select(s => new XElement("item", new XElement("name", Uri.EscapeDataString((string)s.Attribute("name"))),
                    s.Elements("url").Select(u => new XElement("url", u.Attributes(), Address(request, u.Value))))))
                : new XElement("list", Items(product).First());
            return new XElement("PLAYERINIT",
                new XElement("action", product == null ? "sample" : "playlist"),
                product == null ? null : new XElement("service", (string)product.Attribute("shop")),
                new XElement("list", HttpUtility.HtmlEncode(list.ToString(SaveOptions.DisableFormatting))),
                new XElement("firstplay", "0"),
                new XElement("category", request.Host));
        }

        /// <summary>A live stage: its title, or with is_all_cam_info=1 each camera's play addresses.</summary>
        private XElement Live(Received request)
        {
            string pid = Get(request, "pid");
            XElement stage = catalogue.Elements("stage").FirstOrDefault(s => (string)s.Attribute("pid") == pid
                && (Get(request, "stage") == null || (string)s.Attribute("stage") == Get(request, "stage")));
            if (stage == null) return Error(NotFound);
            if (Get(request, "is_all_cam_info") != "1") return new XElement("lod", new XElement("title", (string)stage.Attribute("name")));
            return new XElement("contents", stage.Elements("cam").Select(cam => new XElement("content",
                new XElement("url_size", cam.Elements("url").Count()),
                cam.Elements("url").Select((u, i) => new XElement("url" + i, Address(request, u.Value))),
                new XElement("min_rate", (string)stage.Attribute("min_rate")),
                new XElement("max_rate", (string)stage.Attribute("max_rate")),
                new XElement("pid", pid),
                new XElement("cid", (string)cam.Attribute("cid")),
                new XElement("watermark", (string)cam.Attribute("watermark") ?? ""),
                new XElement("cam_name", (string)cam.Attribute("name")),
                new XElement("camno", (string)cam.Attribute("no")))));
        }

        /// <summary>Each part of a product as an item of the purchased list.</summary>
        private IEnumerable<XElement> Items(XElement product)
        {
            int parts = (int?)product.Attribute("parts") ?? 1;
            return Enumerable.Range(1, parts).Select(part => new XElement("item",
                new XElement("name", Uri.EscapeDataString((string)product.Attribute("name") + (parts > 1 ? " " + part : ""))),
                new XElement("pid", (string)product.Attribute("pid")),
                new XElement("shop", (string)product.Attribute("shop")),
                new XElement("part", part)));
        }

        /// <summary>The purchased list's next page: the items after the index asked for, as many as the catalogue's page size.</summary>
        private XElement NextList(Received request)
        {
            XElement[] items = Products.Where(IsPurchased).SelectMany(Items).ToArray();
            for (int i = 0; i < items.Length; i++) items[i].AddFirst(new XElement("index", i));
            int after;
            if (!int.TryParse(Get(request, "index"), out after)) after = -1;
            return new XElement("list", items.Skip(after + 1).Take((int)catalogue.Attribute("page")));
        }

        /// <summary>A purchased item's play info (the action is the page's Action): refused unless the product was purchased.</summary>
        private XElement PlayInfo(Received request)
        {
            XElement product = Product("pid", Get(request, "pid"));
            if (product == null) return Error(NotFound);
            if (!IsPurchased(product)) return Error(NotPurchased);
            return new XElement("info",
                new XElement("cid", (string)product.Attribute("cid")),
                new XElement("pid", (string)product.Attribute("pid")),
                new XElement("license_url", Address(request, (string)catalogue.Attribute("license"))),
                new XElement("mp4", (string)product.Attribute("mp4") ?? "0"),
                product.Elements("url").Select(u => new XElement("url", u.Attributes(), Address(request, u.Value))));
        }

        /// <summary>Where a downloaded video's content (by its CID) is bought or rented, and where its licence comes from.</summary>
        private XElement DownloadParameters(Received request)
        {
            XElement product = Product("cid", Get(request, "content_id"));
            if (product == null) return Error(NotFound);
            string pid = (string)product.Attribute("pid");
            return new XElement("initdlparam",
                new XElement("license_url", Address(request, (string)catalogue.Attribute("license"))),
                new XElement("shop_url", Address(request, "/shop/" + pid)),
                new XElement("success_url", Address(request, "/shop/" + pid + "/done")),
                new XElement("ppv_url", Address(request, "/ppv/" + pid)),
                new XElement("success_ppv_url", Address(request, "/ppv/" + pid + "/done")),
                new XElement("shop", (string)product.Attribute("shop")));
        }

        /// <summary>The licence UID of a purchased download; refused unless the product was purchased.</summary>
        private XElement PurchaseData(Received request)
        {
            XElement product = Product("cid", Get(request, "content_id"));
            if (product == null) return Error(NotFound);
            if (!IsPurchased(product)) return Error(NotPurchased);
            using (SHA1 sha = SHA1.Create())
            {
                byte[] hash = sha.ComputeHash(Encoding.UTF8.GetBytes((string)product.Attribute("cid")));
                return new XElement("uid", BitConverter.ToString(hash).Replace("-", "").ToLowerInvariant());
            }
        }

        /// <summary>The subtitles of a content (by cid, or by the downloaded file's hash): their type, or the address of their WebVTT file.</summary>
        private XElement Subtitles(Received request)
        {
            string cid = Get(request, "cid");
            XElement[] subtitles = catalogue.Elements("subtitle").Where(s => (string)s.Attribute("cid") == cid).ToArray();
            if (subtitles.Length == 0) return Error(NotFound);
            if (request.Action == "subtitlestype")
            {
                return new XElement("subtitles", new XElement("content_id", cid),
                    new XElement("stamp", File.GetLastWriteTimeUtc(System.IO.Path.Combine(folder, (string)subtitles[0].Attribute("file"))).ToString("yyyy-MM-dd HH:mm:ss")),
                    subtitles.Select(s => new XElement("type", (string)s.Attribute("type"))));
            }
            XElement subtitle = subtitles.FirstOrDefault(s => (string)s.Attribute("type") == Get(request, "type"));
            if (subtitle == null) return Error(NotFound);
            return new XElement("subtitles", new XElement("content_id", cid), new XElement("url", Address(request, "/" + (string)subtitle.Attribute("file"))));
        }

        /// <summary>The PlayReady licence server, which the player's licence acquirer posts to with its PlayReady headers: it always refuses, telling why in CustomData (3: no signed-in user, 1: not purchased).</summary>
        private static XElement Licence(Received request)
        {
            XNamespace soap = "http://schemas.xmlsoap.org/soap/envelope/";
            string why = request.Cookie.Contains("licenseUID=") ? "1" : "3";
            return new XElement(soap + "Envelope", new XElement(soap + "Body", new XElement(soap + "Fault",
                new XElement("faultcode", "soap:Server"),
                new XElement("faultstring", "Acquire license failed."),
                new XElement("detail", new XElement("Exception", new XElement("StatusCode", "0x8004C600"), new XElement("CustomData", why))))));
        }
    }
}
