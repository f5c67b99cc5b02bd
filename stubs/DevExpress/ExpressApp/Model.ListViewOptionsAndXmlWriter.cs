// Stand-in for the vendor application framework's application model (DevExpress.ExpressApp.Model):
// the list view and column settings the Windows module's list view controllers read and write
// (central list view layouts, master-detail split), and writing the model as XML.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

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

    public partial class ModelApplication
    {
        /// <summary>
        /// The layer above the model as built (modules and the application's model file): the list and detail views
        /// whose values, or whose columns' or items' values, changed since, in the form ModelXml reads back:
        /// &lt;Application&gt;&lt;Views&gt;&lt;ListView Id="v" RequireCriteriaBeforeView="True"&gt;&lt;Columns&gt;&lt;ColumnInfo Id="c" Width="120"/&gt;...
        /// </summary>
        public override string WriteToXml()
        {
            var views = new XElement("Views");
            foreach (ModelNode v in FindNode("Views").Nodes.Where(n => n.NodeType == typeof(Model.IModelListView) || n.NodeType == typeof(Model.IModelDetailView)))
            {
                var view = new XElement(v.NodeType == typeof(Model.IModelListView) ? "ListView" : "DetailView", new XAttribute("Id", v.Id), v.ChangedValues());
                foreach (string list in new[] { "Columns", "Items" })
                {
                    var changed = new XElement(list, (v.FindNode(list)?.Nodes ?? Enumerable.Empty<ModelNode>()).Where(c => c.ChangedValues().Any())
                        .Select(c => new XElement(list == "Columns" ? "ColumnInfo" : "PropertyEditor", new XAttribute("Id", c.Id), c.ChangedValues())));
                    if (changed.HasElements) view.Add(changed);
                }
                if (view.Attributes().Count() > 1 || view.HasElements) views.Add(view);
            }
            return new XElement("Application", views).ToString();
        }
    }

    public partial class ModelNode
    {
        /// <summary>The node's plain values (text, numbers, flags, enums) set or changed since the model was built, as attributes.</summary>
        internal IEnumerable<XAttribute> ChangedValues()
        {
            foreach (var kv in values.Where(kv => kv.Value is string || kv.Value is ValueType && kv.Value is IConvertible))
            {
                string text = System.Convert.ToString(kv.Value, System.Globalization.CultureInfo.InvariantCulture);
                if (baselineValues == null || !baselineValues.TryGetValue(kv.Key, out object old) || System.Convert.ToString(old, System.Globalization.CultureInfo.InvariantCulture) != text)
                    yield return new XAttribute(kv.Key, text);
            }
        }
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
