// Stand-in for the vendor ORM (DevExpress.Xpo): XPCollection, XPCollection(Of T), SortProperty,
// SortingCollection and XPQuery(Of T). Written from the project's callers only.
// A collection loads its objects on first use (criteria and sorting applied in memory, see
// Session.cs); an association collection holds the objects whose reference points at the owner
// (one-to-many) or the linked objects (many-to-many), and Add/Remove change those links.
// XPQuery(Of T) is LINQ to Objects over the loaded objects of T.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;
using DevExpress.Data.Filtering;
using DevExpress.Xpo.DB;

namespace DevExpress.Xpo
{
    public class SortProperty
    {
        public SortProperty() { }
        // a name may be an expression over properties ("GetDate(GLHeader.DateExecution)"): it is parsed as criteria
        public SortProperty(string propertyName, SortingDirection direction) : this(propertyName.Contains("(") ? CriteriaOperator.Parse(propertyName) : new OperandProperty(propertyName), direction) { }
        public SortProperty(CriteriaOperator property, SortingDirection direction) { Property = property; Direction = direction; }
        public CriteriaOperator Property { get; set; }
        public string PropertyName
        {
            get { return (Property as OperandProperty)?.PropertyName ?? CriteriaOperator.ToString(Property); }
            set { Property = new OperandProperty(value); }
        }
        public SortingDirection Direction { get; set; }
    }

    public class SortingCollection : List<SortProperty>
    {
        public SortingCollection() { }
        public SortingCollection(params SortProperty[] sortProperties) : base(sortProperties.Where(s => s != null)) { }
        public SortingCollection(object owner, params SortProperty[] sortProperties) : this(sortProperties) { }
    }

    /// <summary>Common part of XPCollection and XPCollection(Of T).</summary>
    public abstract class XPBaseCollection : IList, IBindingList, IDisposable
    {
        private List<object> items;
        private CriteriaOperator criteria, filter;
        private SortingCollection sorting = new SortingCollection();
        private int updateLevel;
        private PersistentBase owner;
        internal CollectionMap AssociationMap;
        private readonly List<object> added = new List<object>();

        protected XPBaseCollection(Session session, Type objectType, CriteriaOperator criteria, SortProperty[] sorting)
        {
            Session = session ?? Session.DefaultSession;
            ObjectType = objectType;
            this.criteria = criteria;
            if (sorting != null) this.sorting = new SortingCollection(sorting);
            LoadingEnabled = true;
        }

        public Session Session { get; private set; }
        public Type ObjectClass => ObjectType;
        internal Type ObjectType { get; private set; }
        public bool LoadingEnabled { get; set; }
        public bool SelectDeleted { get; set; }
        public int TopReturnedObjects { get; set; }
        public bool DeleteObjectOnRemove { get; set; }
        /// <summary>InTransaction: the session's new objects count too and its deleted ones don't.</summary>
        internal bool InTransaction { get; set; }
        public bool IsLoaded => items != null;
        public event ListChangedEventHandler ListChanged;
        public event EventHandler CollectionChanged;

        public CriteriaOperator Criteria
        {
            get { return criteria; }
            set { criteria = value; if (updateLevel == 0) Reload(); }
        }
        public string CriteriaString
        {
            get { return CriteriaOperator.ToString(criteria); }
            set { Criteria = CriteriaOperator.Parse(value); }
        }
        /// <summary>Filters the loaded objects in memory.</summary>
        public CriteriaOperator Filter
        {
            get { return filter; }
            set { filter = value; OnListChanged(); }
        }
        public SortingCollection Sorting
        {
            get { return sorting; }
            set { sorting = value ?? new SortingCollection(); OnListChanged(); }
        }

        public void BeginUpdateCriteria() { updateLevel++; }
        public void EndUpdateCriteria() { if (--updateLevel <= 0) { updateLevel = 0; Reload(); } }

        internal void AttachAssociation(PersistentBase owner, CollectionMap map) { this.owner = owner; AssociationMap = map; ObjectType = map.ElementType; }

        public void Reload() { items = null; added.Clear(); OnListChanged(); }
        internal void Invalidate() { items = null; }
        public void Load() { Ensure(); }

        private List<object> Ensure()
        {
            if (items != null) return items;
            if (!LoadingEnabled) return items = new List<object>(added);
            if (owner != null) items = Session.LoadAssociation(owner, AssociationMap);
            else items = Session.GetObjectsInternal(ObjectType, criteria, null, TopReturnedObjects, SelectDeleted, InTransaction);
            foreach (var a in added) if (!items.Contains(a)) items.Add(a);
            return items;
        }

        /// <summary>The objects as shown: loaded objects (not those the session has deleted since) with Filter and Sorting applied.</summary>
        protected List<object> View
        {
            get
            {
                IEnumerable<object> v = Ensure();
                if (!SelectDeleted) v = v.Where(o => !(o is PersistentBase pb && pb.isDeleted));
                if (!ReferenceEquals(filter, null)) v = v.Where(o => filter.Fit(o));
                return Session.Sort(v, sorting).ToList();
            }
        }

        public int Count => View.Count;
        public object this[int index] { get { return View[index]; } set { throw new NotSupportedException(); } }
        /// <summary>The item at the index (as the indexer).</summary>
        public object Object(int index) { return this[index]; }

        public int Add(object obj)
        {
            if (obj == null) return -1;
            var list = Ensure();
            if (owner != null)
            {
                if (AssociationMap.BackReference != null) { AssociationMap.BackReference.Set(obj, owner); if (!list.Contains(obj)) list.Add(obj); }
                else if (!list.Contains(obj)) { list.Add(obj); Session.LinkChanged(AssociationMap, owner, (PersistentBase)obj, true); }
            }
            else
            {
                if (!list.Contains(obj)) list.Add(obj);
                if (!added.Contains(obj)) added.Add(obj);
            }
            OnListChanged();
            return View.IndexOf(obj);
        }

        public void Remove(object obj)
        {
            var list = Ensure();
            if (!list.Contains(obj)) return;
            if (owner != null)
            {
                if (AssociationMap.BackReference != null) { if (ReferenceEquals(AssociationMap.BackReference.Get(obj), owner)) AssociationMap.BackReference.Set(obj, null); list.Remove(obj); }
                else { list.Remove(obj); Session.LinkChanged(AssociationMap, owner, (PersistentBase)obj, false); }
            }
            else { list.Remove(obj); added.Remove(obj); }
            if (DeleteObjectOnRemove) Session.Delete(obj);
            OnListChanged();
        }

        internal void AddInternal(object obj) { if (items != null && !items.Contains(obj)) { items.Add(obj); OnListChanged(); } }
        internal void RemoveInternal(object obj) { if (items != null && items.Remove(obj)) OnListChanged(); }
        internal void ClearInternal()
        {
            foreach (var o in Ensure().ToList()) if (owner != null && AssociationMap.OtherEnd != null) Session.LinkChanged(AssociationMap, owner, (PersistentBase)o, false);
            items.Clear();
        }

        public bool Contains(object obj) { return View.Contains(obj); }
        public int IndexOf(object obj) { return View.IndexOf(obj); }
        public void RemoveAt(int index) { Remove(this[index]); }
        public void Clear() { foreach (var o in View.ToList()) Remove(o); }
        public void Insert(int index, object value) { Add(value); }
        public IEnumerator GetEnumerator() { return View.GetEnumerator(); }
        public void CopyTo(Array array, int index) { ((ICollection)View).CopyTo(array, index); }

        protected void OnListChanged()
        {
            ListChanged?.Invoke(this, new ListChangedEventArgs(ListChangedType.Reset, -1));
            CollectionChanged?.Invoke(this, EventArgs.Empty);
        }

        public virtual void Dispose() { }

        bool IList.IsReadOnly => false;
        bool IList.IsFixedSize => false;
        void IList.Remove(object value) { Remove(value); }
        object ICollection.SyncRoot => this;
        bool ICollection.IsSynchronized => false;
        /// <summary>
        /// Binding lists can add no rows here: AllowNew is false and AddNew throws, whereas XPO's
        /// XPBaseCollection has an AllowNew property, and while it is set, AddNew creates an object
        /// of the collection's class in its session.
        /// </summary>
        bool IBindingList.AllowNew => false;
        bool IBindingList.AllowEdit => true;
        bool IBindingList.AllowRemove => true;
        bool IBindingList.SupportsChangeNotification => true;
        bool IBindingList.SupportsSearching => false;
        bool IBindingList.SupportsSorting => false;
        bool IBindingList.IsSorted => false;
        PropertyDescriptor IBindingList.SortProperty => null;
        ListSortDirection IBindingList.SortDirection => ListSortDirection.Ascending;
        object IBindingList.AddNew() { throw new NotSupportedException(); }
        void IBindingList.AddIndex(PropertyDescriptor property) { }
        void IBindingList.ApplySort(PropertyDescriptor property, ListSortDirection direction) { }
        int IBindingList.Find(PropertyDescriptor property, object key) { return -1; }
        void IBindingList.RemoveIndex(PropertyDescriptor property) { }
        void IBindingList.RemoveSort() { }
    }

    /// <summary>The objects of a class that satisfy a criteria (non-generic).</summary>
    public class XPCollection : XPBaseCollection
    {
        public XPCollection(Session session, Type objType) : base(session, objType, null, null) { }
        public XPCollection(Session session, Type objType, CriteriaOperator criteria, params SortProperty[] sortProperties) : base(session, objType, criteria, sortProperties) { }
        public XPCollection(Type objType) : base(null, objType, null, null) { }
        public XPCollection(Type objType, CriteriaOperator criteria, params SortProperty[] sortProperties) : base(null, objType, criteria, sortProperties) { }
        public XPCollection(PersistentCriteriaEvaluationBehavior behavior, Session session, Type objType, CriteriaOperator criteria, params SortProperty[] sortProperties)
            : base(session, objType, criteria, sortProperties) { InTransaction = behavior == PersistentCriteriaEvaluationBehavior.InTransaction; }
        public XPCollection(Session session, Type objType, bool loadingEnabled) : base(session, objType, null, null) { LoadingEnabled = loadingEnabled; }
        public XPCollection(Session session, IEnumerable originalCollection, CriteriaOperator criteria) : base(session, ElementOf(originalCollection), criteria, null)
        {
            LoadingEnabled = false;
            foreach (var o in originalCollection) if (ReferenceEquals(criteria, null) || criteria.Fit(o)) Add(o);
        }
        private static Type ElementOf(IEnumerable c) { return (c as XPBaseCollection)?.ObjectType ?? typeof(object); }
    }

    /// <summary>The objects of T that satisfy a criteria; also the association collection of a property.</summary>
    public class XPCollection<T> : XPBaseCollection, ICollection<T>, IEnumerable<T> where T : class
    {
        public XPCollection() : base(null, typeof(T), null, null) { }
        public XPCollection(Session session) : base(session, typeof(T), null, null) { }
        public XPCollection(Session session, CriteriaOperator criteria, params SortProperty[] sortProperties) : base(session, typeof(T), criteria, sortProperties) { }
        public XPCollection(PersistentCriteriaEvaluationBehavior behavior, Session session, CriteriaOperator criteria, params SortProperty[] sortProperties)
            : base(session, typeof(T), criteria, sortProperties) { InTransaction = behavior == PersistentCriteriaEvaluationBehavior.InTransaction; }
        public XPCollection(PersistentCriteriaEvaluationBehavior behavior, Session session, CriteriaOperator criteria, bool selectDeleted)
            : this(behavior, session, criteria) { SelectDeleted = selectDeleted; }
        public XPCollection(Session session, bool loadingEnabled) : base(session, typeof(T), null, null) { LoadingEnabled = loadingEnabled; }
        public XPCollection(CriteriaOperator criteria, params SortProperty[] sortProperties) : base(null, typeof(T), criteria, sortProperties) { }
        public XPCollection(Session session, IEnumerable originalCollection) : this(session, originalCollection, null) { }
        public XPCollection(Session session, IEnumerable originalCollection, CriteriaOperator criteria) : base(session, typeof(T), criteria, null)
        {
            LoadingEnabled = false;
            foreach (var o in originalCollection) if (ReferenceEquals(criteria, null) || criteria.Fit(o)) Add(o);
        }

        public new T this[int index] => (T)base[index];
        public new T Object(int index) { return this[index]; }
        public void Add(T obj) { base.Add(obj); }
        public bool Remove(T obj) { bool had = Contains(obj); base.Remove(obj); return had; }
        public bool Contains(T obj) { return base.Contains(obj); }
        public int IndexOf(T obj) { return base.IndexOf(obj); }
        public void CopyTo(T[] array, int arrayIndex) { View.Cast<T>().ToList().CopyTo(array, arrayIndex); }
        public new IEnumerator<T> GetEnumerator() { return View.Cast<T>().GetEnumerator(); }
        bool ICollection<T>.IsReadOnly => false;
        void ICollection<T>.Clear() { Clear(); }
        int ICollection<T>.Count => Count;
    }

    /// <summary>LINQ over the stored objects of T (evaluated in memory on the loaded objects).</summary>
    public class XPQuery<T> : IOrderedQueryable<T>
    {
        private readonly Session session;
        private readonly IQueryable<T> inner;
        private readonly bool inTransaction;

        public XPQuery(Session session) : this(session, false) { }
        /// <summary>inTransaction: the session's new, not yet committed objects count too and its deleted ones don't.</summary>
        public XPQuery(Session session, bool inTransaction)
        {
            this.session = session ?? Session.DefaultSession;
            this.inTransaction = inTransaction;
            inner = new EnumerableQuery<T>(new Lazy(this));
        }

        private sealed class Lazy : IEnumerable<T>
        {
            private readonly XPQuery<T> q;
            public Lazy(XPQuery<T> q) { this.q = q; }
            /// <summary>
            /// Each enumeration loads every object of T through the session with no criteria and no
            /// top count, so Where, OrderBy and Take run afterwards in memory; XPO's XPQuery
            /// instead turns the query into criteria that the database runs.
            /// </summary>
            public IEnumerator<T> GetEnumerator() { return q.session.GetObjectsInternal(typeof(T), null, null, 0, false, q.inTransaction).Cast<T>().GetEnumerator(); }
            IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
        }

        public Type ElementType => typeof(T);
        public Expression Expression => inner.Expression;
        public IQueryProvider Provider => provider ?? (provider = new NullSafeProvider(inner.Provider));
        private IQueryProvider provider;
        public IEnumerator<T> GetEnumerator() { return inner.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>
    /// Runs the queries of an XPQuery in memory as the database runs them: a member reached through a
    /// null reference (row.Order.Product.Tariff where Order is null) is null, not an exception.
    /// </summary>
    internal sealed class NullSafeProvider : IQueryProvider
    {
        private readonly IQueryProvider inner;
        public NullSafeProvider(IQueryProvider inner) { this.inner = inner; }

        public IQueryable<TElement> CreateQuery<TElement>(Expression expression) { return new Query<TElement>(this, expression); }
        public IQueryable CreateQuery(Expression expression)
        {
            Type element = expression.Type.GetInterfaces().Concat(new[] { expression.Type })
                .First(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>)).GetGenericArguments()[0];
            return (IQueryable)Activator.CreateInstance(typeof(Query<>).MakeGenericType(element), this, expression);
        }
        public TResult Execute<TResult>(Expression expression) { return inner.Execute<TResult>(new NullSafe().Visit(expression)); }
        public object Execute(Expression expression) { return inner.Execute(new NullSafe().Visit(expression)); }

        private sealed class Query<TElement> : IOrderedQueryable<TElement>
        {
            private readonly NullSafeProvider provider;
            public Query(NullSafeProvider provider, Expression expression) { this.provider = provider; Expression = expression; }
            public Type ElementType => typeof(TElement);
            public Expression Expression { get; }
            public IQueryProvider Provider => provider;
            public IEnumerator<TElement> GetEnumerator() { return provider.inner.CreateQuery<TElement>(new NullSafe().Visit(Expression)).GetEnumerator(); }
            IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
        }

        private sealed class NullSafe : ExpressionVisitor
        {
            protected override Expression VisitMember(MemberExpression node)
            {
                Expression target = Visit(node.Expression);
                Expression access = node.Update(target);
                if (target == null || target.Type.IsValueType || target is ConstantExpression || target is ParameterExpression) return access;
                return Expression.Condition(Expression.ReferenceEqual(target, Expression.Constant(null, target.Type)), Expression.Default(node.Type), access);
            }
        }
    }
}
