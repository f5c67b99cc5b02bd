// Stand-in for the Outlook interop (Microsoft.Office.Interop.Outlook). There is no Outlook here:
// one in-memory store per process holds folders and items; sent mail and items saved with SaveAs
// are written as .eml (MIME text) files to the folder named by ALRONIX_OUTLOOK_DIR
// (default: <temp>/AlroNixOutlook); mail (.eml, with its attachments) in its Inbox subfolder and vCards (.vcf) in its Contacts subfolder
// are the Inbox's and the Contacts folder's items at start; mail put in the Inbox subfolder later arrives at the next Logon.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace Microsoft.Office.Interop.Outlook
{
    /// <summary>
    /// Models Outlook's object model on a single static NameSpace, which every Application returns.
    /// The NameSpace builds a root folder with eight default folders and fills the Inbox and
    /// Contacts from files. Items.Put is the one way items join a folder: it takes the item out of
    /// its former folder first, so Save, Move and Send leave an item in one folder at a time.
    /// ToMime renders an item as the text that Send, Display and SaveAs write.
    /// </summary>
    public enum OlItemType { olMailItem = 0, olAppointmentItem = 1, olContactItem = 2, olTaskItem = 3 }
    public enum OlSaveAsType { olTXT = 0, olRTF = 1, olMSG = 3, olHTML = 5 }
    public enum OlDefaultFolders { olFolderDeletedItems = 3, olFolderOutbox = 4, olFolderSentMail = 5, olFolderInbox = 6, olFolderCalendar = 9, olFolderContacts = 10, olFolderTasks = 13, olFolderDrafts = 16 }

    /// <summary>The Outlook application; all instances share one store.</summary>
    [ProgId("Outlook.Application"), Guid("0006F03A-0000-0000-C000-000000000046"), ComVisible(true)]
    public class Application
    {
        static readonly NameSpace shared = new NameSpace();
        public NameSpace Session => shared;
        public NameSpace GetNamespace(string type) => shared;
        public Explorer ActiveExplorer() => shared.Explorer;
        public object CreateItem(OlItemType type)
        {
            switch (type)
            {
                case OlItemType.olTaskItem: return new TaskItem(shared);
                case OlItemType.olContactItem: return new ContactItem(shared);
                // An appointment request gives a MailItem here, unlike Outlook, which creates an
                // AppointmentItem.
                default: return new MailItem(shared);
            }
        }
        internal static string OutDir
        {
            get
            {
                var d = Environment.GetEnvironmentVariable("ALRONIX_OUTLOOK_DIR");
                if (string.IsNullOrEmpty(d)) d = Path.Combine(Path.GetTempPath(), "AlroNixOutlook");
                Directory.CreateDirectory(d);
                return d;
            }
        }
    }

    public class NameSpace
    {
        internal readonly Folders Stores = new Folders();
        internal readonly Explorer Explorer;
        readonly Folder root;
        public NameSpace()
        {
            root = new Folder(this, "Personal Folders");
            Stores.Add(root);
            foreach (var n in new[] { "Inbox", "Sent Items", "Drafts", "Contacts", "Tasks", "Calendar", "Deleted Items", "Outbox" })
                root.Folders.Add(new Folder(this, n));
            Explorer = new Explorer(root.Folders[1]);
            LoadInbox();
            LoadContacts();
        }
        /// <summary>vCards (.vcf) put in the out folder's "Contacts" subfolder are the Contacts folder's items.</summary>
        void LoadContacts()
        {
            var dir = Path.Combine(Application.OutDir, "Contacts");
            if (!Directory.Exists(dir)) return;
            var folder = GetDefaultFolder(OlDefaultFolders.olFolderContacts);
            foreach (var file in Directory.GetFiles(dir, "*.vcf").OrderBy(f => f))
            {
                var c = new ContactItem(this) { EntryID = Path.GetFileNameWithoutExtension(file) };
                foreach (var line in File.ReadAllLines(file))
                {
                    int colon = line.IndexOf(':'); if (colon < 0) continue;
                    var key = line.Substring(0, colon).ToUpperInvariant(); var value = line.Substring(colon + 1).Trim();
                    var parts = value.Split(';');
                    if (key == "N") { c.LastName = parts[0]; c.FirstName = parts.Length > 1 ? parts[1] : null; }
                    else if (key == "ORG") c.CompanyName = c.Companies = value;
                    else if (key == "TITLE") c.JobTitle = value;
                    else if (key.StartsWith("EMAIL")) c.Email1Address = value;
                    else if (key.StartsWith("TEL")) { if (key.Contains("CELL")) c.MobileTelephoneNumber = value; else c.BusinessTelephoneNumber = value; }
                    else if (key.StartsWith("ADR") && parts.Length >= 7) { c.BusinessAddressStreet = parts[2]; c.BusinessAddressCity = parts[3]; c.BusinessAddressState = parts[4]; c.BusinessAddressPostalCode = parts[5]; c.BusinessAddressCountry = parts[6]; }
                    else if (key == "X-USER1") c.User1 = value;
                }
                folder.Items.Put(c);
            }
        }
        /// <summary>Mail files (.eml) put in the out folder's "Inbox" subfolder arrive in the Inbox.</summary>
        void LoadInbox()
        {
            var dir = Path.Combine(Application.OutDir, "Inbox");
            if (!Directory.Exists(dir)) return;
            var inbox = GetDefaultFolder(OlDefaultFolders.olFolderInbox);
            foreach (var file in Directory.GetFiles(dir, "*.eml").OrderBy(f => f))
            {
                lock (arrived) if (!arrived.Add(file)) continue;
                var text = File.ReadAllText(file).Replace("\r\n", "\n");
                int split = text.IndexOf("\n\n");
                var head = split < 0 ? text : text.Substring(0, split);
                var m = new MailItem(this) { Body = split < 0 ? "" : text.Substring(split + 2), EntryID = Path.GetFileNameWithoutExtension(file) };
                foreach (var line in head.Split('\n'))
                {
                    int c = line.IndexOf(':'); if (c < 0) continue;
                    var name = line.Substring(0, c).Trim().ToLowerInvariant(); var value = Mime.Decode(line.Substring(c + 1).Trim());
                    if (name == "subject") m.Subject = value;
                    else if (name == "to") m.To = value;
                    else if (name == "cc") m.CC = value;
                    else if (name == "date" && DateTime.TryParse(value, out var d)) m.ReceivedTime = d;
                    else if (name == "from")
                    {
                        int lt = value.IndexOf('<');
                        m.SenderEmailAddress = lt >= 0 ? value.Substring(lt + 1).TrimEnd('>') : value;
                        m.SenderName = lt > 0 ? value.Substring(0, lt).Trim().Trim('"') : m.SenderEmailAddress;
                    }
                }
                LoadAttachments(m, head);
                // As Outlook does, a mail that is not HTML still has an HTML body: its text, preformatted.
                m.HTMLBody = m.Body.TrimStart().StartsWith("<") ? m.Body : "<html><body><pre>" + System.Net.WebUtility.HtmlEncode(m.Body) + "</pre></body></html>";
                // Arrived mail keeps UnRead false in this stub, whereas Outlook marks newly
                // received mail as unread.
                inbox.Items.Put(m);
            }
        }
        /// <summary>Parts of a multipart mail that name a file (filename=) are the mail's attachments; its first other part is its body.</summary>
        static void LoadAttachments(MailItem m, string head)
        {
            var b = Regex.Match(head, "boundary=\"?([^\"\\s;]+)", RegexOptions.IgnoreCase);
            if (!b.Success) return;
            string body = null;
            foreach (var part in m.Body.Split(new[] { "--" + b.Groups[1].Value }, StringSplitOptions.None).Skip(1))
            {
                int split = part.IndexOf("\n\n");
                if (split < 0) continue;
                var name = Regex.Match(part.Substring(0, split), "filename=\"?([^\"\\n;]+)", RegexOptions.IgnoreCase);
                var content = part.Substring(split + 2);
                if (!name.Success) { body = body ?? content.TrimEnd('\n'); continue; }
                var data = Regex.IsMatch(part.Substring(0, split), "base64", RegexOptions.IgnoreCase) ? Convert.FromBase64String(content.Trim()) : Encoding.UTF8.GetBytes(content.TrimEnd('\n'));
                m.Attachments.AddItem(new Attachment(Mime.Decode(name.Groups[1].Value.Trim()), data));
            }
            m.Body = body ?? "";
        }
        public Folders Folders => Stores;
        readonly HashSet<string> arrived = new HashSet<string>();
        /// <summary>Logging on brings the mail put in the Inbox folder since the last time, as Outlook's send/receive does.</summary>
        public void Logon(object Profile = null, object Password = null, object ShowDialog = null, object NewSession = null) => LoadInbox();
        public MAPIFolder GetDefaultFolder(OlDefaultFolders folder)
        {
            string name;
            switch (folder)
            {
                case OlDefaultFolders.olFolderSentMail: name = "Sent Items"; break;
                case OlDefaultFolders.olFolderDrafts: name = "Drafts"; break;
                case OlDefaultFolders.olFolderContacts: name = "Contacts"; break;
                case OlDefaultFolders.olFolderTasks: name = "Tasks"; break;
                case OlDefaultFolders.olFolderCalendar: name = "Calendar"; break;
                case OlDefaultFolders.olFolderDeletedItems: name = "Deleted Items"; break;
                case OlDefaultFolders.olFolderOutbox: name = "Outbox"; break;
                default: name = "Inbox"; break;
            }
            return root.Folders.Cast<MAPIFolder>().First(f => f.Name == name);
        }
        IEnumerable<MAPIFolder> AllFolders(Folders fs)
        {
            foreach (MAPIFolder f in fs) { yield return f; foreach (var s in AllFolders(f.Folders)) yield return s; }
        }
        /// <summary>
        /// An unknown ID gives null here, unlike Outlook, which raises an error.
        /// </summary>
        public MAPIFolder GetFolderFromID(string entryID, object storeID = null) => AllFolders(Stores).FirstOrDefault(f => f.EntryID == entryID);
        public object GetItemFromID(string entryID, object storeID = null)
        {
            foreach (var f in AllFolders(Stores)) foreach (var i in f.Items) if (((OutlookItem)i).EntryID == entryID) return i;
            throw new COMException("The item was not found: " + entryID);
        }
        public Recipient CreateRecipient(string name) => new Recipient(name);
    }

    /// <summary>A folder of the store (Folder and MAPIFolder are one here).</summary>
    public class MAPIFolder
    {
        internal readonly NameSpace ns;
        internal MAPIFolder(NameSpace ns, string name) { this.ns = ns; Name = name; Folders = new Folders(this); }
        public string Name { get; set; }
        /// <summary>Stable across runs: derived from the folder's path.</summary>
        public string EntryID
        {
            // Renaming a folder or its parent changes this ID here, whereas Outlook keeps a
            // folder's EntryID when it is renamed.
            get { using (var md5 = System.Security.Cryptography.MD5.Create()) return BitConverter.ToString(md5.ComputeHash(Encoding.UTF8.GetBytes(FolderPath))).Replace("-", ""); }
        }
        public Folders Folders { get; }
        public Items Items => items ?? (items = new Items(this));
        Items items;
        public MAPIFolder Parent { get; internal set; }
        public string FolderPath => Parent == null ? "\\\\" + Name : Parent.FolderPath + "\\" + Name;
    }
    public class Folder : MAPIFolder { internal Folder(NameSpace ns, string name) : base(ns, name) { } }

    /// <summary>A 1-based list, as the interop's collections are.</summary>
    public class OneBasedList<T> : IEnumerable
    {
        protected readonly List<T> list = new List<T>();
        public int Count => list.Count;
        /// <summary>
        /// An index outside 1..Count throws ArgumentOutOfRangeException here, where Outlook raises
        /// a COMException.
        /// </summary>
        public T this[object index] => list[Convert.ToInt32(index) - 1];
        public IEnumerator GetEnumerator() => list.GetEnumerator();
        internal void AddItem(T item) => list.Add(item);
    }
    public class Folders : OneBasedList<MAPIFolder>
    {
        internal readonly MAPIFolder Owner;
        internal Folders(MAPIFolder owner = null) { Owner = owner; }
        /// <summary>
        /// A name that no subfolder has gives null here, unlike Outlook, which raises an error.
        /// </summary>
        public new MAPIFolder this[object index] => index is string s ? list.FirstOrDefault(f => f.Name == s) : list[Convert.ToInt32(index) - 1];
        internal void Add(MAPIFolder f) { f.Parent = Owner; AddItem(f); }
    }
    public class Items : OneBasedList<object>
    {
        readonly MAPIFolder folder;
        internal Items(MAPIFolder folder) { this.folder = folder; }
        /// <summary>Creates a new item of the type (a mail unless told otherwise) in this folder.</summary>
        public object Add(object type = null)
        {
            OutlookItem item;
            switch (type is OlItemType t ? t : OlItemType.olMailItem)
            {
                case OlItemType.olTaskItem: item = new TaskItem(folder.ns); break;
                case OlItemType.olContactItem: item = new ContactItem(folder.ns); break;
                default: item = new MailItem(folder.ns); break;
            }
            // The new item is in the folder at once, counted and found by Find with an empty
            // EntryID; in Outlook an item from Items.Add joins the folder only when it is saved.
            Put(item);
            return item;
        }
        /// <summary>The first item matching a filter of the form [Property] = 'value' (conditions joined by AND); Nothing if none.</summary>
        public object Find(string filter)
        {
            // Only = and <> conditions joined by AND are read, compared as case-insensitive text,
            // and text the pattern does not match is skipped, so a filter with no condition it
            // recognises returns the first item; Outlook also supports OR, < and >, and raises an
            // error for a malformed filter.
            var conds = System.Text.RegularExpressions.Regex.Matches(filter ?? "", @"\[([^\]]+)\]\s*(=|<>)\s*(?:'((?:[^']|'')*)'|""([^""]*)""|([^\s]+))")
                .Cast<System.Text.RegularExpressions.Match>().ToList();
            return list.FirstOrDefault(item => conds.All(c =>
            {
                var prop = item.GetType().GetProperty(c.Groups[1].Value);
                var actual = Convert.ToString(prop?.GetValue(item, null));
                var wanted = c.Groups[3].Success ? c.Groups[3].Value.Replace("''", "'") : c.Groups[4].Success ? c.Groups[4].Value : c.Groups[5].Value;
                var eq = string.Equals(actual, wanted, StringComparison.OrdinalIgnoreCase);
                return c.Groups[2].Value == "=" ? eq : !eq;
            }));
        }
        internal void Put(OutlookItem item) { item.Parent?.Items.list.Remove(item); item.Parent = folder; AddItem(item); }
        internal void RemoveItem(OutlookItem item) { list.Remove(item); if (item.Parent == folder) item.Parent = null; }
    }
    public class Selection : OneBasedList<object> { public void Add(object item) => AddItem(item); }

    public class Explorer
    {
        internal Explorer(MAPIFolder current) { CurrentFolder = current; }
        public NameSpace Session => CurrentFolder.ns;
        public MAPIFolder CurrentFolder { get; set; }
        /// <summary>The items the user has selected; nothing unless code puts items here.</summary>
        public Selection Selection { get; } = new Selection();
    }

    /// <summary>What every stored item has.</summary>
    public abstract class OutlookItem
    {
        internal readonly NameSpace ns;
        internal OutlookItem(NameSpace ns) { this.ns = ns; }
        public string EntryID { get; internal set; } = "";
        /// <summary>The folder holding the item; none until it is saved.</summary>
        public MAPIFolder Parent { get; internal set; }
        public string Subject { get; set; }
        public string Body { get; set; }
        public bool UnRead { get; set; }
        public DateTime CreationTime { get; } = DateTime.Now;
        protected abstract string DefaultFolder { get; }
        public void Save()
        {
            if (EntryID == "") EntryID = Guid.NewGuid().ToString("N").ToUpperInvariant();
            if (Parent == null) ns.Folders[1].Folders[DefaultFolder].Items.Put(this);
        }
        /// <summary>
        /// The item is only taken out of its folder here, unlike Outlook, which moves a deleted
        /// item to Deleted Items.
        /// </summary>
        public void Delete() => Parent?.Items.RemoveItem(this);
        /// <summary>Moves the item into another folder and returns it.</summary>
        public object Move(MAPIFolder destination) { if (EntryID == "") EntryID = Guid.NewGuid().ToString("N").ToUpperInvariant(); destination.Items.Put(this); return this; }
        /// <summary>
        /// The type is ignored: MIME text is always written, unlike Outlook, which writes the
        /// format the OlSaveAsType names.
        /// </summary>
        public void SaveAs(string path, object type = null) => File.WriteAllText(path, ToMime(), new UTF8Encoding(false));
        internal virtual string ToMime()
        {
            var sb = new StringBuilder();
            sb.Append("Subject: ").Append(Mime.Encode(Subject)).Append("\r\nDate: ").Append(CreationTime.ToString("r")).Append("\r\n");
            sb.Append("Content-Type: text/plain; charset=utf-8\r\n\r\n").Append(Body);
            return sb.ToString();
        }
    }

    public class MailItem : OutlookItem
    {
        internal MailItem(NameSpace ns) : base(ns) { Recipients = new Recipients(); Attachments = new Attachments(); }
        protected override string DefaultFolder => "Drafts";
        public string HTMLBody { get; set; }
        public string To { get => string.Join("; ", Recipients.Cast<Recipient>().Where(r => r.Type == 1).Select(r => r.Address)); set => Recipients.SetList(value, 1); }
        public string CC { get => string.Join("; ", Recipients.Cast<Recipient>().Where(r => r.Type == 2).Select(r => r.Address)); set => Recipients.SetList(value, 2); }
        public Recipients Recipients { get; }
        public Attachments Attachments { get; }
        public string SenderName { get; set; } = Environment.UserName;
        public string SenderEmailAddress { get; set; } = Environment.UserName + "@localhost";
        public string SenderEmailType { get; set; } = "SMTP";
        public AddressEntry Sender => new AddressEntry(SenderName, SenderEmailAddress);
        public DateTime ReceivedTime { get; set; } = DateTime.Now;
        DateTime SentOn;
        /// <summary>Shows the mail: here it is kept among the drafts, ready to be sent, and written as the
        /// user would see it, an .eml file in the out folder.</summary>
        public void Display(object Modal = null) { Save(); Write(); }
        /// <summary>Sends the mail: writes it as an .eml file to the out folder and files it under Sent Items.</summary>
        public void Send()
        {
            // No recipient check is made, so a mail with no recipients is still written and filed,
            // where Outlook raises an error.
            SentOn = DateTime.Now;
            Save();
            Write();
            ns.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Items.Put(this);
        }
        void Write() => File.WriteAllText(Path.Combine(Application.OutDir, EntryID + ".eml"), ToMime(), new UTF8Encoding(false));
        internal override string ToMime()
        {
            var sb = new StringBuilder();
            var boundary = "----=_AlroNix_" + Guid.NewGuid().ToString("N");
            sb.Append("From: ").Append(Mime.Encode(SenderName)).Append(" <").Append(SenderEmailAddress).Append(">\r\n");
            if (To != "") sb.Append("To: ").Append(To).Append("\r\n");
            if (CC != "") sb.Append("Cc: ").Append(CC).Append("\r\n");
            sb.Append("Subject: ").Append(Mime.Encode(Subject)).Append("\r\nDate: ").Append((SentOn == default ? CreationTime : SentOn).ToString("r")).Append("\r\n");
            sb.Append("MIME-Version: 1.0\r\nContent-Type: multipart/mixed; boundary=\"").Append(boundary).Append("\"\r\n\r\n");
            sb.Append("--").Append(boundary).Append("\r\n");
            if (!string.IsNullOrEmpty(HTMLBody)) sb.Append("Content-Type: text/html; charset=utf-8\r\n\r\n").Append(HTMLBody).Append("\r\n");
            else sb.Append("Content-Type: text/plain; charset=utf-8\r\n\r\n").Append(Body).Append("\r\n");
            foreach (Attachment a in Attachments)
            {
                sb.Append("--").Append(boundary).Append("\r\nContent-Type: application/octet-stream; name=\"").Append(a.FileName)
                  .Append("\"\r\nContent-Transfer-Encoding: base64\r\nContent-Disposition: attachment; filename=\"").Append(a.FileName).Append("\"\r\n\r\n")
                  .Append(Convert.ToBase64String(a.Data, Base64FormattingOptions.InsertLineBreaks)).Append("\r\n");
            }
            sb.Append("--").Append(boundary).Append("--\r\n");
            return sb.ToString();
        }
    }

    /// <summary>Header words: UTF-8 text outside ASCII is written as an RFC 2047 encoded word.</summary>
    internal static class Mime
    {
        public static string Encode(string s) => string.IsNullOrEmpty(s) || s.All(ch => ch < 128) ? s : "=?utf-8?B?" + Convert.ToBase64String(Encoding.UTF8.GetBytes(s)) + "?=";
        public static string Decode(string s) => System.Text.RegularExpressions.Regex.Replace(s, @"=\?([^?]+)\?([BbQq])\?([^?]*)\?=", m =>
        {
            var enc = Encoding.GetEncoding(m.Groups[1].Value);
            if (m.Groups[2].Value.ToUpperInvariant() == "B") return enc.GetString(Convert.FromBase64String(m.Groups[3].Value));
            var q = System.Text.RegularExpressions.Regex.Replace(m.Groups[3].Value.Replace('_', ' '), "=([0-9A-Fa-f]{2})", h => ((char)Convert.ToInt32(h.Groups[1].Value, 16)).ToString());
            return enc.GetString(q.Select(ch => (byte)ch).ToArray());
        });
    }

    public class MeetingItem : MailItem { internal MeetingItem(NameSpace ns) : base(ns) { } }

    public class TaskItem : OutlookItem
    {
        internal TaskItem(NameSpace ns) : base(ns) { }
        protected override string DefaultFolder => "Tasks";
        public bool ReminderSet { get; set; }
        public DateTime DueDate { get; set; }
        public DateTime ReminderTime { get; set; }
    }

    public class ContactItem : OutlookItem
    {
        internal ContactItem(NameSpace ns) : base(ns) { }
        protected override string DefaultFolder => "Contacts";
        public string FirstName { get; set; }
        public string LastName { get; set; }
        /// <summary>
        /// Setting FullName only stores it here; Outlook also splits the name it is given into
        /// FirstName and LastName.
        /// </summary>
        public string FullName { get => fullName ?? string.Join(" ", new[] { FirstName, LastName }.Where(x => !string.IsNullOrEmpty(x))); set => fullName = value; }
        string fullName;
        public string Email1Address { get; set; }
        public DateTime Birthday { get; set; } = new DateTime(4501, 1, 1);
        public string JobTitle { get; set; }
        public string CompanyName { get; set; }
        public string Companies { get; set; }
        public string BusinessTelephoneNumber { get; set; }
        public string BusinessFaxNumber { get; set; }
        public string HomeFaxNumber { get; set; }
        public string MobileTelephoneNumber { get; set; }
        public string BusinessAddress { get; set; }
        public string BusinessAddressStreet { get; set; }
        public string BusinessAddressCity { get; set; }
        public string BusinessAddressState { get; set; }
        public string BusinessAddressPostalCode { get; set; }
        public string BusinessAddressCountry { get; set; }
        public string User1 { get; set; }
        /// <summary>The contact's picture, as the bytes of the file added.</summary>
        internal byte[] Picture { get; private set; }
        public void AddPicture(string path) => Picture = File.ReadAllBytes(path);
        internal override string ToMime()
        {
            // a vCard
            var sb = new StringBuilder("BEGIN:VCARD\r\nVERSION:3.0\r\n");
            sb.Append("N:").Append(LastName).Append(';').Append(FirstName).Append("\r\nFN:").Append(FullName).Append("\r\n");
            if (!string.IsNullOrEmpty(CompanyName)) sb.Append("ORG:").Append(CompanyName).Append("\r\n");
            if (!string.IsNullOrEmpty(JobTitle)) sb.Append("TITLE:").Append(JobTitle).Append("\r\n");
            if (!string.IsNullOrEmpty(Email1Address)) sb.Append("EMAIL:").Append(Email1Address).Append("\r\n");
            if (!string.IsNullOrEmpty(BusinessTelephoneNumber)) sb.Append("TEL;TYPE=WORK:").Append(BusinessTelephoneNumber).Append("\r\n");
            if (!string.IsNullOrEmpty(MobileTelephoneNumber)) sb.Append("TEL;TYPE=CELL:").Append(MobileTelephoneNumber).Append("\r\n");
            sb.Append("ADR;TYPE=WORK:;;").Append(BusinessAddressStreet).Append(';').Append(BusinessAddressCity).Append(';').Append(BusinessAddressState).Append(';').Append(BusinessAddressPostalCode).Append(';').Append(BusinessAddressCountry).Append("\r\n");
            return sb.Append("END:VCARD\r\n").ToString();
        }
    }

    public class Recipient
    {
        internal Recipient(string address, int type = 1) { Address = address?.Trim(); Name = Address; Type = type; }
        public string Name { get; set; }
        public string Address { get; }
        /// <summary>1 To, 2 CC, 3 BCC.</summary>
        public int Type { get; set; }
        public bool Resolved { get; private set; }
        /// <summary>An address resolves when it looks like one (name@domain).</summary>
        public bool Resolve() => Resolved = !string.IsNullOrEmpty(Address) && Address.IndexOf('@') > 0 && Address.IndexOf('@') < Address.Length - 1;
        public AddressEntry AddressEntry => new AddressEntry(Name, Address);
    }
    public class Recipients : OneBasedList<Recipient>
    {
        public Recipient Add(string name) { var r = new Recipient(name); AddItem(r); return r; }
        internal void SetList(string value, int type)
        {
            list.RemoveAll(r => r.Type == type);
            foreach (var a in (value ?? "").Split(';', ',').Select(s => s.Trim()).Where(s => s != "")) list.Add(new Recipient(a, type));
        }
    }

    public class AddressEntry
    {
        internal AddressEntry(string name, string address) { Name = name; Address = address; }
        public string Name { get; }
        public string Address { get; }
        public ExchangeUser GetExchangeUser() => new ExchangeUser(Address);
    }
    public class ExchangeUser { internal ExchangeUser(string a) { PrimarySmtpAddress = a; } public string PrimarySmtpAddress { get; } }

    public class Attachment
    {
        internal Attachment(string path) { FileName = Path.GetFileName(path); Data = File.ReadAllBytes(path); }
        internal Attachment(string fileName, byte[] data) { FileName = fileName; Data = data; }
        public string FileName { get; }
        internal byte[] Data { get; }
        public void SaveAsFile(string path) => File.WriteAllBytes(path, Data);
    }
    public class Attachments : OneBasedList<Attachment>
    {
        /// <summary>
        /// The source is always read as a file path, and type, position and displayName are
        /// ignored; Outlook also accepts an item as the source and shows displayName as the
        /// attachment's name.
        /// </summary>
        public Attachment Add(object source, object type = null, object position = null, object displayName = null) { var a = new Attachment(Convert.ToString(source)); AddItem(a); return a; }
    }
}
