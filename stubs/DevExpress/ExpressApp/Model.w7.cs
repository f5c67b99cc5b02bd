// Stand-in for the vendor application framework's application model (DevExpress.ExpressApp.Model):
// the list view and column settings the Windows module's list view controllers read and write
// (central list view layouts, master-detail split), and writing the model as XML.
using System;

namespace DevExpress.ExpressApp
{
    public enum MasterDetailMode { ListViewOnly, ListViewAndDetailView }
}

namespace DevExpress.ExpressApp.Model
{
    /// <summary>The system modules' settings of a list view (auto filter row, find panel) belong to every list view.</summary>
    public partial interface IModelListView : SystemModule.IModelListViewShowAutoFilterRow, Win.SystemModule.IModelListViewShowFindPanel
    {
        /// <summary>The list editor class that shows the view.</summary>
        Type EditorType { get; set; }
        MasterDetailMode MasterDetailMode { get; set; }
        IModelSplitLayout SplitLayout { get; }
    }

    /// <summary>Where the splitter between a list and its detail view stands.</summary>
    public interface IModelSplitLayout : IModelNode { int SplitterPosition { get; set; } }

    public partial interface IModelColumn
    {
        bool AllowEdit { get; set; }
        GroupInterval GroupInterval { get; set; }
        bool ImmediatePostData { get; set; }
        bool IsPassword { get; set; }
        int MaxLength { get; set; }
    }
}

namespace DevExpress.ExpressApp.Model.Core
{
    public abstract partial class ModelApplicationBase
    {
        /// <summary>The name of a language layer of the model; 0 is the default language ("").</summary>
        public string GetAspect(int index) { return index == 0 ? "" : null; }
    }

    /// <summary>Writes a model layer as XML.</summary>
    public class ModelXmlWriter
    {
        public string WriteToString(ModelApplicationBase model, int aspectIndex) { return model.WriteToXml(); }
    }
}

namespace DevExpress.ExpressApp.SystemModule
{
    public interface IModelListViewShowAutoFilterRow : Model.IModelNode { bool ShowAutoFilterRow { get; set; } }
}

namespace DevExpress.ExpressApp.PivotGrid
{
    /// <summary>The stored layout of a pivot list view.</summary>
    public interface IPivotSettings { string Settings { get; set; } }
    public interface IModelPivotSettings : Model.IModelNode, IPivotSettings { }
    public interface IModelPivotListView : Model.IModelListView { IModelPivotSettings PivotSettings { get; } }
}
