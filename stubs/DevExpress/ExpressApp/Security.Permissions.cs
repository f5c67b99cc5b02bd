// Stand-in for the vendor application framework's security permissions
// (DevExpress.ExpressApp.Security): the permissions the database updater gives the Administrators
// role. A role stores them as XML (PersistentPermission) and rebuilds them from it; a permission
// grants what it names and a union of two grants both.
using System;
using System.Security;

namespace DevExpress.ExpressApp.Security
{
    [Flags]
    public enum ObjectAccess { NoAccess = 0, Read = 1, Write = 2, Create = 4, Delete = 8, Navigate = 16, AllAccess = Read | Write | Create | Delete | Navigate }

    public enum ModelAccessModifier { Deny, Allow }

    /// <summary>Access to the objects of a type (Object: every type).</summary>
    public class ObjectAccessPermission : IPermission
    {
        private ObjectAccessPermission() { }
        public ObjectAccessPermission(Type objectType, ObjectAccess access) { ObjectType = objectType; Access = access; }
        public Type ObjectType { get; private set; }
        public ObjectAccess Access { get; private set; }

        public IPermission Copy() { return new ObjectAccessPermission(ObjectType, Access); }
        /// <summary>
        /// Demand has an empty body here, so it never throws; under the System.Security IPermission
        /// contract, Demand throws a SecurityException when the permission is not held.
        /// </summary>
        public void Demand() { }
        public IPermission Intersect(IPermission target)
        {
            var o = target as ObjectAccessPermission;
            if (o == null || o.ObjectType != ObjectType) return null;
            return new ObjectAccessPermission(ObjectType, Access & o.Access);
        }
        public bool IsSubsetOf(IPermission target)
        {
            var o = target as ObjectAccessPermission;
            return o != null && o.ObjectType != null && ObjectType != null && o.ObjectType.IsAssignableFrom(ObjectType) && (Access & o.Access) == Access;
        }
        public IPermission Union(IPermission target)
        {
            var o = target as ObjectAccessPermission;
            if (o == null) return Copy();
            if (o.ObjectType == ObjectType) return new ObjectAccessPermission(ObjectType, Access | o.Access);
            return IsSubsetOf(o) ? o.Copy() : Copy();
        }
        public SecurityElement ToXml()
        {
            var e = new SecurityElement("IPermission");
            e.AddAttribute("class", GetType().AssemblyQualifiedName.Replace('"', '\''));
            e.AddAttribute("version", "1");
            if (ObjectType != null) e.AddAttribute("objectType", SecurityElement.Escape(ObjectType.AssemblyQualifiedName));
            e.AddAttribute("access", Access.ToString().Replace(" ", ""));
            // one item per granted access, as the custom role editor reads them (type, access, Allow)
            foreach (ObjectAccess a in new[] { ObjectAccess.Read, ObjectAccess.Write, ObjectAccess.Create, ObjectAccess.Delete, ObjectAccess.Navigate })
            {
                if ((Access & a) != a || ObjectType == null) continue;
                var item = new SecurityElement("ParticularAccessItem");
                item.AddAttribute("objectType", SecurityElement.Escape(ObjectType.FullName));
                item.AddAttribute("access", a.ToString());
                item.AddAttribute("modifier", "Allow");
                e.AddChild(item);
            }
            return e;
        }
        public void FromXml(SecurityElement e)
        {
            string t = e.Attribute("objectType");
            ObjectType = t == null ? null : Type.GetType(Unescape(t), false);
            string a = e.Attribute("access");
            Access = a == null ? ObjectAccess.NoAccess : (ObjectAccess)Enum.Parse(typeof(ObjectAccess), a);
        }
        internal static string Unescape(string s)
        {
            return s.Replace("&lt;", "<").Replace("&gt;", ">").Replace("&quot;", "\"").Replace("&apos;", "'").Replace("&amp;", "&");
        }
    }

    /// <summary>Whether the role's users may change the application model.</summary>
    public partial class EditModelPermission : IPermission
    {
        private EditModelPermission() { }
        public EditModelPermission(ModelAccessModifier modifier) { Modifier = modifier; }
        public ModelAccessModifier Modifier { get; private set; }

        public IPermission Copy() { return new EditModelPermission(Modifier); }
        public void Demand() { }
        public IPermission Intersect(IPermission target)
        {
            var o = target as EditModelPermission;
            return o == null ? null : new EditModelPermission(Modifier == ModelAccessModifier.Allow && o.Modifier == ModelAccessModifier.Allow ? ModelAccessModifier.Allow : ModelAccessModifier.Deny);
        }
        public bool IsSubsetOf(IPermission target)
        {
            var o = target as EditModelPermission;
            return o != null && (Modifier == ModelAccessModifier.Deny || o.Modifier == ModelAccessModifier.Allow);
        }
        public IPermission Union(IPermission target)
        {
            var o = target as EditModelPermission;
            return new EditModelPermission(Modifier == ModelAccessModifier.Allow || (o != null && o.Modifier == ModelAccessModifier.Allow) ? ModelAccessModifier.Allow : ModelAccessModifier.Deny);
        }
        public SecurityElement ToXml()
        {
            var e = new SecurityElement("IPermission");
            e.AddAttribute("class", GetType().AssemblyQualifiedName.Replace('"', '\''));
            e.AddAttribute("version", "1");
            e.AddAttribute("modifier", Modifier.ToString());
            return e;
        }
        public void FromXml(SecurityElement e)
        {
            string m = e.Attribute("modifier");
            Modifier = m == null ? ModelAccessModifier.Deny : (ModelAccessModifier)Enum.Parse(typeof(ModelAccessModifier), m);
        }
    }
}
