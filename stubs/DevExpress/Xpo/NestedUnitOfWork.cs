// Stand-in for the vendor ORM's nested unit of work (DevExpress.Xpo.NestedUnitOfWork): a unit of work
// inside another session. Its objects are copies of the parent's objects (with the parent's unsaved
// values); its CommitChanges writes nothing to the database but hands the new, changed and deleted
// objects to the parent, which stores them at its own commit. Rollback copies the parent's values again.
// Objects the nested unit reads by query come from the database; once asked for through GetNestedObject
// (XPObjectSpace.GetObject) they take the parent's values. Written from the project's callers
// (XPObjectSpace.CreateNestedObjectSpace, 005 ZoomListViewVC).
using System;
using System.Collections.Generic;
using System.Linq;

namespace DevExpress.Xpo
{
    public partial class Session
    {
        /// <summary>Runs an action while the session counts as loading (no change tracking, no AfterConstruction).</summary>
        internal void WhileLoading(Action action)
        {
            loadingDepth++;
            try { action(); } finally { loadingDepth--; }
        }

        /// <summary>The object of this session's identity map or new objects for a class and key, or null.</summary>
        internal PersistentBase FindLoaded(Type type, object key)
        {
            var map = ClassMap.Get(type);
            if (map.Key == null || key == null) return null;
            object k = NormalizeKey(key, map.Root.Key?.MemberType ?? map.Key.MemberType);
            PersistentBase o;
            if (identity.TryGetValue(IdentityKey(map, k), out o)) return o;
            return changed.FirstOrDefault(x => x.isNew && type.IsInstanceOfType(x) && Equals(NormalizeKey(KeyValueOf(x), map.Key.MemberType), k));
        }

        internal void PutInIdentity(PersistentBase o) { AddToIdentity(o); }
        internal List<PersistentBase> ChangedObjects => changed.ToList();
        internal void ForgetChanges() { changed.Clear(); changedSet.Clear(); linkChanges.Clear(); }
        internal void InvalidateCollections()
        {
            foreach (var o in identity.Values.Concat(changed).Distinct().ToList())
                if (o.collections != null) foreach (var c in o.collections.Values) c.Invalidate();
        }
    }

    public class NestedUnitOfWork : UnitOfWork
    {
        // nested copy -> the parent's object it stands for
        private readonly Dictionary<PersistentBase, PersistentBase> parentOf = new Dictionary<PersistentBase, PersistentBase>();

        public NestedUnitOfWork(Session parent) : base(parent.DataLayer) { Parent = parent; }

        public Session Parent { get; private set; }

        /// <summary>This unit's copy of one of the parent's objects (made on first use from the parent's current values).</summary>
        public object GetNestedObject(object parentObject)
        {
            var p = parentObject as PersistentBase;
            if (p == null || !ReferenceEquals(p.Session, Parent)) return parentObject;
            if (!ClassMap.Get(p.GetType()).IsMapped) return parentObject;
            var existing = parentOf.FirstOrDefault(kv => ReferenceEquals(kv.Value, p)).Key;
            if (existing != null) return existing;
            existing = FindLoaded(p.GetType(), KeyValueOf(p));
            if (existing != null)
            {
                // read by a query of this unit (database values): take the parent's values unless changed here
                parentOf[existing] = p;
                if (!ChangedObjects.Contains(existing))
                    WhileLoading(() => { existing.loading = true; CopyMembers(p, existing, o => GetNestedObject(o)); existing.loading = false; });
                return existing;
            }
            PersistentBase copy = null;
            WhileLoading(() =>
            {
                copy = (PersistentBase)Activator.CreateInstance(p.GetType(), new object[] { this });
                copy.loading = true;
                copy.isNew = false;
                var map = ClassMap.Get(p.GetType());
                map.Key.Set(copy, map.Key.Get(p));
                copy.gcRecord = p.gcRecord; copy.lockField = p.lockField; copy.isDeleted = p.isDeleted;
                PutInIdentity(copy);
                parentOf[copy] = p;
                CopyMembers(p, copy, o => GetNestedObject(o));
                copy.loading = false;
            });
            return copy;
        }

        /// <summary>Hands the new, changed and deleted objects to the parent session (nothing is written to the database).</summary>
        public override void CommitChanges()
        {
            var work = ChangedObjects;
            if (work.Count == 0) return;
            foreach (var o in work.Where(x => !x.isDeleted)) ToParent(o);
            foreach (var o in work.Where(x => x.isDeleted))
            {
                PersistentBase p;
                if (parentOf.TryGetValue(o, out p) || (p = (PersistentBase)(o.isNew ? null : Parent.GetObjectByKey(o.GetType(), KeyValueOf(o)))) != null)
                    Parent.Delete(p);
            }
            ForgetChanges();
            foreach (var o in work.Where(x => !x.isDeleted)) o.isNew = false;
            Parent.InvalidateCollections();
        }

        /// <summary>Drops this unit's changes: new objects are forgotten, the others take the parent's values again.</summary>
        public override void Rollback()
        {
            var work = ChangedObjects;
            ForgetChanges();
            foreach (var o in work)
            {
                PersistentBase p;
                if (!parentOf.TryGetValue(o, out p)) { if (!o.isNew) Reload(o); continue; }
                WhileLoading(() =>
                {
                    o.loading = true;
                    o.isDeleted = p.isDeleted; o.gcRecord = p.gcRecord;
                    CopyMembers(p, o, x => GetNestedObject(x));
                    o.loading = false;
                });
                o.RaiseChanged(ObjectChangeReason.Reset);
            }
            InvalidateCollections();
        }

        /// <summary>The parent's object for a nested one, created in the parent (as new) when it has none; values copied over.</summary>
        private PersistentBase ToParent(PersistentBase o)
        {
            PersistentBase p;
            if (parentOf.TryGetValue(o, out p) && !ChangedObjects.Contains(o)) return p;
            var map = ClassMap.Get(o.GetType());
            if (p == null)
            {
                p = Parent.FindLoaded(o.GetType(), KeyValueOf(o));
                if (p == null && !o.isNew) p = (PersistentBase)Parent.GetObjectByKey(o.GetType(), KeyValueOf(o));
                if (p == null)
                {
                    Parent.WhileLoading(() =>
                    {
                        p = (PersistentBase)Activator.CreateInstance(o.GetType(), new object[] { Parent });
                        map.Key.Set(p, map.Key.Get(o));
                    });
                    p.loading = false;
                    Parent.RegisterNew(p);
                }
            }
            parentOf[o] = p;
            var target = p;
            Parent.WhileLoading(() =>
            {
                target.loading = true;
                CopyMembers(o, target, x => x is PersistentBase r && ReferenceEquals(r.Session, this) ? ToParentReference(r) : x);
                target.loading = false;
            });
            Parent.OnObjectChanged(p, null, null, null);
            return p;
        }

        private PersistentBase ToParentReference(PersistentBase r)
        {
            PersistentBase p;
            if (parentOf.TryGetValue(r, out p)) return p;
            if (r.isNew) return ToParent(r);
            return (PersistentBase)Parent.GetObjectByKey(r.GetType(), KeyValueOf(r));
        }

        private static void CopyMembers(PersistentBase from, PersistentBase to, Func<object, object> mapReference)
        {
            foreach (var mm in ClassMap.Get(from.GetType()).Members)
            {
                if (mm.ReadOnly) continue;
                object v = mm.Get(from);
                if (mm.IsReference) v = mapReference(v);
                try { mm.Set(to, v); }
                catch (Exception e) { System.Diagnostics.Trace.WriteLine("XPO stand-in: nested copy of " + mm.Name + ": " + e.Message); }
            }
        }
    }
}
