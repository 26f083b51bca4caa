// Stand-in for the suite's update server (https://updates.example/), which can't be had here.
// It listens on 127.0.0.1 and does the server's part of the protocol that IxvaRex speaks:
//   POST /update/checkH2   answers {result, resultText, updates} with the packages it holds under
//                          <root>/<appCode>/<appChannel>/*.zip that are newer than the query: a package's
//                          ManifestHeader.mft names its version ($NEWAPPVERSION v) or price list
//                          ($PRICELISTDATE country yyyyMMdd); none newer gives an empty list
//   GET  /packages/...     serves those packages for download
//   POST /update/idms      records what it is sent (as checkH2 does) in <root>/received.log
//   GET  /update/superuser refuses: the superuser channel is an authorization no stand-in grants
// Usage: UpdateServer.exe <root> [port]
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace UpdateServer
{
    public class UpdateServer
    {
        readonly string root;
        readonly HttpListener listener = new HttpListener();

        public UpdateServer(string root, int port)
        {
            this.root = Path.GetFullPath(root);
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        }

        public void Start()
        {
            listener.Start();
            new Thread(() =>
            {
                while (listener.IsListening)
                {
                    try { Answer(listener.GetContext()); }
                    catch (HttpListenerException) { }
                    catch (ObjectDisposedException) { }
                }
            }) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            listener.Close();
        }

        void Answer(HttpListenerContext context)
        {
            string path = context.Request.Url.AbsolutePath;
            string body = new StreamReader(context.Request.InputStream).ReadToEnd();
            byte[] reply = new byte[0];
            int status = 200;
            if (context.Request.HttpMethod == "POST")
            {
                lock (this)
                    File.AppendAllText(Path.Combine(root, "received.log"), path + " " + body.Replace("\n", " ") + "\n");
                if (path == "/update/checkH2")
                    reply = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(new { result = true, resultText = "", updates = NewerPackages(JObject.Parse(body)) }));
                else if (path != "/update/idms")
                    status = 404;
            }
            else if (path == "/update/superuser")
                status = 403;
            else if (path.StartsWith("/packages/") && File.Exists(Path.Combine(root, path.Substring(10))))
                reply = File.ReadAllBytes(Path.Combine(root, path.Substring(10)));
            else
                status = 404;
            context.Response.StatusCode = status;
            context.Response.ContentLength64 = reply.Length;
            context.Response.OutputStream.Write(reply, 0, reply.Length);
            context.Response.Close();
        }

        List<string> NewerPackages(JObject query)
        {
            string app = (string)query["appCode"], channel = (string)query["appChannel"], version = (string)query["appVer"];
            var dates = (query["priceLists"] as JArray ?? new JArray()).ToDictionary(p => ((string)p["Country"]).ToUpper(), p => (int)p["LastValDate"]);
            var dir = new DirectoryInfo(Path.Combine(root, app, channel));
            var offered = new List<KeyValuePair<string, string>>();
            foreach (var zip in dir.Exists ? dir.GetFiles("*.zip") : new FileInfo[0])
            {
                string[] manifest = ReadManifest(zip.FullName);
                string newVersion = Argument(manifest, "$NEWAPPVERSION", 1);
                string country = (Argument(manifest, "$PRICELISTDATE", 1) ?? "").ToUpper();
                int.TryParse(Argument(manifest, "$PRICELISTDATE", 2), out int date);
                if (newVersion != null ? CompareVersions(newVersion, version) > 0 : dates.ContainsKey(country) && dates[country] < date)
                    offered.Add(new KeyValuePair<string, string>(newVersion ?? version, "packages/" + app + "/" + channel + "/" + zip.Name));
            }
            offered.Sort((a, b) => CompareVersions(a.Key, b.Key) != 0 ? CompareVersions(a.Key, b.Key) : string.CompareOrdinal(a.Value, b.Value));
            return offered.Select(o => o.Value).ToList();
        }

        static string[] ReadManifest(string zipFile)
        {
            using (var zip = ZipFile.OpenRead(zipFile))
            {
                var entry = zip.GetEntry("ManifestHeader.mft");
                if (entry == null)
                    return new string[0];
                using (var reader = new StreamReader(entry.Open()))
                    return reader.ReadToEnd().Split('\n');
            }
        }

        static string Argument(string[] manifest, string command, int index)
        {
            var words = manifest.Select(l => l.Trim().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                .FirstOrDefault(w => w.Length > index && w[0].ToUpper() == command);
            return words?[index];
        }

        static int CompareVersions(string a, string b)
        {
            string[] x = a.Split('.'), y = (b ?? "").Split('.');
            for (int i = 0; i < Math.Max(x.Length, y.Length); i++)
            {
                int.TryParse(i < x.Length ? x[i] : "0", out int p);
                int.TryParse(i < y.Length ? y[i] : "0", out int q);
                if (p != q)
                    return p.CompareTo(q);
            }
            return 0;
        }

        static void Main(string[] args)
        {
            var server = new UpdateServer(args[0], args.Length > 1 ? int.Parse(args[1]) : 8765);
            server.Start();
            Console.WriteLine("Update server stand-in on http://127.0.0.1:" + (args.Length > 1 ? args[1] : "8765") + "/ serving " + args[0]);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
