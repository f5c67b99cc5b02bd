// Stand-in for the vendor's business class library (DevExpress.Persistent.BaseImpl): the stored
// users, roles and people of the security system and the library classes the modules export.
using System;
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
    public class Person : BaseObject
    {
        private static string fullNameFormat = "{FirstName} {MiddleName} {LastName}";
        private string firstName, lastName, middleName, email;

        public Person(Session session) : base(session) { }

        /// <summary>Sets how FullName is put together from the name parts.</summary>
        public static void SetFullNameFormat(string format, string persistentAlias) { fullNameFormat = format; }

        public string FirstName { get { return firstName; } set { SetPropertyValue("FirstName", ref firstName, value); } }
        public string LastName { get { return lastName; } set { SetPropertyValue("LastName", ref lastName, value); } }
        public string MiddleName { get { return middleName; } set { SetPropertyValue("MiddleName", ref middleName, value); } }
        public string Email { get { return email; } set { SetPropertyValue("Email", ref email, value); } }

        [NonPersistent]
        public string FullName
        {
            get
            {
                string s = fullNameFormat.Replace("{FirstName}", FirstName ?? "").Replace("{LastName}", LastName ?? "").Replace("{MiddleName}", MiddleName ?? "");
                return System.Text.RegularExpressions.Regex.Replace(s, "\\s+", " ").Trim();
            }
        }
    }

    /// <summary>A user of the security system; the password is kept as a salted hash.</summary>
    public class User : Person, DevExpress.Persistent.Base.Security.IAuthenticationStandardUser
    {
        private string userName, storedPassword;
        private bool isActive = true, changePasswordOnFirstLogon;

        public User(Session session) : base(session) { }

        public string UserName { get { return userName; } set { SetPropertyValue("UserName", ref userName, value); } }
        public bool IsActive { get { return isActive; } set { SetPropertyValue("IsActive", ref isActive, value); } }
        public bool ChangePasswordOnFirstLogon { get { return changePasswordOnFirstLogon; } set { SetPropertyValue("ChangePasswordOnFirstLogon", ref changePasswordOnFirstLogon, value); } }
        [System.ComponentModel.Browsable(false)]
        public string StoredPassword { get { return storedPassword; } set { SetPropertyValue("StoredPassword", ref storedPassword, value); } }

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

    public class Role : BaseObject
    {
        private string name;
        public Role(Session session) : base(session) { }
        public string Name { get { return name; } set { SetPropertyValue("Name", ref name, value); } }
    }
}

namespace DevExpress.Persistent.BaseImpl
{
    public class HCategory : BaseObject
    {
        private string name; private HCategory parent;
        public HCategory(Session session) : base(session) { }
        public string Name { get { return name; } set { SetPropertyValue("Name", ref name, value); } }
        public HCategory Parent { get { return parent; } set { SetPropertyValue("Parent", ref parent, value); } }
    }

    public class Analysis : BaseObject
    {
        private string name, criteria, dataTypeName;
        public Analysis(Session session) : base(session) { }
        public string Name { get { return name; } set { SetPropertyValue("Name", ref name, value); } }
        public string Criteria { get { return criteria; } set { SetPropertyValue("Criteria", ref criteria, value); } }
        public string DataTypeName { get { return dataTypeName; } set { SetPropertyValue("DataTypeName", ref dataTypeName, value); } }
    }

    public class ReportData : BaseObject
    {
        private string reportName, dataTypeName; private byte[] content;
        public ReportData(Session session) : base(session) { }
        public string ReportName { get { return reportName; } set { SetPropertyValue("ReportName", ref reportName, value); } }
        public string DataTypeName { get { return dataTypeName; } set { SetPropertyValue("DataTypeName", ref dataTypeName, value); } }
        public byte[] Content { get { return content; } set { SetPropertyValue("Content", ref content, value); } }
    }

    public class AuditDataItemPersistent : BaseObject
    {
        private DateTime modifiedOn; private string userName, operationType, description, propertyName, oldValue, newValue;
        public AuditDataItemPersistent(Session session) : base(session) { }
        public DateTime ModifiedOn { get { return modifiedOn; } set { SetPropertyValue("ModifiedOn", ref modifiedOn, value); } }
        public string UserName { get { return userName; } set { SetPropertyValue("UserName", ref userName, value); } }
        public string OperationType { get { return operationType; } set { SetPropertyValue("OperationType", ref operationType, value); } }
        public string Description { get { return description; } set { SetPropertyValue("Description", ref description, value); } }
        public string PropertyName { get { return propertyName; } set { SetPropertyValue("PropertyName", ref propertyName, value); } }
        public string OldValue { get { return oldValue; } set { SetPropertyValue("OldValue", ref oldValue, value); } }
        public string NewValue { get { return newValue; } set { SetPropertyValue("NewValue", ref newValue, value); } }
    }

    public class BasicUser : User { public BasicUser(Session session) : base(session) { } }
    public class SimpleUser : User { public SimpleUser(Session session) : base(session) { } }

    public class FileAttachmentBase : BaseObject
    {
        public FileAttachmentBase(Session session) : base(session) { }
    }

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
    [DevExpress.Xpo.NonPersistent]
    public class ReportParametersObjectBase
    {
        public ReportParametersObjectBase(IObjectSpace objectSpace) { ObjectSpace = objectSpace; }
        protected IObjectSpace ObjectSpace { get; }
    }
}
