// Stand-in for the vendor's business class library attributes (DevExpress.Persistent.Base): how the
// application framework shows a business class and its members (navigation, New menu, list/detail/
// lookup visibility, lookup filters, images, editors). The framework stand-in reads them; they hold
// only their values. Written from the project's callers.
using System;

namespace DevExpress.Persistent.Base
{
    /// <summary>The class gets a navigation item, list and detail views and a New menu entry.</summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface, AllowMultiple = true, Inherited = true)]
    public sealed class DefaultClassOptionsAttribute : Attribute { }

    /// <summary>Navigation group of the class (a string), or whether it shows in navigation at all (a bool).</summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface, AllowMultiple = true, Inherited = true)]
    public sealed class NavigationItemAttribute : Attribute
    {
        public NavigationItemAttribute() { IsNavigationItem = true; }
        public NavigationItemAttribute(bool isNavigationItem) { IsNavigationItem = isNavigationItem; }
        public NavigationItemAttribute(string groupName) { IsNavigationItem = true; GroupName = groupName; }
        public bool IsNavigationItem { get; }
        public string GroupName { get; }
    }

    /// <summary>Whether the class appears in the New menu.</summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface, AllowMultiple = true, Inherited = true)]
    public sealed class CreatableItemAttribute : Attribute
    {
        public CreatableItemAttribute() : this(true) { }
        public CreatableItemAttribute(bool isCreatableItem) { IsCreatableItem = isCreatableItem; }
        public bool IsCreatableItem { get; }
    }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, Inherited = true)]
    public sealed class VisibleInListViewAttribute : Attribute
    {
        public VisibleInListViewAttribute(bool value) { Value = value; }
        public bool Value { get; }
    }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, Inherited = true)]
    public sealed class VisibleInDetailViewAttribute : Attribute
    {
        public VisibleInDetailViewAttribute(bool value) { Value = value; }
        public bool Value { get; }
    }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, Inherited = true)]
    public sealed class VisibleInLookupListViewAttribute : Attribute
    {
        public VisibleInLookupListViewAttribute(bool value) { Value = value; }
        public bool Value { get; }
    }

    /// <summary>A change of the member is posted at once (the view refreshes dependent items).</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, Inherited = true)]
    public sealed class ImmediatePostDataAttribute : Attribute
    {
        public ImmediatePostDataAttribute() : this(true) { }
        public ImmediatePostDataAttribute(bool value) { Value = value; }
        public bool Value { get; }
    }

    /// <summary>The member is not copied when the object is cloned.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, Inherited = true)]
    public sealed class NonCloneableAttribute : Attribute { }

    /// <summary>Filter of the lookup of a reference member; '@This.X' names a member of the edited object.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, Inherited = true)]
    public sealed class DataSourceCriteriaAttribute : Attribute
    {
        public DataSourceCriteriaAttribute(string dataSourceCriteria) { DataSourceCriteria = dataSourceCriteria; }
        public string DataSourceCriteria { get; }
    }

    public enum DataSourcePropertyIsNullMode { SelectNothing, SelectAll, CustomCriteria }

    /// <summary>The lookup of a reference member lists the objects of the named collection member.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, Inherited = true)]
    public sealed class DataSourcePropertyAttribute : Attribute
    {
        public DataSourcePropertyAttribute(string dataSourceProperty) : this(dataSourceProperty, DataSourcePropertyIsNullMode.SelectNothing, null) { }
        public DataSourcePropertyAttribute(string dataSourceProperty, DataSourcePropertyIsNullMode mode) : this(dataSourceProperty, mode, null) { }
        public DataSourcePropertyAttribute(string dataSourceProperty, DataSourcePropertyIsNullMode mode, string dataSourcePropertyIsNullCriteria)
        {
            DataSourceProperty = dataSourceProperty; DataSourcePropertyIsNullMode = mode; DataSourcePropertyIsNullCriteria = dataSourcePropertyIsNullCriteria;
        }
        public string DataSourceProperty { get; }
        public DataSourcePropertyIsNullMode DataSourcePropertyIsNullMode { get; }
        public string DataSourcePropertyIsNullCriteria { get; }
    }

    [AttributeUsage(AttributeTargets.All, Inherited = true)]
    public sealed class ImageNameAttribute : Attribute
    {
        public ImageNameAttribute(string imageName) { ImageName = imageName; }
        public string ImageName { get; }
    }

    public enum ExpandObjectMembers { Never, Always, InDetailView, InListView }

    /// <summary>Whether the members of a referenced object are shown as own items.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, Inherited = true)]
    public sealed class ExpandObjectMembersAttribute : Attribute
    {
        public ExpandObjectMembersAttribute(ExpandObjectMembers expandingMode) { ExpandingMode = expandingMode; }
        public ExpandObjectMembers ExpandingMode { get; }
    }

    /// <summary>A default value of a model node property (e.g. "AllowEdit", "False").</summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true, Inherited = true)]
    public sealed class ModelDefaultAttribute : Attribute
    {
        public ModelDefaultAttribute(string propertyName, string propertyValue) { PropertyName = propertyName; PropertyValue = propertyValue; }
        public string PropertyName { get; }
        public string PropertyValue { get; }
    }

    /// <summary>The editor of the member, by alias.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field | AttributeTargets.Class, Inherited = true)]
    public sealed class EditorAliasAttribute : Attribute
    {
        public EditorAliasAttribute(string alias) { Alias = alias; }
        public string Alias { get; }
    }

    /// <summary>The class is a file attachment whose file is the named FileData member.</summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = true)]
    public sealed class FileAttachmentAttribute : Attribute
    {
        public FileAttachmentAttribute(string fileDataPropertyName) { FileDataPropertyName = fileDataPropertyName; }
        public string FileDataPropertyName { get; }
    }

    /// <summary>Members a list in server mode queries (name, ";"-separated member names).</summary>
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true, Inherited = true)]
    public sealed class CustomQueryPropertiesAttribute : Attribute
    {
        public CustomQueryPropertiesAttribute(string name, string value) { Name = name; Value = value; }
        public string Name { get; }
        public string Value { get; }
    }

    public enum ImageSizeMode { Normal, StretchImage, Zoom, CenterImage, AutoSize }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, Inherited = true)]
    public sealed class ImageEditorAttribute : Attribute
    {
        public int ListViewImageEditorCustomHeight { get; set; }
        public ImageSizeMode ImageSizeMode { get; set; }
    }
}

namespace DevExpress.Persistent.Base
{
    /// <summary>How a lookup editor lists its objects.</summary>
    public enum LookupEditorMode { Auto, AllItems, Search, AllItemsWithSearch }
}

namespace DevExpress.Persistent.Base
{
    /// <summary>Marks a business class method that the framework offers as an action.</summary>
    [AttributeUsage(AttributeTargets.Method)]
    public sealed class ActionAttribute : Attribute
    {
        public string Caption { get; set; }
        public string ToolTip { get; set; }
        public string ImageName { get; set; }
    }
}
