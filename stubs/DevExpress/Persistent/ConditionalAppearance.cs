// Stand-in for the vendor's conditional appearance module (DevExpress.ExpressApp.ConditionalAppearance):
// the Appearance rules of the business classes (enable/disable, show/hide, colours of view items,
// layout items and actions when a criteria holds) and the controller that works out the
// appearance of an item for an object. Written from the project's callers.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.Editors;

namespace DevExpress.ExpressApp.ConditionalAppearance
{
    public enum AppearanceItemType { ViewItem, LayoutItem, Action }

    /// <summary>
    /// A rule: when Criteria holds for the object, the TargetItems (";"-separated names, "*" = all;
    /// on a property without TargetItems: that property) of the given item type and view context
    /// ("Any", "DetailView", "ListView", ";"-separated) get the set Enabled/Visibility/colours.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Property | AttributeTargets.Field | AttributeTargets.Method | AttributeTargets.Interface, AllowMultiple = true, Inherited = true)]
    public class AppearanceAttribute : Attribute
    {
        private bool enabled; private ViewItemVisibility visibility;
        public AppearanceAttribute(string id) { Id = id; }
        /// <summary>The second value is the item type when it names one ("ViewItem", "LayoutItem", "Action"), else the criteria.</summary>
        public AppearanceAttribute(string id, string appearanceItemTypeOrCriteria) : this(id)
        {
            if (Enum.TryParse(appearanceItemTypeOrCriteria, out AppearanceItemType t)) AppearanceItemType = t.ToString(); else Criteria = appearanceItemTypeOrCriteria;
        }
        public AppearanceAttribute(string id, AppearanceItemType appearanceItemType, string criteria) : this(id) { AppearanceItemType = appearanceItemType.ToString(); Criteria = criteria; }

        public string Id { get; }
        public string AppearanceItemType { get; set; } = "ViewItem";
        public string Criteria { get; set; }
        public string TargetItems { get; set; }
        public string Context { get; set; } = "Any";
        public int Priority { get; set; }
        public string Method { get; set; }
        public bool Enabled { get { return enabled; } set { enabled = value; EnabledSet = true; } }
        public ViewItemVisibility Visibility { get { return visibility; } set { visibility = value; VisibilitySet = true; } }
        public string FontColor { get; set; }
        public string BackColor { get; set; }
        public System.Drawing.FontStyle FontStyle { get { return fontStyle; } set { fontStyle = value; FontStyleSet = true; } }
        private System.Drawing.FontStyle fontStyle;
        internal bool EnabledSet, VisibilitySet, FontStyleSet;

        internal bool Targets(string itemType, string itemName, string context, string declaringMember)
        {
            if (!string.Equals(AppearanceItemType ?? "ViewItem", itemType, StringComparison.OrdinalIgnoreCase)) return false;
            var contexts = Split(Context);
            if (contexts.Count > 0 && !contexts.Any(c => c == "Any" || c == "*" || string.Equals(c, context, StringComparison.OrdinalIgnoreCase))) return false;
            var items = Split(TargetItems);
            if (items.Count == 0) return declaringMember != null && declaringMember == itemName;
            return items.Contains("*") || items.Contains(itemName);
        }
        internal static List<string> Split(string s)
        {
            return (s ?? "").Split(';', ',').Select(x => x.Trim()).Where(x => x.Length > 0).ToList();
        }
        internal bool Fits(object obj)
        {
            if (string.IsNullOrWhiteSpace(Criteria)) return true;
            if (obj == null) return false;
            return CriteriaOperator.Parse(Criteria).Fit(obj);
        }
    }

    /// <summary>The appearance worked out for one item: what the applicable rules set (null = unchanged).</summary>
    public class AppearanceObject
    {
        public bool? Enabled { get; set; }
        public ViewItemVisibility? Visibility { get; set; }
        public string FontColor { get; set; }
        public string BackColor { get; set; }
        public System.Drawing.FontStyle? FontStyle { get; set; }
        public bool IsEmpty { get { return Enabled == null && Visibility == null && FontColor == null && BackColor == null && FontStyle == null; } }
    }

    public class ApplyAppearanceEventArgs : EventArgs
    {
        public ApplyAppearanceEventArgs(AppearanceObject appearanceObject, string itemType, string itemName, object[] contextObjects, object item)
        { AppearanceObject = appearanceObject; ItemType = itemType; ItemName = itemName; ContextObjects = contextObjects; Item = item; }
        public AppearanceObject AppearanceObject { get; }
        public string ItemType { get; }
        public string ItemName { get; }
        public object[] ContextObjects { get; }
        public object Item { get; }
        public bool Handled { get; set; }
    }

    /// <summary>Works out the appearance of the items of the current view from the rules of its object type.</summary>
    public class AppearanceController : ViewController
    {
        private static readonly Dictionary<Type, List<Tuple<AppearanceAttribute, string>>> rulesByType = new Dictionary<Type, List<Tuple<AppearanceAttribute, string>>>();

        public event EventHandler<ApplyAppearanceEventArgs> CustomApplyAppearance;
        public event EventHandler<ApplyAppearanceEventArgs> AppearanceApplied;

        /// <summary>The rules of a class: (rule, the property it is declared on, or null for a class rule).</summary>
        public static IList<Tuple<AppearanceAttribute, string>> GetRules(Type type)
        {
            lock (rulesByType)
            {
                if (rulesByType.TryGetValue(type, out var list)) return list;
                list = new List<Tuple<AppearanceAttribute, string>>();
                foreach (AppearanceAttribute a in type.GetCustomAttributes(typeof(AppearanceAttribute), true)) list.Add(Tuple.Create(a, (string)null));
                foreach (var p in type.GetProperties(BindingFlags.Public | BindingFlags.Instance).GroupBy(x => x.Name).Select(g => g.First()))
                    foreach (AppearanceAttribute a in p.GetCustomAttributes(typeof(AppearanceAttribute), true)) list.Add(Tuple.Create(a, p.Name));
                list = list.OrderBy(t => t.Item1.Priority).ToList();
                rulesByType[type] = list;
                return list;
            }
        }

        /// <summary>The appearance of an item ("ViewItem", "LayoutItem" or "Action" named itemName) for the object in a view context.</summary>
        public AppearanceObject GetAppearance(object obj, string itemType, string itemName, string context, object item = null)
        {
            var result = new AppearanceObject();
            if (obj != null)
                foreach (var r in GetRules(obj.GetType()))
                {
                    var rule = r.Item1;
                    if (!rule.Targets(itemType, itemName, context, r.Item2) || !rule.Fits(obj)) continue;
                    if (rule.EnabledSet) result.Enabled = rule.Enabled;
                    if (rule.VisibilitySet) result.Visibility = rule.Visibility;
                    if (rule.FontStyleSet) result.FontStyle = rule.FontStyle;
                    if (rule.FontColor != null) result.FontColor = rule.FontColor;
                    if (rule.BackColor != null) result.BackColor = rule.BackColor;
                }
            var args = new ApplyAppearanceEventArgs(result, itemType, itemName, new[] { obj }, item);
            CustomApplyAppearance?.Invoke(this, args);
            if (!args.Handled) AppearanceApplied?.Invoke(this, args);
            return result;
        }
    }
}
