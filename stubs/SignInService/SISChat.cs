// Stand-in for the vendor's support chat server (http://chatserver.example/SISChat/SISChat.ashx,
// called by AlroNix.Module.SISChatVC). The id is the JSON of
// AlroNix.Module.SISChat.CreateJSONSerialize (Company, User, FullName, Direction, Text). Direction
// "eIn" adds Text to the user's conversation; every call answers the conversation so far as an HTML
// fragment (one paragraph a message). Conversations live in this process's memory, one per company
// and user.
using System;
using System.Collections.Generic;
using System.Net;
using System.Text;
using Newtonsoft.Json.Linq;

namespace SignInService
{
    public static class SISChat
    {
        private class Message
        {
            public DateTime Time;
            public string From;
            public string Text;
        }

        private static readonly Dictionary<string, List<Message>> conversations = new Dictionary<string, List<Message>>();

        /// <summary>The chat page's answer for one request id; status 400 when the id is no chat JSON.</summary>
        public static string Answer(string id, ref int status)
        {
            JObject request;
            try { request = JObject.Parse(id); }
            catch (Exception) { status = 400; return ""; }
            string user = (string)request["User"] ?? "";
            if (user == "") { status = 400; return ""; }
            string key = ((string)request["Company"] ?? "").ToUpperInvariant() + "/" + user;
            lock (conversations)
            {
                List<Message> messages;
                if (!conversations.TryGetValue(key, out messages)) conversations[key] = messages = new List<Message>();
                string text = ((string)request["Text"] ?? "").Trim();
                if ((string)request["Direction"] == "eIn" && text != "")
                {
                    string name = (string)request["FullName"];
                    messages.Add(new Message { Time = DateTime.Now, From = string.IsNullOrEmpty(name) ? user : name, Text = text });
                }
                return Html(messages);
            }
        }

        private static string Html(List<Message> messages)
        {
            var sb = new StringBuilder();
            foreach (Message m in messages)
                sb.AppendFormat("<p><b>{0:yyyy.MM.dd HH:mm} {1}</b><br/>{2}</p>", m.Time, WebUtility.HtmlEncode(m.From),
                    WebUtility.HtmlEncode(m.Text).Replace("\r\n", "<br/>").Replace("\n", "<br/>"));
            return sb.ToString();
        }
    }
}
