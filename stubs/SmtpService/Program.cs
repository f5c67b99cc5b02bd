// Stand-in for the mail server that WebParameters names (SMTP host, port, user): answers SMTP on
// 127.0.0.1 (port 2525, or the second argument) and stores each message it is given as an .eml
// file in the folder named by the first argument (default: $ALRONIX_SMTP_DIR, else <temp>/AlroNixSmtp).
// It accepts any sender, recipient and AUTH PLAIN/LOGIN user; it offers no TLS.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SmtpService
{
    /// <summary>
    /// Each accepted connection gets its own background thread, which reads commands line by line
    /// and picks the reply from the first four characters alone. Unlike a real SMTP server, it
    /// never checks command order or arguments, so DATA is accepted without MAIL or RCPT. The
    /// stored .eml file holds only the DATA text, without the envelope sender or recipients.
    /// </summary>
    public static class Program
    {
        static string dir;

        public static void Main(string[] args)
        {
            dir = args.Length > 0 ? args[0] : Environment.GetEnvironmentVariable("ALRONIX_SMTP_DIR");
            if (string.IsNullOrEmpty(dir)) dir = Path.Combine(Path.GetTempPath(), "AlroNixSmtp");
            Directory.CreateDirectory(dir);
            int port = args.Length > 1 ? int.Parse(args[1]) : 2525;
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SMTP on 127.0.0.1:" + port + ", messages in " + dir);
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() => Serve(client)) { IsBackground = true }.Start();
            }
        }

        static void Serve(TcpClient client)
        {
            using (client)
            using (var stream = client.GetStream())
            {
                var latin = Encoding.GetEncoding(28591); // bytes as they come: the message keeps its own encoding
                var reader = new StreamReader(stream, latin);
                var writer = new StreamWriter(stream, latin) { NewLine = "\r\n", AutoFlush = true };
                writer.WriteLine("220 localhost SMTP stand-in");
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    var cmd = line.Length >= 4 ? line.Substring(0, 4).ToUpperInvariant() : line.ToUpperInvariant();
                    if (cmd == "EHLO") { writer.WriteLine("250-localhost"); writer.WriteLine("250-AUTH PLAIN LOGIN"); writer.WriteLine("250 8BITMIME"); }
                    else if (cmd == "AUTH")
                    {
                        var parts = line.Split(' ');
                        if (parts.Length > 1 && parts[1].ToUpperInvariant() == "LOGIN")
                        {
                            if (parts.Length < 3) { writer.WriteLine("334 VXNlcm5hbWU6"); reader.ReadLine(); }
                            writer.WriteLine("334 UGFzc3dvcmQ6"); reader.ReadLine();
                        }
                        else if (parts.Length < 3) { writer.WriteLine("334 "); reader.ReadLine(); }
                        writer.WriteLine("235 Authenticated");
                    }
                    else if (cmd == "DATA")
                    {
                        writer.WriteLine("354 End data with <CR><LF>.<CR><LF>");
                        var message = new StringBuilder();
                        while ((line = reader.ReadLine()) != null && line != ".")
                            message.Append(line.StartsWith(".") ? line.Substring(1) : line).Append("\r\n");
                        var file = Path.Combine(dir, DateTime.Now.ToString("yyyyMMdd-HHmmss-fff") + "-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".eml");
                        File.WriteAllText(file, message.ToString(), latin);
                        Console.WriteLine("stored " + file);
                        writer.WriteLine("250 OK stored");
                    }
                    else if (cmd == "QUIT") { writer.WriteLine("221 Bye"); break; }
                    else if (cmd == "HELO" || cmd == "MAIL" || cmd == "RCPT" || cmd == "RSET" || cmd == "NOOP") writer.WriteLine("250 OK");
                    else writer.WriteLine("502 Command not implemented");
                }
            }
        }
    }
}
