// Stand-in for the xsp4 web server (Debian's mono-xsp4 4.2 does not start on Mono 6.8: it uses the
// Mono.Security TLS types that Mono 6.8 removed). Serves one ASP.NET site folder over HTTP through the
// ASP.NET hosting API (System.Web.Hosting) with the same command line: --port, --address, --root.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Web;
using System.Web.Hosting;

namespace WebHost
{
    /// <summary>
    /// Serves one ASP.NET site. Main builds the site's application domain through ApplicationHost,
    /// then hands each HttpListener request to a thread-pool thread, which copies it into a
    /// serializable Request. SiteHost.Process, running in that domain, feeds the Request to
    /// HttpRuntime through WorkerRequest, which collects the status, headers and body into a
    /// Response until EndOfRequest or the final flush sets Done. Unlike xsp4, the whole response is
    /// buffered and sent only after the page finishes, and a page that runs longer than five
    /// minutes gets a 500 answer.
    /// </summary>
    [Serializable]
    public class Request
    {
        public string Verb, Path, Query, RemoteAddress, LocalAddress;
        public int LocalPort;
        public string[][] Headers;
        public byte[] Body;
    }

    [Serializable]
    public class Response
    {
        public int Status = 200;
        public string StatusText = "OK";
        public List<string[]> Headers = new List<string[]>();
        public byte[] Body = new byte[0];
    }

    /// <summary>Lives in the site's application domain and runs requests through ASP.NET.</summary>
    public class SiteHost : MarshalByRefObject
    {
        public override object InitializeLifetimeService() { return null; }

        public Response Process(Request request)
        {
            var wr = new WorkerRequest(request);
            HttpRuntime.ProcessRequest(wr);
            if (!wr.Done.WaitOne(TimeSpan.FromMinutes(5)))
                return new Response { Status = 500, StatusText = "Timeout", Body = System.Text.Encoding.UTF8.GetBytes("The site did not answer within 5 minutes.") };
            return wr.Response;
        }
    }

    internal class WorkerRequest : SimpleWorkerRequest
    {
        private readonly Request req;
        private readonly MemoryStream body = new MemoryStream();
        public readonly Response Response = new Response();
        public readonly System.Threading.ManualResetEvent Done = new System.Threading.ManualResetEvent(false);

        public WorkerRequest(Request req) : base(req.Path.TrimStart('/'), req.Query, TextWriter.Null) { this.req = req; }

        public override string GetHttpVerbName() { return req.Verb; }
        public override string GetUriPath() { return req.Path; }
        // The whole path names the file (SimpleWorkerRequest would take a page in a folder as the folder plus path info).
        public override string GetFilePath() { return req.Path; }
        public override string GetPathInfo() { return ""; }
        public override string GetFilePathTranslated() { return Path.Combine(GetAppPathTranslated(), req.Path.TrimStart('/').Replace('/', Path.DirectorySeparatorChar)); }
        public override string GetQueryString() { return req.Query; }
        public override string GetRawUrl() { return string.IsNullOrEmpty(req.Query) ? req.Path : req.Path + "?" + req.Query; }
        public override string GetRemoteAddress() { return req.RemoteAddress; }
        public override string GetLocalAddress() { return req.LocalAddress; }
        public override int GetLocalPort() { return req.LocalPort; }
        public override string GetServerName() { return req.LocalAddress; }

        private string Header(string name)
        {
            var h = req.Headers.FirstOrDefault(x => string.Equals(x[0], name, StringComparison.OrdinalIgnoreCase));
            return h?[1];
        }

        public override string GetKnownRequestHeader(int index) { return Header(GetKnownRequestHeaderName(index)); }
        public override string GetUnknownRequestHeader(string name) { return Header(name); }
        public override string[][] GetUnknownRequestHeaders()
        {
            return req.Headers.Where(h => GetKnownRequestHeaderIndex(h[0]) < 0).ToArray();
        }
        public override byte[] GetPreloadedEntityBody() { return req.Body; }
        public override int GetPreloadedEntityBodyLength() { return req.Body?.Length ?? 0; }
        public override bool IsEntireEntityBodyIsPreloaded() { return true; }
        public override int GetTotalEntityBodyLength() { return req.Body?.Length ?? 0; }

        public override void SendStatus(int statusCode, string statusDescription) { Response.Status = statusCode; Response.StatusText = statusDescription; }
        public override void SendKnownResponseHeader(int index, string value) { Response.Headers.Add(new[] { GetKnownResponseHeaderName(index), value }); }
        public override void SendUnknownResponseHeader(string name, string value) { Response.Headers.Add(new[] { name, value }); }
        public override void SendResponseFromMemory(byte[] data, int length) { body.Write(data, 0, length); }
        public override void SendResponseFromFile(string filename, long offset, long length)
        {
            using (var f = File.OpenRead(filename)) { f.Seek(offset, SeekOrigin.Begin); var b = new byte[length]; int n = f.Read(b, 0, b.Length); body.Write(b, 0, n); }
        }
        // ASP.NET ends a request with EndOfRequest, or, when it answers with an error page itself, with a final flush.
        public override void FlushResponse(bool finalFlush) { if (finalFlush) Finish(); }
        public override void EndOfRequest() { Finish(); }
        private void Finish() { lock (body) { Response.Body = body.ToArray(); Done.Set(); } }
    }

    public static class Program
    {
        public static int Main(string[] args)
        {
            string address = "0.0.0.0", root = Directory.GetCurrentDirectory();
            int port = 8080;
            // Only --port, --address and --root are read. Other xsp4 options, such as --https or
            // --applications, are ignored, and a flag given last without a value is dropped.
            for (int i = 0; i < args.Length - 1; i++)
            {
                if (args[i] == "--port") port = int.Parse(args[i + 1]);
                else if (args[i] == "--address") address = args[i + 1];
                else if (args[i] == "--root") root = Path.GetFullPath(args[i + 1]);
            }
            // The site's application domain loads its code from the site's bin folder, this host too.
            string bin = Path.Combine(root, "bin");
            Directory.CreateDirectory(bin);
            string self = typeof(SiteHost).Assembly.Location;
            File.Copy(self, Path.Combine(bin, Path.GetFileName(self)), true);
            var host = (SiteHost)ApplicationHost.CreateApplicationHost(typeof(SiteHost), "/", root);

            var listener = new HttpListener();
            listener.Prefixes.Add("http://" + (address == "0.0.0.0" ? "*" : address) + ":" + port + "/");
            listener.Start();
            Console.WriteLine("Listening on address: " + address + " port: " + port + " root: " + root);
            // Unlike xsp4, which by default stops when Return is pressed, this loop runs until the
            // process is killed.
            while (true)
            {
                HttpListenerContext ctx = listener.GetContext();
                System.Threading.ThreadPool.QueueUserWorkItem(_ => Serve(host, ctx, address, port));
            }
        }

        private static void Serve(SiteHost host, HttpListenerContext ctx, string address, int port)
        {
            try
            {
                var r = ctx.Request;
                byte[] bodyBytes;
                using (var ms = new MemoryStream()) { r.InputStream.CopyTo(ms); bodyBytes = ms.ToArray(); }
                var request = new Request
                {
                    Verb = r.HttpMethod,
                    Path = Uri.UnescapeDataString(r.Url.AbsolutePath),
                    Query = r.Url.Query.TrimStart('?'),
                    RemoteAddress = r.RemoteEndPoint?.Address.ToString(),
                    LocalAddress = r.LocalEndPoint?.Address.ToString() ?? address,
                    LocalPort = port,
                    Headers = r.Headers.AllKeys.Select(k => new[] { k, r.Headers[k] }).ToArray(),
                    Body = bodyBytes
                };
                Response response = host.Process(request);
                var o = ctx.Response;
                o.StatusCode = response.Status;
                o.StatusDescription = response.StatusText ?? "";
                foreach (var h in response.Headers)
                {
                    if (string.Equals(h[0], "Content-Length", StringComparison.OrdinalIgnoreCase)) continue;
                    if (string.Equals(h[0], "Content-Type", StringComparison.OrdinalIgnoreCase)) o.ContentType = h[1];
                    else if (string.Equals(h[0], "Location", StringComparison.OrdinalIgnoreCase)) o.RedirectLocation = h[1];
                    else o.Headers.Add(h[0], h[1]);
                }
                o.ContentLength64 = response.Body.Length;
                o.OutputStream.Write(response.Body, 0, response.Body.Length);
                o.Close();
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e);
                try { ctx.Response.StatusCode = 500; ctx.Response.Close(); } catch { }
            }
        }
    }
}
