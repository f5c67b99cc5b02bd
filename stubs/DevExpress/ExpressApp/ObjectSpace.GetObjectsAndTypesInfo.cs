// Stand-in for the vendor application framework's object space (DevExpress.ExpressApp.IObjectSpace):
// all objects of a class, as the Windows module's reset and import controllers read them; an object
// found in the stored data only (inTransaction False), as its updater looks; the type descriptions.
using System;
using System.Collections;
using DevExpress.Data.Filtering;

namespace DevExpress.ExpressApp
{
    public partial interface IObjectSpace
    {
        IList GetObjects(Type type);
        T FindObject<T>(CriteriaOperator criteria, bool inTransaction);
        DC.ITypesInfo TypesInfo { get; }
    }

    public abstract partial class BaseObjectSpace
    {
        /// <summary>Every stored object of the class.</summary>
        public IList GetObjects(Type type) { return ((IObjectSpace)this).GetObjects(type, null); }
        /// <summary>The type descriptions of the classes the object space holds.</summary>
        public DC.ITypesInfo TypesInfo { get { return XafTypesInfo.Instance; } }
    }
}
