// Stand-in for the vendor ORM (DevExpress.Xpo): Session and UnitOfWork. Written from the project's
// callers only. Storage rules: see Mapping.cs.
//
// A session keeps an identity map (one object per row), tracks new, changed and deleted objects,
// and writes them in one database transaction at CommitChanges (a plain Session also writes at once
// on obj.Save()/Delete() when no transaction was begun). Queries load all live rows of the class
// (simple SQL, values as parameters; an equality on a stored member or key is passed to the WHERE
// clause) and then apply the criteria in memory to the objects, so every criteria form the
// criteria language supports works on property paths too.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.Globalization;
using System.Linq;
using DevExpress.Data.Filtering;
using DevExpress.Xpo.DB;

namespace DevExpress.Xpo
{
    public enum PersistentCriteriaEvaluationBehavior { BeforeTransaction, InTransaction }

    public partial class Session : IDisposable
    {
        private static Session defaultSession;
        private static IDataLayer lastDataLayer;
        private readonly Dictionary<string, PersistentBase> identity = new Dictionary<string, PersistentBase>();
        private readonly List<PersistentBase> changed = new List<PersistentBase>();
        private readonly HashSet<PersistentBase> changedSet = new HashSet<PersistentBase>();
        private int loadingDepth;
        private IDataLayer dataLayer;
        private string connectionString;
        private bool explicitTransaction;

        static Session()
        {
            CriteriaEvaluator.SpecialMember = (o, name) =>
            {
                var pb = o as PersistentBase;
                if (pb == null) return null;
                if (name == "GCRecord") return Tuple.Create(true, (object)pb.gcRecord);
                if (name == "OptimisticLockField") return Tuple.Create(true, (object)pb.lockField);
                return null;
            };
            CriteriaEvaluator.KeyOf = o => o is PersistentBase pb ? KeyValueOf(pb) : null;
        }

        public Session() { }
        public Session(IDataLayer layer) { DataLayer = layer; }

        /// <summary>The session used by objects and collections created without one.</summary>
        public static Session DefaultSession
        {
            get { if (defaultSession == null) defaultSession = new Session(lastDataLayer); return defaultSession; }
            set { defaultSession = value; }
        }

        public IDataLayer DataLayer
        {
            get
            {
                if (dataLayer == null && !string.IsNullOrEmpty(connectionString)) DataLayer = new SimpleDataLayer(connectionString);
                if (dataLayer == null && lastDataLayer != null && this == defaultSession) dataLayer = lastDataLayer;
                return dataLayer;
            }
            set { dataLayer = value; if (value != null) lastDataLayer = value; }
        }

        public string ConnectionString
        {
            get { return dataLayer?.ConnectionString ?? connectionString; }
            set { connectionString = value; dataLayer = null; }
        }

        public bool IsConnected { get; private set; }
        public void Connect() { var l = Layer; IsConnected = true; }
        public void Disconnect() { IsConnected = false; connection?.Dispose(); connection = null; }

        private System.Data.IDbConnection connection;
        /// <summary>An open connection of the session's database, kept until Disconnect or Dispose (for the project's own commands).</summary>
        public System.Data.IDbConnection Connection { get { return connection ?? (connection = Layer.Open()); } }

        private SimpleDataLayer Layer
        {
            get
            {
                var l = DataLayer as SimpleDataLayer;
                if (l == null) throw new InvalidOperationException("The session has no data layer (connection string)");
                return l;
            }
        }

        public bool IsObjectsLoading => loadingDepth > 0;
        public bool IsObjectsSaving { get; private set; }
        public bool InTransaction => explicitTransaction;

        public event EventHandler<ObjectChangeEventArgs> ObjectChanged;
        public event EventHandler AfterCommitTransaction;

        // ---------------------------------------------------------------- keys and identity map

        internal static object KeyValueOf(PersistentBase o)
        {
            var m = ClassMap.Get(o.GetType());
            return m.Key == null ? null : m.Key.Get(o);
        }

        public object GetKeyValue(object obj) { return obj is PersistentBase pb ? KeyValueOf(pb) : null; }

        internal static object NormalizeKey(object key, Type keyType)
        {
            if (key == null || key is DBNull) return null;
            if (key is PersistentBase pb) key = KeyValueOf(pb);
            keyType = Nullable.GetUnderlyingType(keyType) ?? keyType;
            if (keyType == typeof(Guid))
            {
                if (key is Guid) return key;
                if (key is byte[] b && b.Length == 16) return new Guid(b);
                Guid g; return Guid.TryParse(key.ToString(), out g) ? g : null;
            }
            if (keyType == typeof(string)) return key.ToString();
            return Convert.ChangeType(key, keyType, CultureInfo.InvariantCulture);
        }

        private static string IdentityKey(ClassMap map, object key)
        {
            return map.Root.TableName + "|" + (key is Guid g ? g.ToString("D") : Convert.ToString(key, CultureInfo.InvariantCulture));
        }

        internal void RegisterNew(PersistentBase o)
        {
            o.isNew = true;
            MarkModified(o);
        }

        private void AddToIdentity(PersistentBase o)
        {
            var m = ClassMap.Get(o.GetType());
            object k = KeyValueOf(o);
            if (k == null || m.Key == null) return;
            identity[IdentityKey(m, k)] = o;
        }

        internal void MarkModified(PersistentBase o)
        {
            // objects of [NonPersistent] classes (popup parameters, filter prompts) have no table and are never stored
            if (!ClassMap.Get(o.GetType()).IsMapped) return;
            if (changedSet.Add(o)) changed.Add(o);
        }

        internal void OnObjectChanged(PersistentBase o, string propertyName, object oldValue, object newValue)
        {
            MarkModified(o);
            RememberOriginal(o, propertyName, oldValue);
            var map = ClassMap.Get(o.GetType());
            var mm = propertyName == null ? null : map.Members.FirstOrDefault(x => x.Name == propertyName);
            if (mm != null && mm.IsReference && mm.Association != null)
            {
                // keep loaded association collections of the old and new owner in step
                if (oldValue is PersistentBase oldOwner) FindAssociationCollection(oldOwner, mm)?.RemoveInternal(o);
                if (newValue is PersistentBase newOwner) FindAssociationCollection(newOwner, mm)?.AddInternal(o);
            }
            ObjectChanged?.Invoke(this, new ObjectChangeEventArgs(o, propertyName, oldValue, newValue));
        }

        private static XPBaseCollection FindAssociationCollection(PersistentBase owner, MemberMap backReference)
        {
            if (owner.collections == null) return null;
            foreach (var c in owner.collections.Values)
                if (c.AssociationMap != null && c.AssociationMap.BackReference == backReference) return c;
            foreach (var c in owner.collections.Values)
                if (c.AssociationMap != null && c.AssociationMap.Association == backReference.Association && c.AssociationMap.BackReference != null) return c;
            return null;
        }

        public bool IsNewObject(object obj) { return obj is PersistentBase pb && pb.isNew; }
        public bool IsObjectToSave(object obj) { return obj is PersistentBase pb && changedSet.Contains(pb) && !pb.isDeleted; }
        public bool IsObjectToDelete(object obj) { return obj is PersistentBase pb && pb.isDeleted && changedSet.Contains(pb); }
        public bool IsObjectMarkedDeleted(object obj) { return obj is PersistentBase pb && pb.isDeleted; }
        public ICollection GetObjectsToSave() { return changed.Where(o => !o.isDeleted).ToList(); }
        public ICollection GetObjectsToDelete() { return changed.Where(o => o.isDeleted).ToList(); }
        /// <summary>True when the session holds changes not yet written.</summary>
        public bool HasChanges => changed.Count > 0;

        // ---------------------------------------------------------------- loading

        private sealed class RawRow
        {
            public PersistentBase Obj;
            public ClassMap Map;
            public Dictionary<string, object> Values;
        }

        /// <summary>Key of a value read from the database: "table.column".</summary>
        private static string V(string table, string column) { return table + "." + column; }

        /// <summary>The columns of the given levels of a class, in select order, as (table, column).</summary>
        private static List<Tuple<string, string>> ColumnsOf(ClassMap map, IEnumerable<ClassMap> levels)
        {
            var cols = new List<Tuple<string, string>>();
            var root = map.Root;
            foreach (var l in levels)
            {
                cols.Add(Tuple.Create(l.TableName, map.KeyColumn));
                if (l == root && root.HasObjectType) cols.Add(Tuple.Create(l.TableName, "ObjectType"));
                if (l == root && root.HasGCRecord) { cols.Add(Tuple.Create(l.TableName, "OptimisticLockField")); cols.Add(Tuple.Create(l.TableName, "GCRecord")); }
                foreach (var mm in map.MembersIn(l)) cols.Add(Tuple.Create(l.TableName, mm.Column));
            }
            return cols.Distinct().ToList();
        }

        private static void ReadRow(DbDataReader r, List<Tuple<string, string>> cols, Dictionary<string, object> values)
        {
            for (int i = 0; i < cols.Count; i++) values[V(cols[i].Item1, cols[i].Item2)] = r.IsDBNull(i) ? null : r.GetValue(i);
        }

        /// <summary>Reads the rows of a class (and its subclasses): the class's tables joined on the key,
        /// then the derived objects' own tables by key. Returns the class of each row and its values.</summary>
        private List<Tuple<Type, Dictionary<string, object>>> QueryRows(ClassMap map, string where, IList<object> args, bool selectDeleted)
        {
            var result = new List<Tuple<Type, Dictionary<string, object>>>();
            if (!map.IsMapped) map = map.Root;
            if (map.Levels.Count == 0) return result;
            var root = map.Root;
            var cols = ColumnsOf(map, map.Levels);
            var sql = "SELECT " + string.Join(", ", cols.Select(x => Sql.Q(x.Item1) + "." + Sql.Q(x.Item2))) + " FROM " + map.FromClause();
            var conds = new List<string>();
            if (!string.IsNullOrEmpty(where)) conds.Add(where);
            if (root.HasGCRecord && !selectDeleted) conds.Add(Sql.Q(root.TableName) + ".`GCRecord` IS NULL");
            if (root.HasObjectType && map != root)
            {
                var ids = map.SelfAndSubTypes().Select(t => Layer.GetTypeId(t)).ToList();
                conds.Add(ids.Count == 0 ? "1=0" : Sql.Q(root.TableName) + ".`ObjectType` IN (" + string.Join(",", ids) + ")");
            }
            if (conds.Count > 0) sql += " WHERE " + string.Join(" AND ", conds);
            string keyV = V(root.TableName, map.KeyColumn);
            using (var c = Layer.Open())
            {
                using (var cmd = Sql.Command(c, null, sql, args))
                using (var r = cmd.ExecuteReader())
                    while (r.Read())
                    {
                        var values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                        ReadRow(r, cols, values);
                        Type t = map.Type;
                        object ot;
                        if (root.HasObjectType && values.TryGetValue(V(root.TableName, "ObjectType"), out ot) && ot != null)
                            t = Layer.GetTypeById(Convert.ToInt32(ot)) ?? t;
                        if (!map.Type.IsAssignableFrom(t)) continue;
                        result.Add(Tuple.Create(t, values));
                    }
                // the tables of derived classes below the queried one, read by key
                foreach (var group in result.Where(x => x.Item1 != map.Type).GroupBy(x => x.Item1))
                {
                    var tm = ClassMap.Get(group.Key);
                    var extra = tm.Levels.Skip(map.Levels.Count).ToList();
                    if (extra.Count == 0) continue;
                    var byKey = new Dictionary<string, Dictionary<string, object>>();
                    foreach (var x in group) { object k = x.Item2[keyV]; if (k != null) byKey[Convert.ToString(ToDbKey(k), CultureInfo.InvariantCulture)] = x.Item2; }
                    var keys = byKey.Keys.ToList();
                    foreach (var l in extra)
                    {
                        var lcols = ColumnsOf(tm, new[] { l });
                        for (int i = 0; i < keys.Count; i += 500)
                        {
                            var chunk = keys.Skip(i).Take(500).Cast<object>().ToList();
                            string lsql = "SELECT " + string.Join(", ", lcols.Select(x => Sql.Q(x.Item1) + "." + Sql.Q(x.Item2))) + " FROM " + Sql.Q(l.TableName) +
                                " WHERE " + Sql.Q(l.TableName) + "." + Sql.Q(map.KeyColumn) + " IN (" + string.Join(",", chunk.Select((k, j) => "@p" + j)) + ")";
                            using (var cmd = Sql.Command(c, null, lsql, chunk))
                            using (var r = cmd.ExecuteReader())
                                while (r.Read())
                                {
                                    Dictionary<string, object> values;
                                    if (r.IsDBNull(0) || !byKey.TryGetValue(Convert.ToString(ToDbKey(r.GetValue(0)), CultureInfo.InvariantCulture), out values)) continue;
                                    ReadRow(r, lcols, values);
                                }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>Loads rows of a class as objects (existing objects of the identity map are kept, read again only where their row moved on).</summary>
        private List<PersistentBase> LoadRows(ClassMap map, string where, List<object> args, bool selectDeleted)
        {
            var root = map.Root;
            var raws = new List<RawRow>();
            var result = new List<PersistentBase>();
            loadingDepth++;
            try
            {
                foreach (var row in QueryRows(map, where, args, selectDeleted))
                {
                    Type t = row.Item1;
                    var values = row.Item2;
                    var tm = ClassMap.Get(t);
                    object key = NormalizeKey(values[V(root.TableName, map.KeyColumn)], tm.Key.MemberType);
                    PersistentBase existing;
                    if (identity.TryGetValue(IdentityKey(tm, key), out existing))
                    {
                        result.Add(existing);
                        // an object whose row another session has stored since (its OptimisticLockField moved) is read again while this session holds no changes (XPO's Mixed reading)
                        object lf;
                        if (changed.Count == 0 && !explicitTransaction && values.TryGetValue(V(root.TableName, "OptimisticLockField"), out lf) && Convert.ToInt32(lf ?? 0) != existing.lockField)
                        { existing.loading = true; raws.Add(new RawRow { Obj = existing, Map = tm, Values = values }); }
                        continue;
                    }
                    if (t.IsAbstract) continue;
                    var obj = (PersistentBase)Activator.CreateInstance(t, new object[] { this });
                    obj.loading = true;
                    obj.isNew = false;
                    tm.Key.Set(obj, key);
                    identity[IdentityKey(tm, key)] = obj;
                    raws.Add(new RawRow { Obj = obj, Map = tm, Values = values });
                    result.Add(obj);
                }
                foreach (var raw in raws) ApplyValues(raw.Obj, raw.Map, raw.Values, false);
                ResolveReferences(raws);
                foreach (var raw in raws) raw.Obj.loading = false;
            }
            finally { loadingDepth--; }
            foreach (var raw in raws) raw.Obj.CallOnLoaded();
            return result;
        }

        private void ApplyValues(PersistentBase obj, ClassMap map, Dictionary<string, object> values, bool references)
        {
            object v;
            string rt = map.Root.TableName;
            if (values.TryGetValue(V(rt, "GCRecord"), out v)) obj.gcRecord = v == null ? null : Convert.ToInt32(v);
            obj.isDeleted = obj.gcRecord != null;
            if (values.TryGetValue(V(rt, "OptimisticLockField"), out v)) obj.lockField = v == null ? 0 : Convert.ToInt32(v);
            foreach (var mm in map.Members)
            {
                if (mm.IsReference != references || mm.ReadOnly || !values.TryGetValue(V(mm.Table, mm.Column), out v)) continue;
                if (references)
                {
                    object key = NormalizeKey(v, mm.RefMap.Root.Key?.MemberType ?? typeof(Guid));
                    mm.Set(obj, key == null ? null : GetObjectByKey(mm.MemberType, key));
                }
                else
                {
                    try { mm.Set(obj, FromDb(mm, v)); }
                    catch (Exception e) { System.Diagnostics.Trace.WriteLine("XPO stand-in: cannot set " + map.Type.Name + "." + mm.Name + ": " + e.Message); }
                }
            }
        }

        private void ResolveReferences(List<RawRow> raws)
        {
            // load the referenced rows not yet in the identity map, one query per table
            var wanted = new Dictionary<ClassMap, HashSet<object>>();
            foreach (var raw in raws)
                foreach (var mm in raw.Map.Members.Where(x => x.IsReference))
                {
                    object v;
                    if (!raw.Values.TryGetValue(V(mm.Table, mm.Column), out v) || v == null) continue;
                    var rm = mm.RefMap.Root;
                    if (rm.Key == null) continue;
                    object key = NormalizeKey(v, rm.Key.MemberType);
                    if (key == null || identity.ContainsKey(IdentityKey(rm, key))) continue;
                    HashSet<object> set;
                    if (!wanted.TryGetValue(rm, out set)) wanted[rm] = set = new HashSet<object>();
                    set.Add(key);
                }
            foreach (var kv in wanted)
            {
                var keys = kv.Value.ToList();
                for (int i = 0; i < keys.Count; i += 500)
                {
                    var chunk = keys.Skip(i).Take(500).Select(k => ToDbKey(k)).ToList();
                    string where = Sql.Q(kv.Key.TableName) + "." + Sql.Q(kv.Key.KeyColumn) + " IN (" + string.Join(",", chunk.Select((k, j) => "@p" + j)) + ")";
                    LoadRows(kv.Key, where, chunk, true);
                }
            }
            // a reference's setter may copy members of the object it is given (a chosen product's price): the stored values win
            foreach (var raw in raws) { ApplyValues(raw.Obj, raw.Map, raw.Values, true); ApplyValues(raw.Obj, raw.Map, raw.Values, false); }
        }

        private static object ToDbKey(object key) { return key is Guid g ? g.ToString("D") : key; }

        internal static object FromDb(MemberMap mm, object v)
        {
            Type t = mm.StoreType;
            Type u = Nullable.GetUnderlyingType(t) ?? t;
            object r;
            if (v == null || v is DBNull) r = null;
            else if (u == typeof(Guid)) r = NormalizeKey(v, typeof(Guid));
            else if (u.IsEnum) r = v is string s ? Enum.Parse(u, s) : Enum.ToObject(u, Convert.ToInt64(v));
            else if (u == typeof(bool)) r = v is bool b ? b : Convert.ToInt64(v) != 0;
            else if (u == typeof(TimeSpan)) r = TimeSpan.FromSeconds(Convert.ToDouble(v));
            else if (u == typeof(byte[])) r = v as byte[] ?? System.Text.Encoding.UTF8.GetBytes(v.ToString());
            else if (u == typeof(char)) r = v.ToString().Length > 0 ? v.ToString()[0] : '\0';
            else if (u == typeof(string)) r = v is byte[] bs ? System.Text.Encoding.UTF8.GetString(bs) : v.ToString();
            else r = u.IsInstanceOfType(v) ? v : Convert.ChangeType(v, u, CultureInfo.InvariantCulture);
            if (mm.Converter != null) return mm.Converter.ConvertFromStorageType(r);
            if (r == null && mm.MemberType.IsValueType && Nullable.GetUnderlyingType(mm.MemberType) == null) return Activator.CreateInstance(mm.MemberType);
            return r;
        }

        internal static object ToDb(MemberMap mm, object v)
        {
            if (mm.IsReference)
            {
                if (v == null) return null;
                return ToDbKey(KeyValueOf((PersistentBase)v));
            }
            if (mm.Converter != null) v = mm.Converter.ConvertToStorageType(v);
            if (v == null) return null;
            if (v is Guid g) return g.ToString("D");
            if (v is Enum) return Convert.ToInt32(v);
            if (v is DateTime d) return d == DateTime.MinValue ? null : d;
            if (v is TimeSpan ts) return ts.TotalSeconds;
            if (v is char ch) return ch.ToString();
            if (v is string s && mm.Size > 0 && s.Length > mm.Size && mm.StoreType == typeof(string)) return s;
            return v;
        }

        /// <summary>Objects of a class (and its subclasses) satisfying the criteria.</summary>
        internal List<object> GetObjectsInternal(Type type, CriteriaOperator criteria, IList<SortProperty> sorting, int top, bool selectDeleted, bool inTransaction)
        {
            var map = ClassMap.Get(type);
            IEnumerable<PersistentBase> objs = Enumerable.Empty<PersistentBase>();
            if (map.IsMapped || map.SelfAndSubTypes().Count > 0)
            {
                string where; List<object> args;
                Prefilter(map, criteria, out where, out args);
                if (map.IsMapped) objs = LoadRows(map, where, args, selectDeleted);
                else
                {
                    var list = new List<PersistentBase>();
                    foreach (var root in map.SelfAndSubTypes().Select(t => ClassMap.Get(t).Root).Distinct())
                        list.AddRange(LoadRows(root, null, null, selectDeleted).Where(o => type.IsInstanceOfType(o)));
                    objs = list;
                }
            }
            var result = objs.Distinct().ToList();
            if (inTransaction)
            {
                result.AddRange(changed.Where(o => o.isNew && !o.isDeleted && type.IsInstanceOfType(o) && !result.Contains(o)));
                if (!selectDeleted) result.RemoveAll(o => o.isDeleted);
            }
            // outside InTransaction an object this session has changed is judged by its stored image (XPO's BeforeTransaction)
            IEnumerable<object> filtered;
            using (var stored = !inTransaction && !ReferenceEquals(criteria, null) && result.Any(o => changedSet.Contains(o)) ? new Session(DataLayer) : null)
                filtered = result.Where(o => ReferenceEquals(criteria, null) || criteria.Fit(stored == null || !changedSet.Contains(o) ? o : stored.GetObjectByKey(o.GetType(), KeyValueOf(o)))).Cast<object>().ToList();
            filtered = Sort(filtered, sorting);
            if (top > 0) filtered = filtered.Take(top);
            return filtered.ToList();
        }

        internal static IEnumerable<object> Sort(IEnumerable<object> items, IList<SortProperty> sorting)
        {
            if (sorting == null || sorting.Count == 0) return items;
            IOrderedEnumerable<object> ordered = null;
            foreach (var sp in sorting.Where(s => s != null && !ReferenceEquals(s.Property, null)))
            {
                var prop = sp.Property;
                Func<object, object> key = o => prop.Evaluate(o);
                var cmp = Comparer<object>.Create(CriteriaEvaluator.Compare);
                if (ordered == null) ordered = sp.Direction == SortingDirection.Descending ? items.OrderByDescending(key, cmp) : items.OrderBy(key, cmp);
                else ordered = sp.Direction == SortingDirection.Descending ? ordered.ThenByDescending(key, cmp) : ordered.ThenBy(key, cmp);
            }
            return (IEnumerable<object>)ordered ?? items;
        }

        /// <summary>Passes "member = value" parts of a top-level And to the SQL WHERE (the full criteria is still applied in memory).</summary>
        private void Prefilter(ClassMap map, CriteriaOperator criteria, out string where, out List<object> args)
        {
            where = null; args = new List<object>();
            if (!map.IsMapped || ReferenceEquals(criteria, null)) return;
            var parts = criteria is GroupOperator g && g.OperatorType == GroupOperatorType.And ? g.Operands : new List<CriteriaOperator> { criteria };
            var conds = new List<string>();
            foreach (var part in parts)
            {
                var b = part as BinaryOperator;
                if (b == null || b.OperatorType != BinaryOperatorType.Equal) continue;
                var prop = b.LeftOperand as OperandProperty; var val = b.RightOperand as OperandValue;
                if (prop == null || val == null) { prop = b.RightOperand as OperandProperty; val = b.LeftOperand as OperandValue; }
                if (prop == null || val == null || val.Value == null) continue;
                string name = prop.PropertyName;
                if (name.EndsWith(".Oid")) name = name.Substring(0, name.Length - 4);
                if (name.Contains(".")) continue;
                MemberMap mm = map.Key != null && map.Key.Name == name ? map.Key : map.Members.FirstOrDefault(x => x.Name == name);
                if (mm == null || mm.Converter != null) continue;
                object v = val.Value;
                object dbv;
                if (mm == map.Key || mm.IsReference)
                {
                    Type kt = mm == map.Key ? mm.MemberType : mm.RefMap.Root.Key?.MemberType;
                    if (kt == null) continue;
                    if (v is PersistentBase pb) { if (pb.isNew) { conds.Add("1=0"); continue; } v = KeyValueOf(pb); }
                    object k;
                    try { k = NormalizeKey(v, kt); } catch { continue; }
                    if (k == null) continue;
                    dbv = ToDbKey(k);
                }
                else if (mm.StoreType == typeof(string) && v is string) dbv = v;
                else if ((mm.StoreType == typeof(int) || mm.StoreType == typeof(long)) && (v is int || v is long)) dbv = v;
                else if (mm.StoreType == typeof(Guid) && v is Guid gv) dbv = gv.ToString("D");
                else continue;
                conds.Add(mm.ColumnRef + " = @p" + args.Count);
                args.Add(dbv);
            }
            if (conds.Count > 0) where = string.Join(" AND ", conds);
        }

        // ---------------------------------------------------------------- public query API

        public object GetObjectByKey(Type type, object key)
        {
            var map = ClassMap.Get(type);
            if (map.Key == null || key == null) return null;
            object k = NormalizeKey(key, map.Root.Key?.MemberType ?? map.Key.MemberType);
            if (k == null) return null;
            PersistentBase o;
            if (identity.TryGetValue(IdentityKey(map, k), out o)) return type.IsInstanceOfType(o) ? o : null;
            var found = changed.FirstOrDefault(x => x.isNew && type.IsInstanceOfType(x) && Equals(NormalizeKey(KeyValueOf(x), map.Key.MemberType), k));
            if (found != null) return found;
            var rows = LoadRows(map.IsMapped ? map : map.Root, Sql.Q(map.Root.TableName) + "." + Sql.Q(map.KeyColumn) + " = @p0", new List<object> { ToDbKey(k) }, true);
            return rows.FirstOrDefault(x => type.IsInstanceOfType(x));
        }
        public T GetObjectByKey<T>(object key) { return (T)GetObjectByKey(typeof(T), key); }
        /// <summary>
        /// The alwaysGetFromDb argument is ignored in this stub, so an object already in the
        /// identity map comes back as held. In XPO, true makes the session read the row from the
        /// database again.
        /// </summary>
        public T GetObjectByKey<T>(object key, bool alwaysGetFromDb) { return GetObjectByKey<T>(key); }

        public object FindObject(Type type, CriteriaOperator criteria) { return FindObject(PersistentCriteriaEvaluationBehavior.BeforeTransaction, type, criteria, false); }
        public object FindObject(Type type, CriteriaOperator criteria, bool selectDeleted) { return FindObject(PersistentCriteriaEvaluationBehavior.BeforeTransaction, type, criteria, selectDeleted); }
        public object FindObject(PersistentCriteriaEvaluationBehavior behavior, Type type, CriteriaOperator criteria) { return FindObject(behavior, type, criteria, false); }
        public object FindObject(PersistentCriteriaEvaluationBehavior behavior, Type type, CriteriaOperator criteria, bool selectDeleted)
        {
            return GetObjectsInternal(type, criteria, null, 0, selectDeleted, behavior == PersistentCriteriaEvaluationBehavior.InTransaction).FirstOrDefault();
        }
        public T FindObject<T>(CriteriaOperator criteria) { return (T)FindObject(typeof(T), criteria); }
        public T FindObject<T>(CriteriaOperator criteria, bool selectDeleted) { return (T)FindObject(typeof(T), criteria, selectDeleted); }
        public T FindObject<T>(PersistentCriteriaEvaluationBehavior behavior, CriteriaOperator criteria) { return (T)FindObject(behavior, typeof(T), criteria); }
        public T FindObject<T>(PersistentCriteriaEvaluationBehavior behavior, CriteriaOperator criteria, bool selectDeleted) { return (T)FindObject(behavior, typeof(T), criteria, selectDeleted); }

        public ICollection GetObjects(Type type, CriteriaOperator criteria, SortingCollection sorting, int topReturnedObjects, bool selectDeleted, bool force)
        {
            // The force argument is ignored in this stub, unlike XPO, where it makes the query
            // read objects already held by the session again from the database.
            return GetObjectsInternal(type, criteria, sorting, topReturnedObjects, selectDeleted, false);
        }
        public ICollection GetObjects(Type type, CriteriaOperator criteria) { return GetObjectsInternal(type, criteria, null, 0, false, false); }

        /// <summary>Evaluates an expression (e.g. an AggregateOperand Count) over the objects of a class satisfying the criteria.</summary>
        public object Evaluate(Type objType, CriteriaOperator expression, CriteriaOperator criteria)
        {
            if (expression is AggregateOperand ag && ag.CollectionProperty == null)
                return ag.EvaluateOver(GetObjectsInternal(objType, criteria, null, 0, false, false));
            if (ClassMap.IsPersistentType(objType) && ContainsProperty(expression))
            {
                var first = GetObjectsInternal(objType, criteria, null, 0, false, false).FirstOrDefault();
                return first == null ? null : expression.Evaluate(first);
            }
            return ReferenceEquals(expression, null) ? null : expression.Evaluate(null);
        }
        public object Evaluate<T>(CriteriaOperator expression, CriteriaOperator criteria) { return Evaluate(typeof(T), expression, criteria); }

        private static bool ContainsProperty(CriteriaOperator c)
        {
            switch (c)
            {
                case OperandProperty _: return true;
                case BinaryOperator b: return ContainsProperty(b.LeftOperand) || ContainsProperty(b.RightOperand);
                case UnaryOperator u: return ContainsProperty(u.Operand);
                case FunctionOperator f: return f.Operands.Any(ContainsProperty);
                case GroupOperator g: return g.Operands.Any(ContainsProperty);
                case AggregateOperand _: return true;
            }
            return false;
        }

        /// <summary>Objects whose reference members point at the object.</summary>
        public IList CollectReferencingObjects(object target)
        {
            var result = new List<object>();
            var pb = target as PersistentBase;
            if (pb == null) return result;
            foreach (var t in ClassMap.KnownTypes.ToList())
            {
                var m = ClassMap.Get(t);
                if (!m.IsMapped) continue;
                foreach (var mm in m.Members.Where(x => x.IsReference && x.MemberType.IsInstanceOfType(target) && (x.Property == null || x.Property.DeclaringType == t || !ClassMap.Get(x.Property.DeclaringType).IsMapped)))
                    foreach (var o in GetObjectsInternal(t, new BinaryOperator(mm.Name, target), null, 0, false, true))
                        if (!result.Contains(o) && o.GetType() == t || !result.Contains(o)) result.Add(o);
            }
            return result;
        }

        /// <summary>Parses criteria (the project passes the session along).</summary>
        public CriteriaOperator ParseCriteria(string criteria, params object[] parameters) { return CriteriaOperator.Parse(criteria, parameters); }

        // ---------------------------------------------------------------- changes

        public virtual void Save(object obj)
        {
            var pb = obj as PersistentBase;
            if (pb == null) return;
            MarkModified(pb);
            if (!(this is UnitOfWork) && !explicitTransaction && !IsObjectsSaving) CommitChanges();
        }

        public void Save(ICollection objects) { foreach (var o in objects) Save(o); }

        public virtual void Delete(object obj)
        {
            var pb = obj as PersistentBase;
            if (pb == null || pb.isDeleted) return;
            pb.CallOnDeleting();
            var map = ClassMap.Get(pb.GetType());
            // aggregated parts go with the owner; other children lose their reference
            foreach (var cm in map.Collections.Select(c => map.FindCollection(c.Name)))
            {
                var coll = pb.GetCollection(cm.Name, null);
                var items = coll.Cast<object>().ToList();
                if (cm.Aggregated) foreach (var child in items) Delete(child);
                else if (cm.BackReference != null) { foreach (PersistentBase child in items) if (ReferenceEquals(cm.BackReference.Get(child), pb)) cm.BackReference.Set(child, null); }
                else if (cm.OtherEnd != null) coll.ClearInternal();
            }
            foreach (var mm in map.Members.Where(x => x.IsReference && x.Aggregated))
                if (mm.Get(pb) is PersistentBase part) Delete(part);
            foreach (var mm in map.Members.Where(x => x.IsReference && x.Association != null))
                if (mm.Get(pb) is PersistentBase owner) FindAssociationCollection(owner, mm)?.RemoveInternal(pb);
            pb.isDeleted = true;
            pb.gcRecord = new Random().Next(1, int.MaxValue);
            MarkModified(pb);
            pb.CallOnDeleted();
            pb.RaiseChanged(ObjectChangeReason.Deleted);
            if (!(this is UnitOfWork) && !explicitTransaction && !IsObjectsSaving) CommitChanges();
        }

        public void Delete(ICollection objects) { foreach (var o in objects.Cast<object>().ToList()) Delete(o); }

        public void BeginTransaction() { explicitTransaction = true; }
        public virtual void CommitTransaction() { explicitTransaction = false; CommitChanges(); }
        public virtual void RollbackTransaction() { explicitTransaction = false; Rollback(); }
        /// <summary>
        /// This stub commits at once and then clears the lists of changed objects and link changes.
        /// XPO's FlushChanges sends the changes without committing the transaction, so a later
        /// rollback can still undo them.
        /// </summary>
        public void FlushChanges() { CommitChanges(); }

        /// <summary>Writes all new, changed and deleted objects in one database transaction.</summary>
        public virtual void CommitChanges()
        {
            if (IsObjectsSaving) return;
            IsObjectsSaving = true;
            var done = new List<PersistentBase>();
            try
            {
                // OnSaving may change or create further objects: repeat until nothing new comes
                var savingCalled = new HashSet<PersistentBase>();
                bool more = true;
                while (more)
                {
                    more = false;
                    foreach (var o in changed.ToList())
                    {
                        if (savingCalled.Contains(o) || o.isDeleted) continue;
                        savingCalled.Add(o);
                        if (o is DevExpress.Persistent.BaseImpl.BaseObject bo && bo.Oid == Guid.Empty) bo.Oid = Guid.NewGuid();
                        o.CallOnSaving();
                        more = true;
                    }
                }
                var work = changed.ToList();
                if (work.Count == 0 && !linkChanges.Any()) return;
                var audit = AuditItems(work);
                using (var c = Layer.Open())
                using (var tx = c.BeginTransaction())
                {
                    foreach (var o in work.OrderBy(x => ClassMap.Get(x.GetType()).KeyKind == KeyKind.AutoInt ? 0 : 1))
                    {
                        if (o.isDeleted && o.isNew) continue;
                        if (o.isDeleted) WriteDelete(c, tx, o);
                        else if (o.isNew) WriteInsert(c, tx, o);
                        else WriteUpdate(c, tx, o);
                    }
                    WriteLinks(c, tx);
                    work.AddRange(WriteAudit(c, tx, audit));
                    tx.Commit();
                }
                foreach (var o in work)
                {
                    if (o.isDeleted) RemoveFromIdentity(o);
                    else { o.isNew = false; AddToIdentity(o); }
                    done.Add(o);
                }
                changed.Clear(); changedSet.Clear(); linkChanges.Clear();
            }
            finally { IsObjectsSaving = false; }
            foreach (var o in done) if (!o.isDeleted) o.CallOnSaved();
            AfterCommitTransaction?.Invoke(this, EventArgs.Empty);
        }

        private void RemoveFromIdentity(PersistentBase o)
        {
            var m = ClassMap.Get(o.GetType());
            object k = KeyValueOf(o);
            if (k != null) identity.Remove(IdentityKey(m, NormalizeKey(k, m.Key.MemberType)));
        }

        /// <summary>Inserts one row per table of the object's class, the root first.</summary>
        private void WriteInsert(DbConnection c, DbTransaction tx, PersistentBase o)
        {
            var map = ClassMap.Get(o.GetType());
            var root = map.Root;
            if (map.KeyKind != KeyKind.AutoInt)
            {
                object k = KeyValueOf(o);
                if (map.KeyKind == KeyKind.Guid && (k == null || (Guid)k == Guid.Empty)) { k = Guid.NewGuid(); map.Key.Set(o, k); }
            }
            foreach (var level in map.Levels)
            {
                var cols = new List<string>(); var args = new List<object>();
                if (level != root || map.KeyKind != KeyKind.AutoInt) { cols.Add(map.KeyColumn); args.Add(ToDbKey(KeyValueOf(o))); }
                foreach (var mm in map.MembersIn(level)) { cols.Add(mm.Column); args.Add(ToDb(mm, mm.Get(o))); }
                if (level == root && root.HasObjectType) { cols.Add("ObjectType"); args.Add(Layer.GetTypeId(o.GetType())); }
                if (level == root && root.HasGCRecord) { cols.Add("OptimisticLockField"); args.Add(0); }
                string sql = "INSERT INTO " + Sql.Q(level.TableName) + " (" + string.Join(", ", cols.Select(Sql.Q)) + ") VALUES (" + string.Join(", ", args.Select((x, i) => "@p" + i)) + ")";
                using (var cmd = Sql.Command(c, tx, sql, args)) cmd.ExecuteNonQuery();
                if (level == root && map.KeyKind == KeyKind.AutoInt)
                    using (var cmd = Sql.Command(c, tx, "SELECT LAST_INSERT_ID()", null))
                        map.Key.Set(o, Convert.ChangeType(cmd.ExecuteScalar(), map.Key.MemberType, CultureInfo.InvariantCulture));
            }
            o.lockField = 0;
        }

        /// <summary>Updates the object's row in each table of its class (a missing row of a derived table is added).</summary>
        private void WriteUpdate(DbConnection c, DbTransaction tx, PersistentBase o)
        {
            var map = ClassMap.Get(o.GetType());
            var root = map.Root;
            object key = ToDbKey(KeyValueOf(o));
            foreach (var level in map.Levels)
            {
                var cols = new List<string>(); var args = new List<object>();
                foreach (var mm in map.MembersIn(level)) { cols.Add(mm.Column); args.Add(ToDb(mm, mm.Get(o))); }
                if (level == root && root.HasGCRecord) { cols.Add("OptimisticLockField"); args.Add(o.lockField + 1); cols.Add("GCRecord"); args.Add(o.gcRecord); }
                int n = 1;
                if (cols.Count > 0)
                {
                    string sql = "UPDATE " + Sql.Q(level.TableName) + " SET " + string.Join(", ", cols.Select((x, i) => Sql.Q(x) + " = @p" + i)) + " WHERE " + Sql.Q(map.KeyColumn) + " = @p" + args.Count;
                    using (var cmd = Sql.Command(c, tx, sql, args.Concat(new[] { key }).ToList())) n = cmd.ExecuteNonQuery();
                }
                else if (level != root)
                    using (var cmd = Sql.Command(c, tx, "SELECT COUNT(*) FROM " + Sql.Q(level.TableName) + " WHERE " + Sql.Q(map.KeyColumn) + " = @p0", new[] { key }))
                        n = Convert.ToInt32(cmd.ExecuteScalar());
                if (n == 0 && level != root)
                {
                    cols.Insert(0, map.KeyColumn); args.Insert(0, key);
                    string sql = "INSERT INTO " + Sql.Q(level.TableName) + " (" + string.Join(", ", cols.Select(Sql.Q)) + ") VALUES (" + string.Join(", ", args.Select((x, i) => "@p" + i)) + ")";
                    using (var cmd = Sql.Command(c, tx, sql, args)) cmd.ExecuteNonQuery();
                }
            }
            if (root.HasGCRecord) o.lockField++;
        }

        /// <summary>Marks the object deleted (GCRecord), or removes its rows from each table, the most derived first.</summary>
        private void WriteDelete(DbConnection c, DbTransaction tx, PersistentBase o)
        {
            var map = ClassMap.Get(o.GetType());
            if (map.DeferredDeletion)
            {
                WriteUpdate(c, tx, o);
                return;
            }
            foreach (var level in Enumerable.Reverse(map.Levels))
                using (var cmd = Sql.Command(c, tx, "DELETE FROM " + Sql.Q(level.TableName) + " WHERE " + Sql.Q(map.KeyColumn) + " = @p0", new object[] { ToDbKey(KeyValueOf(o)) }))
                    cmd.ExecuteNonQuery();
        }

        // ---------------------------------------------------------------- many-to-many links

        private readonly List<Tuple<CollectionMap, PersistentBase, PersistentBase, bool>> linkChanges = new List<Tuple<CollectionMap, PersistentBase, PersistentBase, bool>>();

        internal void LinkChanged(CollectionMap cm, PersistentBase owner, PersistentBase item, bool added)
        {
            linkChanges.Add(Tuple.Create(cm, owner, item, added));
            // the other end, when loaded, follows
            var other = item.collections != null && cm.OtherEnd != null && item.collections.ContainsKey(cm.OtherEnd.Name) ? item.collections[cm.OtherEnd.Name] : null;
            if (other != null) { if (added) other.AddInternal(owner); else other.RemoveInternal(owner); }
            MarkModified(owner);
        }

        private void WriteLinks(DbConnection c, DbTransaction tx)
        {
            foreach (var l in linkChanges)
            {
                var cm = l.Item1;
                string a = cm.LinkColumn, b = cm.OtherEnd.LinkColumn;
                object ka = ToDbKey(KeyValueOf(l.Item2)), kb = ToDbKey(KeyValueOf(l.Item3));
                if (l.Item4)
                    using (var cmd = Sql.Command(c, tx, "INSERT INTO " + Sql.Q(cm.LinkTable) + " (`Oid`, " + Sql.Q(a) + ", " + Sql.Q(b) + ", `OptimisticLockField`) VALUES (@p0, @p1, @p2, 0)", new[] { Guid.NewGuid().ToString(), ka, kb }))
                        cmd.ExecuteNonQuery();
                else
                    using (var cmd = Sql.Command(c, tx, "DELETE FROM " + Sql.Q(cm.LinkTable) + " WHERE " + Sql.Q(a) + " = @p0 AND " + Sql.Q(b) + " = @p1", new[] { ka, kb }))
                        cmd.ExecuteNonQuery();
            }
        }

        /// <summary>The members of an association collection as stored (plus the session's new ones).</summary>
        internal List<object> LoadAssociation(PersistentBase owner, CollectionMap cm)
        {
            var result = new List<object>();
            if (cm.BackReference != null)
            {
                if (!owner.isNew)
                    result.AddRange(GetObjectsInternal(cm.ElementType, new BinaryOperator(cm.BackReference.Name, owner), null, 0, false, true)
                        .Where(o => ReferenceEquals(cm.BackReference.Get(o), owner)));
                result.AddRange(changed.Where(o => o.isNew && !o.isDeleted && cm.ElementType.IsInstanceOfType(o) && ReferenceEquals(cm.BackReference.Get(o), owner) && !result.Contains(o)));
                result.RemoveAll(o => ((PersistentBase)o).isDeleted);
            }
            else if (!owner.isNew)
            {
                string a = cm.LinkColumn, b = cm.OtherEnd.LinkColumn;
                var keys = new List<object>();
                using (var c = Layer.Open())
                using (var cmd = Sql.Command(c, null, "SELECT " + Sql.Q(b) + " FROM " + Sql.Q(cm.LinkTable) + " WHERE " + Sql.Q(a) + " = @p0 AND `GCRecord` IS NULL", new[] { ToDbKey(KeyValueOf(owner)) }))
                using (var r = cmd.ExecuteReader()) while (r.Read()) if (!r.IsDBNull(0)) keys.Add(r.GetValue(0));
                foreach (var k in keys) { var o = GetObjectByKey(cm.ElementType, k); if (o != null && !((PersistentBase)o).isDeleted) result.Add(o); }
            }
            return result;
        }

        // ---------------------------------------------------------------- rollback / reload

        /// <summary>Drops the changes: new objects are forgotten, changed and deleted ones read again.</summary>
        public virtual void Rollback()
        {
            var work = changed.ToList();
            changed.Clear(); changedSet.Clear(); linkChanges.Clear(); auditOriginals.Clear();
            foreach (var o in work)
            {
                if (o.isNew) { RemoveFromIdentity(o); continue; }
                Reload(o);
            }
            foreach (var o in identity.Values.ToList()) if (o.collections != null) foreach (var c in o.collections.Values) c.Invalidate();
        }

        public void Reload(object obj)
        {
            var o = obj as PersistentBase;
            if (o == null || o.isNew) return;
            var map = ClassMap.Get(o.GetType());
            loadingDepth++;
            try
            {
                var row = QueryRows(map, Sql.Q(map.Root.TableName) + "." + Sql.Q(map.KeyColumn) + " = @p0", new[] { ToDbKey(KeyValueOf(o)) }, true).FirstOrDefault();
                if (row != null)
                {
                    o.loading = true;
                    ApplyValues(o, map, row.Item2, false);
                    ResolveReferences(new List<RawRow> { new RawRow { Obj = o, Map = map, Values = row.Item2 } });
                    o.loading = false;
                }
            }
            finally { loadingDepth--; }
            if (o.collections != null) foreach (var c in o.collections.Values) c.Invalidate();
            changed.Remove(o); changedSet.Remove(o);
            o.RaiseChanged(ObjectChangeReason.Reset);
        }

        /// <summary>Reads the values of all loaded objects again (after dropping the changes).</summary>
        public void RefreshAll()
        {
            Rollback();
            var raws = new List<RawRow>();
            loadingDepth++;
            try
            {
                foreach (var group in identity.Values.Distinct().GroupBy(o => ClassMap.Get(o.GetType())).ToList())
                {
                    var m = group.Key;
                    if (m.Levels.Count == 0 || m.Key == null) continue;
                    var root = m.Root;
                    var byKey = group.ToDictionary(o => IdentityKey(root, NormalizeKey(KeyValueOf(o), root.Key.MemberType)));
                    var keys = group.Select(o => ToDbKey(KeyValueOf(o))).ToList();
                    for (int i = 0; i < keys.Count; i += 500)
                    {
                        var chunk = keys.Skip(i).Take(500).ToList();
                        string where = Sql.Q(root.TableName) + "." + Sql.Q(m.KeyColumn) + " IN (" + string.Join(",", chunk.Select((k, j) => "@p" + j)) + ")";
                        foreach (var row in QueryRows(m, where, chunk, true))
                        {
                            var values = row.Item2;
                            PersistentBase o;
                            if (!byKey.TryGetValue(IdentityKey(root, NormalizeKey(values[V(root.TableName, m.KeyColumn)], root.Key.MemberType)), out o)) continue;
                            o.loading = true;
                            ApplyValues(o, m, values, false);
                            raws.Add(new RawRow { Obj = o, Map = m, Values = values });
                        }
                    }
                }
                ResolveReferences(raws);
            }
            finally { loadingDepth--; foreach (var raw in raws) raw.Obj.loading = false; }
            foreach (var raw in raws)
            {
                if (raw.Obj.collections != null) foreach (var c in raw.Obj.collections.Values) c.Invalidate();
                raw.Obj.RaiseChanged(ObjectChangeReason.Reset);
            }
        }

        /// <summary>Forgets all loaded objects so later queries read fresh rows.</summary>
        public void DropIdentityMap() { identity.Clear(); }

        // ---------------------------------------------------------------- SQL pass-through

        public SelectedData ExecuteQuery(string sql) { return ExecuteQuery(sql, null); }
        public SelectedData ExecuteQuery(string sql, object[] parameterValues)
        {
            var rows = new List<SelectStatementResultRow>();
            using (var c = Layer.Open())
            using (var cmd = Sql.Command(c, null, sql, parameterValues))
            using (var r = cmd.ExecuteReader())
            {
                var sets = new List<SelectStatementResult>();
                do
                {
                    rows = new List<SelectStatementResultRow>();
                    while (r.Read())
                    {
                        var vals = new object[r.FieldCount];
                        for (int i = 0; i < vals.Length; i++) vals[i] = r.IsDBNull(i) ? null : r.GetValue(i);
                        rows.Add(new SelectStatementResultRow(vals));
                    }
                    sets.Add(new SelectStatementResult(rows.ToArray()));
                } while (r.NextResult());
                return new SelectedData(sets.ToArray());
            }
        }

        public int ExecuteNonQuery(string sql) { return ExecuteNonQuery(sql, null); }
        public int ExecuteNonQuery(string sql, object[] parameterValues)
        {
            using (var c = Layer.Open())
            {
                // the project's SQL is written for SQL Server and PostgreSQL, where "Name" is a quoted name (ANSI quotes)
                if (sql.Contains("\"")) using (var mode = Sql.Command(c, null, "SET SESSION sql_mode = CONCAT(@@sql_mode, ',ANSI_QUOTES')", null)) mode.ExecuteNonQuery();
                using (var cmd = Sql.Command(c, null, sql, parameterValues))
                    return cmd.ExecuteNonQuery();
            }
        }

        public object ExecuteScalar(string sql) { return ExecuteScalar(sql, null); }
        public object ExecuteScalar(string sql, object[] parameterValues)
        {
            using (var c = Layer.Open())
            using (var cmd = Sql.Command(c, null, sql, parameterValues))
            {
                object v = cmd.ExecuteScalar();
                return v is DBNull ? null : v;
            }
        }

        /// <summary>Creates the missing tables and columns of the given classes.</summary>
        public void UpdateSchema(params Type[] types) { Schema.Update(Layer, types); }

        public virtual void Dispose() { IsConnected = false; connection?.Dispose(); connection = null; }
    }

    /// <summary>A session whose changes are written only at CommitChanges.</summary>
    public class UnitOfWork : Session
    {
        public UnitOfWork() { }
        public UnitOfWork(IDataLayer layer) : base(layer) { }
        public override void CommitTransaction() { CommitChanges(); }
        public override void RollbackTransaction() { Rollback(); }
    }

    /// <summary>Parses criteria in the context of a session (the project's helper calls).</summary>
    public static class XpoObjectInCriteriaProcessingHelper
    {
        public static CriteriaOperator ParseCriteria(Session session, string criteria, params object[] parameters) { return CriteriaOperator.Parse(criteria, parameters); }
    }
}
