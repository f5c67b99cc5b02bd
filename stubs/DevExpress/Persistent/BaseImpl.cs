// Stand-in for the vendor's business class library (DevExpress.Persistent.BaseImpl): the stored
// users, roles and people of the security system and the library classes the modules export.
using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using DevExpress.Xpo;

namespace DevExpress.Persistent.Base.Security
{
    public interface IAuthenticationStandardUser
    {
        string UserName { get; }
        bool ChangePasswordOnFirstLogon { get; set; }
        bool ComparePassword(string password);
        void SetPassword(string password);
    }
}

namespace DevExpress.Persistent.BaseImpl
{
    /// <summary>A person or an organization: addresses and phone numbers.</summary>
    public class Party : BaseObject
    {
        private Address address1, address2; private System.Drawing.Image photo;
        public Party(Session session) : base(session) { }
        [Aggregated]
        public Address Address1 { get { return address1; } set { SetPropertyValue("Address1", ref address1, value); } }
        [Aggregated]
        public Address Address2 { get { return address2; } set { SetPropertyValue("Address2", ref address2, value); } }
        [ValueConverter(typeof(DevExpress.Xpo.Metadata.ImageValueConverter))]
        public System.Drawing.Image Photo { get { return photo; } set { SetPropertyValue("Photo", ref photo, value); } }
        [Association("Party-PhoneNumbers"), Aggregated]
        public XPCollection<PhoneNumber> PhoneNumbers { get { return GetCollection<PhoneNumber>("PhoneNumbers"); } }
        [NonPersistent]
        public virtual string DisplayName { get { return ToString(); } }
    }

    [System.ComponentModel.DefaultProperty("FullName")]
    public class Person : Party
    {
        private static string fullNameFormat = "{FirstName} {MiddleName} {LastName}";
        private string firstName, lastName, middleName, email; private DateTime birthday;

        public Person(Session session) : base(session) { }

        /// <summary>Sets how FullName is put together from the name parts.</summary>
        public static void SetFullNameFormat(string format, string persistentAlias) { fullNameFormat = format; }

        public string FirstName { get { return firstName; } set { SetPropertyValue("FirstName", ref firstName, value); } }
        public string LastName { get { return lastName; } set { SetPropertyValue("LastName", ref lastName, value); } }
        public string MiddleName { get { return middleName; } set { SetPropertyValue("MiddleName", ref middleName, value); } }
        public DateTime Birthday { get { return birthday; } set { SetPropertyValue("Birthday", ref birthday, value); } }
        public string Email { get { return email; } set { SetPropertyValue("Email", ref email, value); } }

        [NonPersistent]
        public string FullName
        {
            get
            {
                // Only the three name placeholders are filled here, and runs of white space are
                // squeezed into one. Any other {Member} in a format set by SetFullNameFormat stays
                // as literal text. The library's Person builds FullName with its object formatter,
                // which fills any member named in braces. For example, with the default format and
                // no MiddleName, "Ann  Lee" becomes "Ann Lee".
                string s = fullNameFormat.Replace("{FirstName}", FirstName ?? "").Replace("{LastName}", LastName ?? "").Replace("{MiddleName}", MiddleName ?? "");
                return System.Text.RegularExpressions.Regex.Replace(s, "\\s+", " ").Trim();
            }
        }
        public override string DisplayName { get { return FullName; } }
        public override string ToString() { return FullName; }
    }

    /// <summary>An organization (company): name and contact data.</summary>
    public class Organization : Party
    {
        private string name, fullName, email, webSite, description;
        public Organization(Session session) : base(session) { }
        public string Name { get { return name; } set { SetPropertyValue("Name", ref name, value); } }
        public string FullName { get { return fullName; } set { SetPropertyValue("FullName", ref fullName, value); } }
        public string Email { get { return email; } set { SetPropertyValue("Email", ref email, value); } }
        public string WebSite { get { return webSite; } set { SetPropertyValue("WebSite", ref webSite, value); } }
        [Size(SizeAttribute.Unlimited)]
        public string Description { get { return description; } set { SetPropertyValue("Description", ref description, value); } }
        public override string DisplayName { get { return Name; } }
        public override string ToString() { return Name; }
    }

    /// <summary>A user of the security system; the password is kept as a salted hash.</summary>
    public class User : Person, DevExpress.Persistent.Base.Security.IAuthenticationStandardUser, DevExpress.Persistent.Base.Security.IUserWithRoles
    {
        private string userName, storedPassword;
        private bool isActive = true, changePasswordOnFirstLogon;

        public User(Session session) : base(session) { }

        public string UserName { get { return userName; } set { SetPropertyValue("UserName", ref userName, value); } }
        public bool IsActive { get { return isActive; } set { SetPropertyValue("IsActive", ref isActive, value); } }
        public bool ChangePasswordOnFirstLogon { get { return changePasswordOnFirstLogon; } set { SetPropertyValue("ChangePasswordOnFirstLogon", ref changePasswordOnFirstLogon, value); } }
        [System.ComponentModel.Browsable(false)]
        public string StoredPassword { get { return storedPassword; } set { SetPropertyValue("StoredPassword", ref storedPassword, value); } }
        [Association("User-Role")]
        public XPCollection<Role> Roles { get { return GetCollection<Role>("Roles"); } }
        System.Collections.IList DevExpress.Persistent.Base.Security.IUserWithRoles.Roles { get { return Roles; } }

        public void SetPassword(string password) { StoredPassword = Hash(password ?? "", Guid.NewGuid().ToString("N").Substring(0, 8)); }

        public bool ComparePassword(string password)
        {
            if (string.IsNullOrEmpty(StoredPassword)) return string.IsNullOrEmpty(password);
            string salt = StoredPassword.Split('$')[0];
            return Hash(password ?? "", salt) == StoredPassword;
        }

        private static string Hash(string password, string salt)
        {
            using (var sha = SHA256.Create())
                return salt + "$" + Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(salt + password)));
        }
    }

    /// <summary>A role: its users and its stored permissions.</summary>
    public class Role : BaseObject
    {
        private string name;
        public Role(Session session) : base(session) { }
        public string Name { get { return name; } set { SetPropertyValue("Name", ref name, value); } }
        [Association("User-Role")]
        public XPCollection<User> Users { get { return GetCollection<User>("Users"); } }
        [Association("Role-PersistentPermissions"), Aggregated]
        public XPCollection<PersistentPermission> PersistentPermissions { get { return GetCollection<PersistentPermission>("PersistentPermissions"); } }
        /// <summary>The permissions of the role's stored permission rows.</summary>
        public System.Collections.Generic.IList<System.Security.IPermission> Permissions
        {
            get
            {
                var list = new System.Collections.Generic.List<System.Security.IPermission>();
                foreach (PersistentPermission p in PersistentPermissions) if (p.Permission != null) list.Add(p.Permission);
                return list;
            }
        }
        public PersistentPermission AddPermission(System.Security.IPermission permission)
        {
            var p = new PersistentPermission(Session) { Permission = permission };
            PersistentPermissions.Add(p);
            return p;
        }
        public override string ToString() { return Name; }
    }

    /// <summary>A permission of a role, stored as its XML (System.Security.SecurityElement text).</summary>
    public class PersistentPermission : BaseObject
    {
        private Role role; private string serializedPermission; private System.Security.IPermission permission;
        public PersistentPermission(Session session) : base(session) { }
        [Association("Role-PersistentPermissions")]
        public Role Role { get { return role; } set { SetPropertyValue("Role", ref role, value); } }
        [Size(SizeAttribute.Unlimited)]
        public string SerializedPermission { get { return serializedPermission; } set { SetPropertyValue("SerializedPermission", ref serializedPermission, value); } }
        [NonPersistent]
        public System.Security.IPermission Permission
        {
            get
            {
                if (permission == null && !string.IsNullOrEmpty(serializedPermission))
                {
                    var e = System.Security.SecurityElement.FromString(serializedPermission);
                    var t = e == null ? null : FindType(e.Attribute("class"));
                    if (t != null)
                    {
                        // code access permissions are made with a PermissionState, others with no arguments
                        var stateCtor = t.GetConstructor(new[] { typeof(System.Security.Permissions.PermissionState) });
                        object o = stateCtor != null ? stateCtor.Invoke(new object[] { System.Security.Permissions.PermissionState.None }) : Activator.CreateInstance(t, true);
                        if (o is System.Security.ISecurityEncodable enc) { enc.FromXml(e); permission = o as System.Security.IPermission; }
                    }
                }
                return permission;
            }
            set { permission = value; SerializedPermission = value?.ToXml().ToString(); }
        }

        private static Type FindType(string name)
        {
            if (string.IsNullOrEmpty(name)) return null;
            var t = Type.GetType(name, false);
            if (t != null) return t;
            string plain = name.Split(',')[0].Trim();
            foreach (var a in AppDomain.CurrentDomain.GetAssemblies()) { t = a.GetType(plain, false); if (t != null) return t; }
            return null;
        }
    }

    /// <summary>A postal address.</summary>
    [System.ComponentModel.DefaultProperty("FullAddress")]
    public class Address : BaseObject
    {
        private string street, city, stateProvince, zipPostal; private Country country;
        public Address(Session session) : base(session) { }
        public string Street { get { return street; } set { SetPropertyValue("Street", ref street, value); } }
        public string City { get { return city; } set { SetPropertyValue("City", ref city, value); } }
        public string StateProvince { get { return stateProvince; } set { SetPropertyValue("StateProvince", ref stateProvince, value); } }
        public string ZipPostal { get { return zipPostal; } set { SetPropertyValue("ZipPostal", ref zipPostal, value); } }
        public Country Country { get { return country; } set { SetPropertyValue("Country", ref country, value); } }
        // the parts of a Hungarian address the NAV invoice export reads by name (GetMemberValue("NameOfStreet")...)
        private string nameOfStreet, district, typeOfStreet, numberOfStreet, building, stairCase, floor, numberOfDoor;
        public string NameOfStreet { get { return nameOfStreet; } set { SetPropertyValue("NameOfStreet", ref nameOfStreet, value); } }
        public string District { get { return district; } set { SetPropertyValue("District", ref district, value); } }
        public string TypeOfStreet { get { return typeOfStreet; } set { SetPropertyValue("TypeOfStreet", ref typeOfStreet, value); } }
        public string NumberOfStreet { get { return numberOfStreet; } set { SetPropertyValue("NumberOfStreet", ref numberOfStreet, value); } }
        public string Building { get { return building; } set { SetPropertyValue("Building", ref building, value); } }
        public string StairCase { get { return stairCase; } set { SetPropertyValue("StairCase", ref stairCase, value); } }
        public string Floor { get { return floor; } set { SetPropertyValue("Floor", ref floor, value); } }
        public string NumberOfDoor { get { return numberOfDoor; } set { SetPropertyValue("NumberOfDoor", ref numberOfDoor, value); } }
        [NonPersistent]
        public string FullAddress
        {
            get
            {
                var parts = new[] { Street, City, StateProvince, ZipPostal, Country?.Name };
                return string.Join(", ", System.Linq.Enumerable.Where(parts, x => !string.IsNullOrWhiteSpace(x)));
            }
        }
        public override string ToString() { return FullAddress; }
    }

    public class Country : BaseObject
    {
        private string name, phoneCode;
        public Country(Session session) : base(session) { }
        public string Name { get { return name; } set { SetPropertyValue("Name", ref name, value); } }
        public string PhoneCode { get { return phoneCode; } set { SetPropertyValue("PhoneCode", ref phoneCode, value); } }
        public override string ToString() { return Name; }
    }

    public class PhoneNumber : BaseObject
    {
        private string number, phoneType; private Party party;
        public PhoneNumber(Session session) : base(session) { }
        public string Number { get { return number; } set { SetPropertyValue("Number", ref number, value); } }
        public string PhoneType { get { return phoneType; } set { SetPropertyValue("PhoneType", ref phoneType, value); } }
        [Association("Party-PhoneNumbers")]
        public Party Party { get { return party; } set { SetPropertyValue("Party", ref party, value); } }
        public override string ToString() { return Number; }
    }

    /// <summary>A stored file: name and bytes.</summary>
    public class FileData : BaseObject
    {
        private string fileName = ""; private byte[] content; private int size;
        public FileData(Session session) : base(session) { }
        [Size(260)]
        public string FileName { get { return fileName; } set { SetPropertyValue("FileName", ref fileName, value); } }
        [Size(SizeAttribute.Unlimited)]
        public byte[] Content
        {
            get { return content; }
            set { SetPropertyValue("Content", ref content, value); Size = value == null ? 0 : value.Length; }
        }
        public int Size { get { return size; } set { SetPropertyValue("Size", ref size, value); } }
        /// <summary>Reads the whole stream as the file's content.</summary>
        public virtual void LoadFromStream(string fileName, System.IO.Stream stream)
        {
            using (var ms = new System.IO.MemoryStream()) { stream.CopyTo(ms); Content = ms.ToArray(); }
            FileName = fileName;
        }
        public virtual void SaveToStream(System.IO.Stream stream)
        {
            if (content != null) stream.Write(content, 0, content.Length);
            stream.Flush();
        }
        public void Clear() { Content = null; FileName = ""; }
        [NonPersistent]
        public bool IsEmpty { get { return string.IsNullOrEmpty(FileName); } }
        public override string ToString() { return FileName; }
    }

    /// <summary>Base of the project's attachment classes: one aggregated FileData.</summary>
    [DevExpress.Persistent.Base.FileAttachment("File")]
    public class FileAttachmentBase : BaseObject
    {
        private FileData file;
        public FileAttachmentBase(Session session) : base(session) { }
        [Aggregated]
        public FileData File { get { return file; } set { SetPropertyValue("File", ref file, value); } }
    }

    /// <summary>A scheduler appointment: subject, time span, place, label and status.</summary>
    public class Event : BaseObject, Base.General.IEvent
    {
        private string subject, description, location, recurrenceInfoXml; private DateTime startOn, endOn; private bool allDay;
        private int label, status, type;
        public Event(Session session) : base(session) { }
        [Size(250)]
        public string Subject { get { return subject; } set { SetPropertyValue("Subject", ref subject, value); } }
        [Size(SizeAttribute.Unlimited)]
        public string Description { get { return description; } set { SetPropertyValue("Description", ref description, value); } }
        [Base.ModelDefault("EditMask", "G")]
        public DateTime StartOn { get { return startOn; } set { SetPropertyValue("StartOn", ref startOn, value); } }
        [Base.ModelDefault("EditMask", "G")]
        public DateTime EndOn { get { return endOn; } set { SetPropertyValue("EndOn", ref endOn, value); } }
        public bool AllDay { get { return allDay; } set { SetPropertyValue("AllDay", ref allDay, value); } }
        public string Location { get { return location; } set { SetPropertyValue("Location", ref location, value); } }
        public int Label { get { return label; } set { SetPropertyValue("Label", ref label, value); } }
        public int Status { get { return status; } set { SetPropertyValue("Status", ref status, value); } }
        public int Type { get { return type; } set { SetPropertyValue("Type", ref type, value); } }
        [Size(SizeAttribute.Unlimited)]
        public string RecurrenceInfoXml { get { return recurrenceInfoXml; } set { SetPropertyValue("RecurrenceInfoXml", ref recurrenceInfoXml, value); } }
        public override string ToString() { return Subject; }
    }

    /// <summary>A task: subject, dates, status and the party it is assigned to.</summary>
    public class Task : BaseObject
    {
        private string subject, description; private DateTime dueDate, startDate, dateCompleted;
        private Base.General.TaskStatus status; private int percentCompleted; private Party assignedTo;
        public Task(Session session) : base(session) { }
        public string Subject { get { return subject; } set { SetPropertyValue("Subject", ref subject, value); } }
        [Size(SizeAttribute.Unlimited)]
        public string Description { get { return description; } set { SetPropertyValue("Description", ref description, value); } }
        public DateTime DueDate { get { return dueDate; } set { SetPropertyValue("DueDate", ref dueDate, value); } }
        public DateTime StartDate { get { return startDate; } set { SetPropertyValue("StartDate", ref startDate, value); } }
        public DateTime DateCompleted { get { return dateCompleted; } set { SetPropertyValue("DateCompleted", ref dateCompleted, value); } }
        public Party AssignedTo { get { return assignedTo; } set { SetPropertyValue("AssignedTo", ref assignedTo, value); } }
        public Base.General.TaskStatus Status
        {
            get { return status; }
            set
            {
                if (!SetPropertyValue("Status", ref status, value) || IsLoading) return;
                if (value == Base.General.TaskStatus.NotStarted) PercentCompleted = 0;
                if (value == Base.General.TaskStatus.Completed) { PercentCompleted = 100; DateCompleted = DateTime.Now; }
                else DateCompleted = DateTime.MinValue;
            }
        }
        public int PercentCompleted { get { return percentCompleted; } set { SetPropertyValue("PercentCompleted", ref percentCompleted, value); } }
        /// <summary>Sets the task completed.</summary>
        [Base.Action(Caption = "Mark Completed")]
        public void MarkCompleted() { Status = Base.General.TaskStatus.Completed; }
        public override string ToString() { return Subject; }
    }

    /// <summary>A tree category: name, parent and children.</summary>
    public class HCategory : BaseObject, Base.General.ITreeNode
    {
        private string name; private HCategory parent;
        public HCategory(Session session) : base(session) { }
        public string Name { get { return name; } set { SetPropertyValue("Name", ref name, value); } }
        [Association("HCategoryParent-HCategoryChild")]
        public HCategory Parent { get { return parent; } set { SetPropertyValue("Parent", ref parent, value); } }
        [Association("HCategoryParent-HCategoryChild"), Aggregated]
        public XPCollection<HCategory> Children { get { return GetCollection<HCategory>("Children"); } }
        [NonPersistent]
        public string FullName { get { return parent == null ? Name : parent.FullName + " / " + Name; } }
        Base.General.ITreeNode Base.General.ITreeNode.Parent { get { return Parent; } }
        System.ComponentModel.IBindingList Base.General.ITreeNode.Children { get { return Children; } }
        public override string ToString() { return Name; }
    }
}

namespace DevExpress.Persistent.BaseImpl
{
    public class Analysis : BaseObject
    {
        private string name, criteria, dataTypeName;
        public Analysis(Session session) : base(session) { }
        public string Name { get { return name; } set { SetPropertyValue("Name", ref name, value); } }
        public string Criteria { get { return criteria; } set { SetPropertyValue("Criteria", ref criteria, value); } }
        public string DataTypeName { get { return dataTypeName; } set { SetPropertyValue("DataTypeName", ref dataTypeName, value); } }
    }

    /// <summary>
    /// A stored report layout; an XPObject (integer Oid), as DeliveryNoteInVC reads it. Listed in the
    /// navigation group Reports; the callers find it by Name, DataTypeName names the class it lists.
    /// </summary>
    [Base.NavigationItem("Reports"), System.ComponentModel.DefaultProperty("Name")]
    public class ReportData : DevExpress.Xpo.XPObject, Base.General.IReportData
    {
        private string name, dataTypeName; private byte[] content;
        public ReportData(Session session) : base(session) { }
        public string Name { get { return name; } set { SetPropertyValue("Name", ref name, value); } }
        [NonPersistent, Base.VisibleInListView(false), Base.VisibleInDetailView(false), Base.VisibleInLookupListView(false)]
        public string ReportName { get { return Name; } }
        public string DataTypeName { get { return dataTypeName; } set { SetPropertyValue("DataTypeName", ref dataTypeName, value); } }
        [Size(SizeAttribute.Unlimited), Base.VisibleInListView(false), Base.VisibleInDetailView(false), Base.VisibleInLookupListView(false)]
        public byte[] Content { get { return content; } set { SetPropertyValue("Content", ref content, value); } }
        /// <summary>
        /// The report object (DevExpress.ExpressApp.Reports.XafReport of the framework stand-in) with
        /// its stored layout loaded, its data type and the object space set.
        /// </summary>
        public object LoadReport(DevExpress.ExpressApp.IObjectSpace objectSpace)
        {
            Type t = typeof(ReportData).Assembly.GetType("DevExpress.ExpressApp.Reports.XafReport", true);
            object report = Activator.CreateInstance(t);
            if (content != null && content.Length > 0)
                t.GetMethod("LoadLayout", new[] { typeof(System.IO.Stream) })?.Invoke(report, new object[] { new System.IO.MemoryStream(content) });
            t.GetProperty("ObjectSpace")?.SetValue(report, objectSpace, null);
            t.GetProperty("ReportName")?.SetValue(report, ReportName, null);
            t.GetProperty("DataType")?.SetValue(report, DataType, null);
            return report;
        }
        /// <summary>The class the report lists: DataTypeName is its full or its short name.</summary>
        [NonPersistent, Base.VisibleInListView(false), Base.VisibleInDetailView(false), Base.VisibleInLookupListView(false)]
        public Type DataType
        {
            get
            {
                if (string.IsNullOrEmpty(DataTypeName)) return null;
                foreach (var a in AppDomain.CurrentDomain.GetAssemblies())
                {
                    var t = a.GetType(DataTypeName, false) ?? DevExpress.ExpressApp.ModuleBase.SafeTypes(a).FirstOrDefault(x => x.Name == DataTypeName && typeof(PersistentBase).IsAssignableFrom(x));
                    if (t != null) return t;
                }
                return null;
            }
        }
    }

    /// <summary>A stored change of an object: who, when, what; AuditedObjectType/AuditedObjectKey name the object.</summary>
    public class AuditDataItemPersistent : BaseObject
    {
        private DateTime modifiedOn; private string userName, operationType, description, propertyName, oldValue, newValue, auditedObjectType, auditedObjectKey;
        public AuditDataItemPersistent(Session session) : base(session) { }
        public DateTime ModifiedOn { get { return modifiedOn; } set { SetPropertyValue("ModifiedOn", ref modifiedOn, value); } }
        public string UserName { get { return userName; } set { SetPropertyValue("UserName", ref userName, value); } }
        public string OperationType { get { return operationType; } set { SetPropertyValue("OperationType", ref operationType, value); } }
        [Size(SizeAttribute.Unlimited)]
        public string Description { get { return description; } set { SetPropertyValue("Description", ref description, value); } }
        public string PropertyName { get { return propertyName; } set { SetPropertyValue("PropertyName", ref propertyName, value); } }
        [Size(SizeAttribute.Unlimited)]
        public string OldValue { get { return oldValue; } set { SetPropertyValue("OldValue", ref oldValue, value); } }
        [Size(SizeAttribute.Unlimited)]
        public string NewValue { get { return newValue; } set { SetPropertyValue("NewValue", ref newValue, value); } }
        public string AuditedObjectType { get { return auditedObjectType; } set { SetPropertyValue("AuditedObjectType", ref auditedObjectType, value); } }
        public string AuditedObjectKey { get { return auditedObjectKey; } set { SetPropertyValue("AuditedObjectKey", ref auditedObjectKey, value); } }
    }

    /// <summary>Finds the stored changes of an object.</summary>
    public static class AuditedObjectWeakReference
    {
        /// <summary>
        /// This stub finds the changes by matching the object's type full name and its key,
        /// converted to text, against two string columns. In the library,
        /// AuditedObjectWeakReference is a stored class of its own that the change items reference.
        /// </summary>
        public static XPCollection<AuditDataItemPersistent> GetAuditTrail(Session session, object obj)
        {
            if (obj == null) return null;
            string key = Convert.ToString(session.GetKeyValue(obj));
            return new XPCollection<AuditDataItemPersistent>(session, DevExpress.Data.Filtering.CriteriaOperator.Parse("AuditedObjectType = ? And AuditedObjectKey = ?", obj.GetType().FullName, key));
        }
    }

    /// <summary>The stored report of the newer reports module (same data as ReportData).</summary>
    public class ReportDataV2 : ReportData { public ReportDataV2(Session session) : base(session) { } }

    public class BasicUser : User { public BasicUser(Session session) : base(session) { } }
    public class SimpleUser : User { public SimpleUser(Session session) : base(session) { } }

    public class Note : BaseObject
    {
        private string author, text; private DateTime dateTime;
        public Note(Session session) : base(session) { }
        public string Author { get { return author; } set { SetPropertyValue("Author", ref author, value); } }
        public DateTime DateTime { get { return dateTime; } set { SetPropertyValue("DateTime", ref dateTime, value); } }
        public string Text { get { return text; } set { SetPropertyValue("Text", ref text, value); } }
    }

    public class PhoneType : BaseObject
    {
        private string typeName;
        public PhoneType(Session session) : base(session) { }
        public string TypeName { get { return typeName; } set { SetPropertyValue("TypeName", ref typeName, value); } }
    }

    public class PropertyBagDescriptor : BaseObject
    {
        private string name;
        public PropertyBagDescriptor(Session session) : base(session) { }
        public string Name { get { return name; } set { SetPropertyValue("Name", ref name, value); } }
    }

    public class State : BaseObject
    {
        private string shortName, longName;
        public State(Session session) : base(session) { }
        public string ShortName { get { return shortName; } set { SetPropertyValue("ShortName", ref shortName, value); } }
        public string LongName { get { return longName; } set { SetPropertyValue("LongName", ref longName, value); } }
    }
}

namespace DevExpress.ExpressApp.Reports
{
    /// <summary>
    /// Unlike the library's class, which is abstract and requires overrides of GetCriteria and
    /// GetSorting, this stub is concrete and declares neither.
    /// </summary>
    [DevExpress.Xpo.NonPersistent]
    public class ReportParametersObjectBase
    {
        public ReportParametersObjectBase(IObjectSpace objectSpace) { ObjectSpace = objectSpace; }
        protected IObjectSpace ObjectSpace { get; }
    }
}
