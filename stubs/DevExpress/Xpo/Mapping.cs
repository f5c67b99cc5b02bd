// Stand-in for the vendor ORM (DevExpress.Xpo): how persistent classes map to MariaDB tables.
// Written from the project's callers only; the mapping rules are this stand-in's own:
//
//  * Tables: one per persistent class, named after the class (its Name, or its
//    [Persistent("name")]), holding the key column and the columns of the members that class itself
//    declares. A persistent class deriving from another persistent class keeps its own table whose
//    rows share the key (`Oid`) with the rows of its base class's table; an object of a derived class
//    is one row in each table from the topmost persistent class (the hierarchy's root) down to its
//    own class, joined on the key. Members declared in a class without a table (framework bases,
//    [NonPersistent] ancestors) belong to the topmost table below them. The root table also holds
//    `ObjectType` (int, the OID of the object's class in table `XPObjectType` (OID, TypeName,
//    AssemblyName)), `OptimisticLockField` and `GCRecord`; a query over a base class reads its tables
//    (joined), takes the derived objects' own tables by key, and makes each object of the class its
//    ObjectType names. Framework base classes (PersistentBase, XPBaseObject, XPCustomObject,
//    XPObject, XPLiteObject, BaseObject) and classes marked [NonPersistent] have no table.
//  * Key: BaseObject's `Oid` (Guid, stored as CHAR(36)), XPObject's `Oid` (auto-increment int in the
//    root table), or the member marked [Key] (XPLiteObject classes); the same column in every table
//    of a hierarchy.
//  * Columns: public read/write properties not marked [NonPersistent], and public fields marked
//    [Persistent]; column name = member name or [Persistent("name")]. Strings: VARCHAR(Size, default
//    100) up to 255, longer or Size(-1) as TEXT types; bool TINYINT(1); enums INT; DateTime DATETIME
//    (DateTime.MinValue stored as NULL); Guid CHAR(36); byte[] LONGBLOB; a reference to a persistent
//    object: a column named after the property holding the other object's key. [ValueConverter]
//    members are stored as the converter's StorageType.
//  * Deferred deletion: `GCRecord` (int, NULL = live) is set on delete; [DeferredDeletion(False)]
//    classes are deleted for real (from every table of the object). `OptimisticLockField` (int)
//    counts updates (not enforced). XPLiteObject classes have neither column nor ObjectType.
//  * XPCollection properties marked [Association] are not columns: one-to-many reads the other
//    class's reference column; many-to-many (both ends collections) uses a link table named after
//    the association name (non-alphanumerics as '_') with columns named after both collection
//    properties (Oid, <Prop1>, <Prop2>, OptimisticLockField, GCRecord).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using System.Reflection;
using System.Text;
using DevExpress.Xpo.Metadata;

namespace DevExpress.Xpo
{
    internal enum KeyKind { Guid, AutoInt, Assigned }

    internal sealed class MemberMap
    {
        public string Name;
        public string Column;
        public Type MemberType;     // declared type
        public Type StoreType;      // type of stored value (after converter)
        public PropertyInfo Property;
        public FieldInfo Field;
        public bool IsReference;
        public int Size = SizeAttribute.DefaultStringMappingFieldSize;
        public ValueConverter Converter;
        public string Association;
        public bool Aggregated;
        public bool Indexed, Unique;
        /// <summary>A [Persistent] read-only property: stored from its getter, not set on load.</summary>
        public bool ReadOnly;
        public bool Explicit;
        /// <summary>The class whose table holds the column.</summary>
        public ClassMap Level;
        public string Table => Level.TableName;
        /// <summary>`table`.`column`</summary>
        public string ColumnRef => Sql.Q(Table) + "." + Sql.Q(Column);

        public object Get(object o) { return Property != null ? Property.GetValue(o, null) : Field.GetValue(o); }
        public void Set(object o, object v)
        {
            if (Property != null) Property.SetValue(o, v, null); else Field.SetValue(o, v);
        }
        public ClassMap RefMap => IsReference ? ClassMap.Get(MemberType) : null;
    }

    /// <summary>An association collection property of a class.</summary>
    internal sealed class CollectionMap
    {
        public string Name;
        public string Association;
        public Type ElementType;
        public PropertyInfo Property;
        public bool Aggregated;
        public ClassMap Owner;
        /// <summary>One-to-many: the element's reference member pointing back at the owner.</summary>
        public MemberMap BackReference;
        /// <summary>Many-to-many: the element's collection of owners.</summary>
        public CollectionMap OtherEnd;
        public string LinkTable => ClassMap.Sanitize(Association);
        public string LinkColumn => OtherEnd != null && OtherEnd.Name == Name ? Owner.Type.Name + Name : Name;
    }

    internal sealed class ClassMap
    {
        private static readonly Dictionary<Type, ClassMap> cache = new Dictionary<Type, ClassMap>();
        private static readonly object sync = new object();
        private static readonly HashSet<Type> knownTypes = new HashSet<Type>();

        public Type Type;
        public ClassMap Root;       // topmost persistent class of the hierarchy (owns ObjectType, GCRecord...)
        public string TableName;    // this class's own table
        /// <summary>The classes whose tables hold an object of this class: the root first, this class last.</summary>
        public List<ClassMap> Levels = new List<ClassMap>();
        public MemberMap Key;
        public KeyKind KeyKind;
        public List<MemberMap> Members = new List<MemberMap>();   // stored members except the key
        public List<CollectionMap> Collections = new List<CollectionMap>();
        public bool HasGCRecord, HasObjectType, DeferredDeletion, IsMapped;

        public static readonly Type[] FrameworkBases =
        {
            typeof(PersistentBase), typeof(XPBaseObject), typeof(XPCustomObject), typeof(XPObject), typeof(XPLiteObject),
            typeof(DevExpress.Persistent.BaseImpl.BaseObject)
        };

        public static bool IsPersistentType(Type t) { return t != null && typeof(PersistentBase).IsAssignableFrom(t); }

        private static bool IsMappable(Type t)
        {
            return IsPersistentType(t) && !FrameworkBases.Contains(t) && !t.IsDefined(typeof(NonPersistentAttribute), false)
                && !t.IsGenericTypeDefinition && !t.IsInterface;
        }

        public static void Register(Type t) { lock (sync) knownTypes.Add(t); }
        public static IEnumerable<Type> KnownTypes { get { lock (sync) return knownTypes.ToList(); } }

        public static Type FindType(string fullName)
        {
            lock (sync) { var k = knownTypes.FirstOrDefault(x => x.FullName == fullName); if (k != null) return k; }
            foreach (var a in AppDomain.CurrentDomain.GetAssemblies())
            {
                Type t = null;
                try { t = a.GetType(fullName, false); } catch { }
                if (t != null) return t;
            }
            return null;
        }

        public static ClassMap Get(Type t)
        {
            lock (sync)
            {
                ClassMap m;
                if (cache.TryGetValue(t, out m)) return m;
                m = new ClassMap { Type = t };
                cache[t] = m;
                try { m.Build(); } catch { cache.Remove(t); throw; }
                if (IsMappable(t)) knownTypes.Add(t);
                return m;
            }
        }

        public static string Sanitize(string s)
        {
            var sb = new StringBuilder();
            foreach (char c in s ?? "") sb.Append(char.IsLetterOrDigit(c) ? c : '_');
            return sb.ToString();
        }

        private void Build()
        {
            IsMapped = IsMappable(Type);
            for (Type b = IsMapped ? Type : Type.BaseType; b != null && IsMappable(b); b = b.BaseType) Levels.Insert(0, b == Type ? this : Get(b));
            Root = Levels.Count > 0 ? Levels[0] : this;
            var pa = Type.GetCustomAttributes(typeof(PersistentAttribute), false).Cast<PersistentAttribute>().FirstOrDefault();
            TableName = pa?.MapTo ?? Type.Name;
            bool lite = typeof(XPLiteObject).IsAssignableFrom(Type) || !(typeof(XPCustomObject).IsAssignableFrom(Type) || typeof(XPObject).IsAssignableFrom(Type) || typeof(DevExpress.Persistent.BaseImpl.BaseObject).IsAssignableFrom(Type));
            HasGCRecord = !lite;
            HasObjectType = !lite;
            var dd = (DeferredDeletionAttribute)Type.GetCustomAttributes(typeof(DeferredDeletionAttribute), true).FirstOrDefault();
            DeferredDeletion = HasGCRecord && (dd == null || dd.Enabled);

            const BindingFlags pub = BindingFlags.Public | BindingFlags.Instance;
            var seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            // most derived first so "new"/Shadows members win
            foreach (var p in Type.GetProperties(pub).OrderBy(x => Depth(x.DeclaringType) * -1))
            {
                if (p.GetIndexParameters().Length > 0 || !seen.Add(p.Name)) continue;
                if (Attribute.IsDefined(p, typeof(NonPersistentAttribute), true)) continue; // also on the overridden property
                var assoc = (AssociationAttribute)p.GetCustomAttributes(typeof(AssociationAttribute), true).FirstOrDefault();
                if (IsCollectionType(p.PropertyType))
                {
                    if (assoc != null)
                        Collections.Add(new CollectionMap { Name = p.Name, Association = assoc.Name, Property = p, Owner = this, ElementType = assoc.ElementType ?? ElementTypeOf(p.PropertyType), Aggregated = p.IsDefined(typeof(AggregatedAttribute), true) });
                    continue;
                }
                bool explicitPersistent = p.IsDefined(typeof(PersistentAttribute), true);
                if (!(p.CanRead && p.CanWrite && p.GetSetMethod() != null) && !explicitPersistent) continue;
                if (p.DeclaringType == typeof(PersistentBase) || p.DeclaringType == typeof(XPBaseObject)) continue;
                var mm = MakeMember(p.Name, p.PropertyType, p);
                if (mm != null) { mm.Property = p; mm.ReadOnly = p.GetSetMethod() == null; mm.Level = LevelOf(p.GetGetMethod()?.GetBaseDefinition().DeclaringType ?? p.DeclaringType); AddMember(mm); }
            }
            // fields marked [Persistent] or [Key], public or private, of the class and its ancestors
            for (Type d = Type; d != null && d != typeof(PersistentBase); d = d.BaseType)
                foreach (var f in d.GetFields(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.DeclaredOnly))
                {
                    if (!f.IsDefined(typeof(PersistentAttribute), true) && !f.IsDefined(typeof(KeyAttribute), true)) continue;
                    if (!seen.Add(f.Name)) continue;
                    var mm = MakeMember(f.Name, f.FieldType, f);
                    if (mm != null) { mm.Field = f; mm.Level = LevelOf(f.DeclaringType); AddMember(mm); }
                }
            // one member per column: an explicitly [Persistent] member wins over a plain property
            Members = Members.GroupBy(x => x.Table + "." + x.Column, StringComparer.OrdinalIgnoreCase)
                .Select(g => g.FirstOrDefault(x => x.Explicit) ?? g.First()).ToList();
            // a class with its own ObjectType member (PermissionMatrix) stores that, not the type id, in the column
            if (this == Root && Members.Any(x => string.Equals(x.Column, "ObjectType", StringComparison.OrdinalIgnoreCase))) HasObjectType = false;
            if (Key == null)
            {
                Key = Members.FirstOrDefault(x => x.Name == "Oid");
                if (Key != null) Members.Remove(Key);
            }
            if (Key != null) Key.Level = Root;
            if (Key != null)
            {
                if (typeof(XPObject).IsAssignableFrom(Type) && Key.Name == "Oid") KeyKind = KeyKind.AutoInt;
                else if (Key.MemberType == typeof(Guid)) KeyKind = KeyKind.Guid;
                else
                {
                    var ka = Key.Property != null ? (KeyAttribute)Key.Property.GetCustomAttributes(typeof(KeyAttribute), true).FirstOrDefault() : (KeyAttribute)Key.Field.GetCustomAttributes(typeof(KeyAttribute), true).FirstOrDefault();
                    KeyKind = ka != null && ka.AutoGenerate && (Key.MemberType == typeof(int) || Key.MemberType == typeof(long)) ? KeyKind.AutoInt : KeyKind.Assigned;
                }
            }
        }

        /// <summary>The table level of a member declared in the given class: the topmost level deriving from it.</summary>
        private ClassMap LevelOf(Type declaring)
        {
            return Levels.FirstOrDefault(l => declaring.IsAssignableFrom(l.Type)) ?? this;
        }

        /// <summary>The members stored in the given level's table.</summary>
        public IEnumerable<MemberMap> MembersIn(ClassMap level) { return Members.Where(m => m.Level == level); }

        /// <summary>The key column (the same in every table of the hierarchy).</summary>
        public string KeyColumn => Root.Key?.Column ?? "Oid";

        /// <summary>FROM clause joining this class's tables on the key, the root first.</summary>
        public string FromClause()
        {
            var sb = new StringBuilder(Sql.Q(Root.TableName));
            foreach (var l in Levels.Skip(1))
                sb.Append(" JOIN ").Append(Sql.Q(l.TableName)).Append(" ON ").Append(Sql.Q(l.TableName)).Append('.').Append(Sql.Q(KeyColumn))
                  .Append(" = ").Append(Sql.Q(Root.TableName)).Append('.').Append(Sql.Q(KeyColumn));
            return sb.ToString();
        }

        private void AddMember(MemberMap mm)
        {
            bool isKey = (mm.Property != null && mm.Property.IsDefined(typeof(KeyAttribute), true)) || (mm.Field != null && mm.Field.IsDefined(typeof(KeyAttribute), true));
            if (isKey && Key == null) Key = mm; else Members.Add(mm);
        }

        private static int Depth(Type t) { int d = 0; while (t != null) { d++; t = t.BaseType; } return d; }

        public static bool IsCollectionType(Type t)
        {
            return t != typeof(string) && t != typeof(byte[]) && typeof(IEnumerable).IsAssignableFrom(t);
        }

        public static Type ElementTypeOf(Type t)
        {
            for (Type b = t; b != null; b = b.BaseType)
                if (b.IsGenericType && b.GetGenericTypeDefinition() == typeof(XPCollection<>)) return b.GetGenericArguments()[0];
            return typeof(object);
        }

        private static MemberMap MakeMember(string name, Type type, MemberInfo mi)
        {
            var mm = new MemberMap { Name = name, MemberType = type };
            var pa = (PersistentAttribute)mi.GetCustomAttributes(typeof(PersistentAttribute), true).FirstOrDefault();
            mm.Column = pa?.MapTo ?? name;
            mm.Explicit = pa != null;
            var sa = (SizeAttribute)mi.GetCustomAttributes(typeof(SizeAttribute), true).FirstOrDefault();
            if (sa != null) mm.Size = sa.Size;
            var va = (ValueConverterAttribute)mi.GetCustomAttributes(typeof(ValueConverterAttribute), true).FirstOrDefault();
            if (va != null) mm.Converter = va.Converter;
            var ia = (IndexedAttribute)mi.GetCustomAttributes(typeof(IndexedAttribute), true).FirstOrDefault();
            if (ia != null) { mm.Indexed = true; mm.Unique = ia.Unique; }
            var aa = (AssociationAttribute)mi.GetCustomAttributes(typeof(AssociationAttribute), true).FirstOrDefault();
            mm.Association = aa?.Name;
            mm.Aggregated = mi.IsDefined(typeof(AggregatedAttribute), true);
            if (IsPersistentType(type)) { mm.IsReference = true; mm.StoreType = null; return mm; }
            Type st = mm.Converter != null ? mm.Converter.StorageType : type;
            if (SqlTypeOf(st, mm.Size) == null) return null;
            mm.StoreType = st;
            return mm;
        }

        /// <summary>The column type for a stored .NET type, null when it can't be stored.</summary>
        public static string SqlTypeOf(Type t, int size)
        {
            t = Nullable.GetUnderlyingType(t) ?? t;
            if (t == typeof(string))
            {
                if (size < 0) return "LONGTEXT";
                if (size <= 255) return "VARCHAR(" + (size == 0 ? 100 : size) + ")";
                if (size <= 16000) return "TEXT";
                return "LONGTEXT";
            }
            if (t.IsEnum) return "INT";
            if (t == typeof(bool)) return "TINYINT(1)";
            if (t == typeof(byte) || t == typeof(sbyte) || t == typeof(short) || t == typeof(ushort) || t == typeof(int)) return "INT";
            if (t == typeof(uint) || t == typeof(long) || t == typeof(ulong)) return "BIGINT";
            if (t == typeof(decimal)) return "DECIMAL(28,8)";
            if (t == typeof(double)) return "DOUBLE";
            if (t == typeof(float)) return "FLOAT";
            if (t == typeof(DateTime)) return "DATETIME(3)";
            if (t == typeof(TimeSpan)) return "DOUBLE";
            if (t == typeof(Guid)) return "CHAR(36)";
            if (t == typeof(char)) return "CHAR(1)";
            if (t == typeof(byte[])) return "LONGBLOB";
            return null;
        }

        public string KeySqlType
        {
            get
            {
                if (Key == null) return "CHAR(36)";
                if (KeyKind == KeyKind.AutoInt) return Key.MemberType == typeof(long) ? "BIGINT" : "INT";
                return SqlTypeOf(Key.MemberType, Key.Size == SizeAttribute.DefaultStringMappingFieldSize ? 100 : Key.Size) ?? "CHAR(36)";
            }
        }

        /// <summary>Mapped classes of the same table that are this class or derive from it.</summary>
        public List<Type> SelfAndSubTypes()
        {
            var list = KnownTypes.Where(t => Type.IsAssignableFrom(t) && IsMappable(t) && !t.IsAbstract).ToList();
            if (IsMapped && !Type.IsAbstract && !list.Contains(Type)) list.Add(Type);
            return list;
        }

        public CollectionMap FindCollection(string name)
        {
            var c = Collections.FirstOrDefault(x => x.Name == name);
            if (c == null) return null;
            if (c.BackReference == null && c.OtherEnd == null) ResolveAssociation(c);
            return c;
        }

        private static void ResolveAssociation(CollectionMap c)
        {
            var em = Get(c.ElementType);
            c.BackReference = em.Members.FirstOrDefault(m => m.IsReference && m.Association == c.Association && m.MemberType.IsAssignableFrom(c.Owner.Type))
                ?? em.Members.FirstOrDefault(m => m.IsReference && m.Association == c.Association);
            if (c.BackReference == null)
                c.OtherEnd = em.Collections.FirstOrDefault(x => x.Association == c.Association && (x.Name != c.Name || em.Type != c.Owner.Type))
                    ?? em.Collections.FirstOrDefault(x => x.Association == c.Association);
            if (c.BackReference == null && c.OtherEnd == null)
                throw new InvalidOperationException("Association '" + c.Association + "' of " + c.Owner.Type.Name + "." + c.Name + " has no other end in " + c.ElementType.Name);
        }

        public IEnumerable<MemberMap> MembersOf(Type concrete)
        {
            return ReferenceEquals(Get(concrete), this) ? Members : Get(concrete).Members;
        }
    }

    /// <summary>Creates tables and columns; keeps the module versions.</summary>
    internal static class Schema
    {
        public static void EnsureObjectTypeTable(DbConnection c)
        {
            Exec(c, "CREATE TABLE IF NOT EXISTS `XPObjectType` (`OID` INT NOT NULL AUTO_INCREMENT PRIMARY KEY, `TypeName` VARCHAR(254), `AssemblyName` VARCHAR(254), UNIQUE KEY `iTypeName_XPObjectType` (`TypeName`)) DEFAULT CHARSET=utf8mb4");
        }

        public static void Exec(DbConnection c, string sql, params object[] args)
        {
            using (var cmd = Sql.Command(c, null, sql, args)) cmd.ExecuteNonQuery();
        }

        /// <summary>The columns of every table of the database, by table name.</summary>
        private static Dictionary<string, HashSet<string>> Tables(DbConnection c)
        {
            var tables = new Dictionary<string, HashSet<string>>(StringComparer.OrdinalIgnoreCase);
            using (var cmd = Sql.Command(c, null, "SELECT TABLE_NAME, COLUMN_NAME FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE()", new object[0]))
            using (var r = cmd.ExecuteReader())
                while (r.Read())
                {
                    HashSet<string> set;
                    if (!tables.TryGetValue(r.GetString(0), out set)) tables[r.GetString(0)] = set = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                    set.Add(r.GetString(1));
                }
            return tables;
        }

        /// <summary>
        /// Creates the missing tables and columns of the given classes; with checkOnly it creates
        /// nothing and tells whether any is missing.
        /// </summary>
        public static bool Update(SimpleDataLayer layer, IEnumerable<Type> types, bool checkOnly = false)
        {
            // the given classes plus the persistent classes they reference (transitively)
            var all = new List<Type>();
            var todo = new Queue<Type>(types.Where(ClassMap.IsPersistentType));
            while (todo.Count > 0)
            {
                var t = todo.Dequeue();
                if (all.Contains(t)) continue;
                all.Add(t);
                var m = ClassMap.Get(t);
                foreach (var mm in m.Members.Where(x => x.IsReference)) todo.Enqueue(mm.MemberType);
                foreach (var cm in m.Collections) if (ClassMap.IsPersistentType(cm.ElementType)) todo.Enqueue(cm.ElementType);
            }
            var maps = all.Select(ClassMap.Get).Where(m => m.IsMapped).ToList();
            using (var c = layer.Open())
            {
                var tables = Tables(c);
                if (!checkOnly) EnsureObjectTypeTable(c);
                // every table of every class (the levels of each class)
                var levels = maps.SelectMany(m => m.Levels).Distinct().ToList();
                foreach (var level in levels)
                {
                    var root = level.Root;
                    var cols = new List<Tuple<string, string, bool>>(); // name, type, index
                    var names = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                    Action<string, string, bool> add = (n, t, i) => { if (names.Add(n)) cols.Add(Tuple.Create(n, t, i)); };
                    int budget = 0;
                    foreach (var mm in level.MembersIn(level))
                    {
                        string t;
                        if (mm.IsReference) t = mm.RefMap.Root.KeySqlType;
                        else
                        {
                            t = ClassMap.SqlTypeOf(mm.StoreType, mm.Size);
                            if (t.StartsWith("VARCHAR")) { int n = int.Parse(t.Substring(8).TrimEnd(')')); if (budget + n * 4 > 40000) t = "TEXT"; else budget += n * 4; }
                        }
                        add(mm.Column, t, mm.IsReference || mm.Indexed);
                    }
                    if (level == root && root.HasObjectType) add("ObjectType", "INT", true);
                    if (level == root && root.HasGCRecord) { add("OptimisticLockField", "INT", false); add("GCRecord", "INT", true); }
                    string keyCol = level.KeyColumn;
                    HashSet<string> existing;
                    if (!tables.TryGetValue(level.TableName, out existing)) tables[level.TableName] = existing = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                    if (checkOnly && cols.Any(x => !existing.Contains(x.Item1))) return true;
                    if (existing.Count == 0)
                    {
                        string keyDef = Sql.Q(keyCol) + " " + root.KeySqlType + " NOT NULL" + (level == root && root.KeyKind == KeyKind.AutoInt ? " AUTO_INCREMENT" : "") + " PRIMARY KEY";
                        Exec(c, "CREATE TABLE " + Sql.Q(level.TableName) + " (" + keyDef + ") DEFAULT CHARSET=utf8mb4 ROW_FORMAT=DYNAMIC");
                        existing.Add(keyCol);
                    }
                    int indexes = 0;
                    foreach (var col in cols)
                    {
                        if (existing.Contains(col.Item1)) continue;
                        Exec(c, "ALTER TABLE " + Sql.Q(level.TableName) + " ADD COLUMN " + Sql.Q(col.Item1) + " " + col.Item2 + " NULL");
                        existing.Add(col.Item1);
                        if (col.Item3 && indexes++ < 40 && !col.Item2.EndsWith("TEXT") && col.Item2 != "LONGBLOB")
                        {
                            try { Exec(c, "ALTER TABLE " + Sql.Q(level.TableName) + " ADD INDEX " + Sql.Q("i" + col.Item1 + "_" + level.TableName) + " (" + Sql.Q(col.Item1) + ")"); } catch { }
                        }
                    }
                    // many-to-many link tables
                    {
                        var m = level;
                        foreach (var cm in m.Collections.Select(x => m.FindCollection(x.Name)).Where(x => x.OtherEnd != null))
                        {
                            string a = cm.LinkColumn, b = cm.OtherEnd.LinkColumn;
                            if (checkOnly) { if (!tables.ContainsKey(cm.LinkTable)) return true; continue; }
                            Exec(c, "CREATE TABLE IF NOT EXISTS " + Sql.Q(cm.LinkTable) + " (`Oid` CHAR(36) NOT NULL PRIMARY KEY, " + Sql.Q(a) + " " + root.KeySqlType + " NULL, " +
                                 (a == b ? "" : Sql.Q(b) + " " + ClassMap.Get(cm.ElementType).Root.KeySqlType + " NULL, ") +
                                 "`OptimisticLockField` INT NULL, `GCRecord` INT NULL, INDEX (" + Sql.Q(a) + ")) DEFAULT CHARSET=utf8mb4");
                        }
                    }
                }
            }
            return false;
        }

        public static void EnsureModuleInfo(DbConnection c)
        {
            Exec(c, "CREATE TABLE IF NOT EXISTS `ModuleInfo` (`Oid` CHAR(36) NOT NULL PRIMARY KEY, `Name` VARCHAR(255), `Version` VARCHAR(100), `AssemblyFileName` VARCHAR(255), `IsMain` TINYINT(1), `OptimisticLockField` INT, `GCRecord` INT) DEFAULT CHARSET=utf8mb4");
        }

        public static Version GetModuleVersion(SimpleDataLayer layer, string name)
        {
            using (var c = layer.Open())
            {
                EnsureModuleInfo(c);
                using (var cmd = Sql.Command(c, null, "SELECT `Version` FROM `ModuleInfo` WHERE `Name` = @p0 AND `GCRecord` IS NULL", new object[] { name }))
                {
                    object v = cmd.ExecuteScalar();
                    Version ver;
                    return v == null || v is DBNull || !Version.TryParse(v.ToString(), out ver) ? null : ver;
                }
            }
        }

        public static void SetModuleVersion(SimpleDataLayer layer, string name, Version version)
        {
            using (var c = layer.Open())
            {
                EnsureModuleInfo(c);
                int n;
                using (var cmd = Sql.Command(c, null, "UPDATE `ModuleInfo` SET `Version` = @p0 WHERE `Name` = @p1 AND `GCRecord` IS NULL", new object[] { version?.ToString(), name }))
                    n = cmd.ExecuteNonQuery();
                if (n == 0)
                    using (var cmd = Sql.Command(c, null, "INSERT INTO `ModuleInfo` (`Oid`, `Name`, `Version`, `OptimisticLockField`) VALUES (@p0, @p1, @p2, 0)", new object[] { Guid.NewGuid().ToString(), name, version?.ToString() }))
                        cmd.ExecuteNonQuery();
            }
        }
    }
}
