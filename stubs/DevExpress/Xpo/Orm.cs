// Stand-in for the vendor ORM (DevExpress.Xpo): persistent objects, sessions and units of work.
// First cut: objects are kept in memory by the session; storage in MariaDB follows.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using DevExpress.Data.Filtering;

namespace DevExpress.Xpo
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Property | AttributeTargets.Field, Inherited = true)]
    public sealed class NonPersistentAttribute : Attribute { }

    public interface IDataLayer : IDisposable { }

    public enum PersistentCriteriaEvaluationBehavior { BeforeTransaction, InTransaction }

    public abstract partial class PersistentBase
    {
        protected PersistentBase() { }
        protected PersistentBase(Session session) { Session = session; session?.Register(this); }
        public Session Session { get; private set; }
        public virtual void AfterConstruction() { }
    }

    public partial class Session : IDisposable
    {
        private readonly List<object> objects = new List<object>();
        public Session() { }
        public Session(IDataLayer layer) { DataLayer = layer; }
        public IDataLayer DataLayer { get; protected set; }

        internal void Register(object o) { objects.Add(o); }

        public T FindObject<T>(CriteriaOperator criteria) { return (T)FindObject(typeof(T), criteria); }
        public T FindObject<T>(PersistentCriteriaEvaluationBehavior behavior, CriteriaOperator criteria) { return FindObject<T>(criteria); }
        public object FindObject(Type type, CriteriaOperator criteria)
        {
            return objects.FirstOrDefault(o => type.IsInstanceOfType(o) && (ReferenceEquals(criteria, null) || criteria.Fit(o)));
        }
        public T GetObjectByKey<T>(object key) { return FindObject<T>(CriteriaOperator.Parse("Oid=?", key)); }
        public virtual void CommitChanges() { }
        public virtual void Dispose() { }
    }

    public partial class UnitOfWork : Session
    {
        public UnitOfWork() { }
        public UnitOfWork(IDataLayer layer) : base(layer) { }
    }
}

namespace DevExpress.Data.Filtering
{
    /// <summary>A filter over objects: parsed from the framework's criteria language.</summary>
    public abstract partial class CriteriaOperator
    {
        public static CriteriaOperator Parse(string criteria, params object[] parameters) { return new ParsedCriteria(criteria, parameters); }
        public static CriteriaOperator And(params CriteriaOperator[] operands)
        {
            var list = operands.Where(o => !ReferenceEquals(o, null)).ToList();
            return list.Count == 0 ? null : list.Count == 1 ? list[0] : new GroupCriteria(list);
        }
        public abstract bool Fit(object obj);

        private sealed class ParsedCriteria : CriteriaOperator
        {
            private readonly string text; private readonly object[] parameters;
            public ParsedCriteria(string text, object[] parameters) { this.text = text; this.parameters = parameters; }
            public override bool Fit(object obj)
            {
                string[] parts = text.Split('=');
                if (parts.Length != 2 || parts[1].Trim() != "?") return false;
                var p = obj.GetType().GetProperty(parts[0].Trim());
                return p != null && Equals(p.GetValue(obj, null), parameters[0]);
            }
            public override string ToString() { return text; }
        }

        private sealed class GroupCriteria : CriteriaOperator
        {
            private readonly List<CriteriaOperator> operands;
            public GroupCriteria(List<CriteriaOperator> operands) { this.operands = operands; }
            public override bool Fit(object obj) { return operands.All(o => o.Fit(obj)); }
        }
    }
}

namespace DevExpress.Xpo
{
    public partial class XPBaseObject : PersistentBase
    {
        public XPBaseObject() { }
        public XPBaseObject(Session session) : base(session) { }
        protected bool SetPropertyValue<T>(string propertyName, ref T holder, T value) { holder = value; return true; }
    }
    public partial class XPCustomObject : XPBaseObject
    {
        public XPCustomObject() { }
        public XPCustomObject(Session session) : base(session) { }
    }
}

namespace DevExpress.Persistent.BaseImpl
{
    public partial class BaseObject : DevExpress.Xpo.XPCustomObject
    {
        public BaseObject() { }
        public BaseObject(DevExpress.Xpo.Session session) : base(session) { Oid = Guid.NewGuid(); }
        public Guid Oid { get; set; }
    }
}
