// Stand-in for the vendor ORM (DevExpress.Xpo), the audit trail part: while an application with the
// audit trail module runs (AuditTrailService.Enabled), the session of an object space (the unit of
// work of an XPObjectSpace; not one the code makes itself) remembers the first old value of each
// changed property of a stored object and, in the transaction that writes the objects, stores one
// AuditDataItemPersistent per change (ObjectCreated, ObjectChanged with old and new value,
// ObjectDeleted) with the time and the signed-in user, unless a SaveAuditTrailData handler marks the
// save handled.
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Globalization;
using System.Linq;
using DevExpress.Persistent.AuditTrail;
using DevExpress.Persistent.BaseImpl;

namespace DevExpress.Xpo
{
    public partial class Session
    {
        /// <summary>Set for the unit of work of an object space: its saves are audited.</summary>
        internal bool Audited;
        private bool Auditing => Audited && AuditTrailService.Instance.Enabled;
        private readonly Dictionary<PersistentBase, Dictionary<string, object>> auditOriginals = new Dictionary<PersistentBase, Dictionary<string, object>>();

        private void RememberOriginal(PersistentBase o, string propertyName, object oldValue)
        {
            if (!Auditing || o.isNew || propertyName == null || o is AuditDataItemPersistent) return;
            if (!auditOriginals.TryGetValue(o, out var values)) auditOriginals[o] = values = new Dictionary<string, object>();
            if (!values.ContainsKey(propertyName)) values[propertyName] = oldValue;
        }

        /// <summary>The recorded changes of the objects about to be written.</summary>
        private List<object> AuditItems(List<PersistentBase> work)
        {
            var items = new List<object>();
            if (!Auditing) return items;
            foreach (var o in work)
            {
                if (o is AuditDataItemPersistent || (o.isNew && o.isDeleted)) continue;
                if (o.isDeleted) items.Add(new AuditDataItem(o, null, null, null, "ObjectDeleted"));
                else if (o.isNew) items.Add(new AuditDataItem(o, null, null, null, "ObjectCreated"));
                else if (auditOriginals.TryGetValue(o, out var values))
                {
                    var map = ClassMap.Get(o.GetType());
                    foreach (var v in values)
                    {
                        var mm = map.Members.FirstOrDefault(x => x.Name == v.Key);
                        if (mm == null) continue;
                        object now = mm.Get(o);
                        if (!Equals(now, v.Value)) items.Add(new AuditDataItem(o, v.Key, v.Value, now, "ObjectChanged"));
                    }
                }
            }
            auditOriginals.Clear();
            return items;
        }

        /// <summary>Stores the recorded changes in the transaction of the save; returns the stored records.</summary>
        private List<PersistentBase> WriteAudit(DbConnection c, DbTransaction tx, List<object> items)
        {
            var written = new List<PersistentBase>();
            if (items.Count == 0 || !AuditTrailService.Instance.OnSaveAuditTrailData(this, items)) return written;
            string user = DevExpress.ExpressApp.SecuritySystem.CurrentUserName;
            DateTime now = DateTime.Now;
            foreach (AuditDataItem item in items)
            {
                var record = new AuditDataItemPersistent(this)
                {
                    ModifiedOn = now,
                    UserName = user,
                    OperationType = item.OperationType,
                    PropertyName = item.PropertyName,
                    OldValue = Convert.ToString(item.OldValue, CultureInfo.CurrentCulture),
                    NewValue = Convert.ToString(item.NewValue, CultureInfo.CurrentCulture),
                    AuditedObjectType = item.AuditObject.GetType().FullName,
                    AuditedObjectKey = Convert.ToString(KeyValueOf((PersistentBase)item.AuditObject)),
                    Description = item.OperationType + (item.PropertyName == null ? "" : " " + item.PropertyName),
                };
                WriteInsert(c, tx, record);
                written.Add(record);
            }
            return written;
        }
    }
}
