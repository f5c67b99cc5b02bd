// Stand-in for the vendor's sign-in service (http://service.example/Chat/SecuritySSL.ashx,
// GetInfoSSL.ashx, PushInfoSSL.ashx) and its support chat server (SISChat/SISChat.ashx). The
// program reaches it through the HTTP proxy setting of its .config, which points at this machine;
// this process answers those requests on 127.0.0.1. A company id is looked up in companies.json;
// the answers use the program's own encoding (AES text from AlroNix.Module's EncryptDecrypt, then
// Base64 of its UTF-8 bytes). The chat keeps each user's conversation in memory (SISChat.cs).
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Newtonsoft.Json.Linq;
using AlroNix.Module;

namespace SignInService
{
    public static class Program
    {
        private static JObject settings;

        public static void Main(string[] args)
        {
            string file = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "companies.json");
            settings = JObject.Parse(File.ReadAllText(file));
            var listener = new TcpListener(IPAddress.Loopback, (int)settings["Port"]);
            listener.Start();
            Console.WriteLine("sign-in stand-in listening on 127.0.0.1:" + settings["Port"]);
            while (true)
            {
                using (TcpClient client = listener.AcceptTcpClient())
                {
                    try { Serve(client.GetStream()); }
                    catch (Exception e) { Console.Error.WriteLine(e.Message); }
                }
            }
        }

        private static void Serve(NetworkStream stream)
        {
            var reader = new StreamReader(stream, Encoding.ASCII);
            string requestLine = reader.ReadLine() ?? "";
            while (!string.IsNullOrEmpty(reader.ReadLine())) { }
            string target = requestLine.Split(' ').Length > 1 ? requestLine.Split(' ')[1] : "/";
            Uri uri = target.StartsWith("/") ? new Uri("http://localhost" + target) : new Uri(target);
            string query = System.Web.HttpUtility.ParseQueryString(uri.Query)["id"] ?? "";
            string id = Uri.UnescapeDataString(query);
            string page = uri.AbsolutePath.Substring(uri.AbsolutePath.LastIndexOf('/') + 1);
            int status = 200;
            // The chat's id is JSON escaped once for the query (SISChat.CreateJSONSerialize).
            bool chat = page == "SISChat.ashx";
            string body = chat ? SISChat.Answer(query, ref status) : Answer(page, id, ref status);
            byte[] content = Encoding.UTF8.GetBytes(body);
            byte[] head = Encoding.ASCII.GetBytes("HTTP/1.1 " + status + (status == 200 ? " OK" : status == 404 ? " Not Found" : " Bad Request") + "\r\nContent-Type: text/" + (chat ? "html" : "plain") + "; charset=utf-8\r\nContent-Length: " + content.Length + "\r\nConnection: close\r\n\r\n");
            stream.Write(head, 0, head.Length);
            stream.Write(content, 0, content.Length);
        }

        private static string Encode(string plain)
        {
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(EncryptDecrypt.AESEncrypt(plain, (string)settings["Key"], (string)settings["IV"])));
        }

        /// <summary>The answer of one page for a company id (or, for PushInfoSSL, the pushed data).</summary>
        public static string Answer(string page, string id, ref int status)
        {
            JObject company = settings["Companies"][id.ToUpperInvariant()] as JObject;
            switch (page)
            {
                case "SecuritySSL.ashx":
                    if (company == null) { status = 404; return ""; }
                    return Encode(DevExpress.Xpo.DB.MySqlConnectionProvider.GetConnectionString(
                        (string)company["SQLServer"], (string)company["SQLUser"], (string)company["SQLPassword"], (string)company["SQLDatabase"]));
                case "GetInfoSSL.ashx":
                    if (company == null) { status = 404; return ""; }
                    var info = new JObject { ["SQLType"] = company["SQLType"], ["SQLServer"] = company["SQLServer"], ["SQLDatabase"] = company["SQLDatabase"] };
                    return Encode(info.ToString(Newtonsoft.Json.Formatting.None));
                case "PushInfoSSL.ashx":
                    Console.WriteLine("logged on: " + EncryptDecrypt.AESDecrypt(Encoding.UTF8.GetString(Convert.FromBase64String(id)), (string)settings["Key"], (string)settings["IV"]));
                    return Guid.NewGuid().ToString();
                default:
                    status = 404;
                    return "";
            }
        }
    }
}
