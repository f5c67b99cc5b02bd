// Stand-in for the vendor ORM (DevExpress.Xpo) persistent base classes: PersistentBase,
// XPBaseObject, XPCustomObject, XPObject, XPLiteObject, and DevExpress.Persistent.BaseImpl.BaseObject.
// Only the members the project's classes call. Written from the project's callers only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.Data.Filtering;

namespace DevExpress.Xpo
{
    public enum ObjectChangeReason { PropertyChanged, Reset, Saved, Deleted }

    public class ObjectChangeEventArgs : EventArgs
    {
        public ObjectChangeEventArgs(object obj, string propertyName, object oldValue, object newValue, ObjectChangeReason reason = ObjectChangeReason.PropertyChanged)
        { Object = obj; PropertyName = propertyName; OldValue = oldValue; NewValue = newValue; Reason = reason; }
        public object Object { get; }
        public string PropertyName { get; }
        public object OldValue { get; }
        public object NewValue { get; }
        public ObjectChangeReason Reason { get; }
    }

    public delegate void ObjectChangeEventHandler(object sender, ObjectChangeEventArgs e);

    /// <summary>An object with a session and a key.</summary>
    public interface IXPSimpleObject
    {
        Session Session { get; }
    }

    /// <summary>A persistent object: created with new T(session), stored by the session.</summary>
    public abstract class PersistentBase : IXPSimpleObject, INotifyPropertyChanged, IComparable
    {
        /// <summary>Objects are ordered by their keys, as a query ordered by a reference is in the database.</summary>
        public int CompareTo(object other)
        {
            return System.Collections.Comparer.Default.Compare(DevExpress.Xpo.Session.KeyValueOf(this), other is PersistentBase o ? DevExpress.Xpo.Session.KeyValueOf(o) : other);
        }

        internal int? gcRecord;
        internal int lockField;
        internal bool isNew, isDeleted, loading;
        internal Dictionary<string, XPBaseCollection> collections;

        protected PersistentBase() : this(Session.DefaultSession) { }

        protected PersistentBase(Session session)
        {
            Session = session ?? Session.DefaultSession;
            if (Session.IsObjectsLoading) { loading = true; return; }
            isNew = true;
            Session.RegisterNew(this);
            AfterConstruction();
        }

        public Session Session { get; private set; }
        public event ObjectChangeEventHandler Changed;
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>Called once when a new object is created (not when one is loaded).</summary>
        public virtual void AfterConstruction() { }

        /// <summary>True while the object's values are being read from the database.</summary>
        protected bool IsLoading => loading || (Session != null && Session.IsObjectsLoading);
        protected bool IsSaving => Session != null && Session.IsObjectsSaving;
        public bool IsDeleted => isDeleted;

        /// <summary>The object itself (criteria "This").</summary>
        public object This => this;

        protected virtual void OnSaving() { }
        protected virtual void OnSaved() { }
        protected virtual void OnDeleting() { }
        protected virtual void OnDeleted() { }
        protected virtual void OnLoaded() { }
        internal void CallOnSaving() { OnSaving(); }
        internal void CallOnSaved() { OnSaved(); }
        internal void CallOnDeleting() { OnDeleting(); }
        internal void CallOnDeleted() { OnDeleted(); }
        internal void CallOnLoaded() { OnLoaded(); }

        /// <summary>Sets the backing field and reports the change; returns whether it changed.</summary>
        protected bool SetPropertyValue<T>(string propertyName, ref T propertyValueHolder, T newValue)
        {
            if (EqualityComparer<T>.Default.Equals(propertyValueHolder, newValue)) return false;
            T old = propertyValueHolder;
            propertyValueHolder = newValue;
            if (!IsLoading) OnChanged(propertyName, old, newValue);
            return true;
        }

        protected bool SetPropertyValue(string propertyName, ref object propertyValueHolder, object newValue)
        {
            return SetPropertyValue<object>(propertyName, ref propertyValueHolder, newValue);
        }

        /// <summary>Values of properties kept by the object itself (SetPropertyValue(name, value) / GetPropertyValue(name)).</summary>
        private Dictionary<string, object> propertyValues;

        /// <summary>Keeps the value of a property without a backing field and reports the change.</summary>
        protected bool SetPropertyValue<T>(string propertyName, T newValue)
        {
            if (propertyValues == null) propertyValues = new Dictionary<string, object>();
            object old;
            propertyValues.TryGetValue(propertyName, out old);
            if (Equals(old, newValue)) return false;
            propertyValues[propertyName] = newValue;
            if (!IsLoading) OnChanged(propertyName, old, newValue);
            return true;
        }

        /// <summary>The value kept by SetPropertyValue(name, value) (the type's default until set).</summary>
        protected object GetPropertyValue(string propertyName)
        {
            object v = null;
            if (propertyValues != null) propertyValues.TryGetValue(propertyName, out v);
            return v;
        }
        protected T GetPropertyValue<T>(string propertyName) { object v = GetPropertyValue(propertyName); return v == null ? default(T) : (T)v; }

        /// <summary>The value of the class's [DefaultProperty] as text, else the type name.</summary>
        public override string ToString()
        {
            var dp = (DefaultPropertyAttribute)GetType().GetCustomAttributes(typeof(DefaultPropertyAttribute), true).FirstOrDefault();
            var p = dp == null || string.IsNullOrEmpty(dp.Name) ? null : GetType().GetProperty(dp.Name);
            if (p == null) return GetType().FullName;
            return Convert.ToString(p.GetValue(this, null), System.Globalization.CultureInfo.CurrentCulture) ?? "";
        }

        public object GetMemberValue(string propertyName)
        {
            if (propertyName == "GCRecord") return gcRecord;
            if (propertyName == "OptimisticLockField") return lockField;
            return CriteriaEvaluator.GetPath(this, propertyName);
        }

        public void SetMemberValue(string propertyName, object newValue)
        {
            if (propertyName == "GCRecord") { gcRecord = newValue == null ? null : Convert.ToInt32(newValue); isDeleted = gcRecord != null; Session.MarkModified(this); return; }
            var p = GetType().GetProperty(propertyName);
            if (p != null) { p.SetValue(this, newValue, null); return; }
            var f = GetType().GetField(propertyName);
            if (f != null) { object old = f.GetValue(this); f.SetValue(this, newValue); OnChanged(propertyName, old, newValue); }
        }

        /// <summary>Reports a change of a property: the session stores the object at the next commit.</summary>
        protected virtual void OnChanged(string propertyName, object oldValue, object newValue)
        {
            if (IsLoading) return;
            Session?.OnObjectChanged(this, propertyName, oldValue, newValue);
            Changed?.Invoke(this, new ObjectChangeEventArgs(this, propertyName, oldValue, newValue));
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        protected void OnChanged(string propertyName) { OnChanged(propertyName, null, null); }
        protected void OnChanged() { OnChanged(null, null, null); }

        /// <summary>The association collection of the named property (loaded on first use).</summary>
        protected XPCollection<T> GetCollection<T>(string propertyName) where T : class
        {
            return (XPCollection<T>)GetCollection(propertyName, typeof(T));
        }
        protected XPCollection GetCollection(string propertyName) { return (XPCollection)GetCollection(propertyName, null); }

        internal XPBaseCollection GetCollection(string propertyName, Type elementType)
        {
            if (collections == null) collections = new Dictionary<string, XPBaseCollection>();
            XPBaseCollection c;
            if (!collections.TryGetValue(propertyName, out c))
            {
                var cm = ClassMap.Get(GetType()).FindCollection(propertyName);
                if (cm == null) throw new InvalidOperationException("No association collection " + GetType().Name + "." + propertyName);
                c = elementType == null ? new XPCollection(Session, cm.ElementType) : (XPBaseCollection)Activator.CreateInstance(typeof(XPCollection<>).MakeGenericType(elementType), Session);
                c.AttachAssociation(this, cm);
                collections[propertyName] = c;
            }
            return c;
        }

        /// <summary>Stores the object (a plain Session writes at once; a UnitOfWork at CommitChanges).</summary>
        public virtual void Save() { Session.Save(this); }
        public virtual void Delete() { Session.Delete(this); }
        /// <summary>Reads the object's values again from the database.</summary>
        public virtual void Reload() { Session.Reload(this); }

        /// <summary>Evaluates a criteria expression on this object.</summary>
        public object Evaluate(CriteriaOperator expression) { return ReferenceEquals(expression, null) ? null : expression.Evaluate(this); }
        public object Evaluate(string expression) { return Evaluate(CriteriaOperator.Parse(expression)); }
        /// <summary>Evaluates the [PersistentAlias] expression of the named property.</summary>
        public object EvaluateAlias(string memberName)
        {
            var p = GetType().GetProperty(memberName);
            var pa = p == null ? null : (PersistentAliasAttribute)p.GetCustomAttributes(typeof(PersistentAliasAttribute), true).FirstOrDefault();
            if (pa == null) throw new InvalidOperationException("No PersistentAlias on " + GetType().Name + "." + memberName);
            return Evaluate(pa.AliasExpression);
        }

        internal void RaiseChanged(ObjectChangeReason reason)
        {
            Changed?.Invoke(this, new ObjectChangeEventArgs(this, null, null, null, reason));
        }
    }

    /// <summary>A calculated member: the expression is evaluated on the object by EvaluateAlias.</summary>
    [AttributeUsage(AttributeTargets.Property, Inherited = true)]
    public sealed class PersistentAliasAttribute : Attribute
    {
        public PersistentAliasAttribute(string aliasExpression) { AliasExpression = aliasExpression; }
        public string AliasExpression { get; }
    }

    public abstract class XPBaseObject : PersistentBase
    {
        protected XPBaseObject() { }
        protected XPBaseObject(Session session) : base(session) { }
    }

    /// <summary>Persistent object with GCRecord (deferred deletion) and OptimisticLockField.</summary>
    public abstract class XPCustomObject : XPBaseObject
    {
        protected XPCustomObject() { }
        protected XPCustomObject(Session session) : base(session) { }
    }

    /// <summary>Persistent object whose key is an auto-increment int Oid.</summary>
    public abstract class XPObject : XPCustomObject
    {
        private int oid = -1;
        protected XPObject() { }
        protected XPObject(Session session) : base(session) { }
        [Key(true)]
        public int Oid { get { return oid; } set { SetPropertyValue("Oid", ref oid, value); } }
    }

    /// <summary>Persistent object without GCRecord/OptimisticLockField; the key is the [Key] member.</summary>
    public abstract class XPLiteObject : XPBaseObject
    {
        protected XPLiteObject() { }
        protected XPLiteObject(Session session) : base(session) { }
    }

    /// <summary>The row of table XPObjectType (the class numbers of the ObjectType column).</summary>
    [NonPersistent]
    public class XPObjectType
    {
        public XPObjectType() { }
        public XPObjectType(Session session) { }
        public int Oid { get; set; }
        public string TypeName { get; set; }
        public string AssemblyName { get; set; }
    }
}

namespace DevExpress.Persistent.BaseImpl
{
    using DevExpress.Xpo;

    /// <summary>Persistent object whose key is a Guid Oid made when the object is created.</summary>
    public abstract class BaseObject : XPCustomObject
    {
        private Guid oid;
        protected BaseObject() { }
        protected BaseObject(Session session) : base(session) { }

        public override void AfterConstruction()
        {
            base.AfterConstruction();
            if (oid == Guid.Empty) oid = Guid.NewGuid();
        }

        [Key(true)]
        public Guid Oid { get { return oid; } set { SetPropertyValue("Oid", ref oid, value); } }
    }
}
