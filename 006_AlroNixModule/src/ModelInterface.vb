' Interfaces that add properties to XAF Application Model nodes for actions, classes, columns,
' members, detail views, list views and options, plus small master-detail and progress interfaces.
' When registered as model extenders, these properties appear in the Model Editor grouped by
' Category. A property takes its DefaultValue when it is not set, and a Localizable property can
' differ by language. Several settings repeat across levels, such as AllowSort, HideValueIfZero,
' the date-year filter pair and the six grid print header and footer slots, so each level keeps
' its own value.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Drawing.Design
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.Data

''' <summary>
''' The master-detail view id can be read here but is set only through AssignMasterDetailViewId.
''' </summary>
Public Interface IMasterDetailViewInfo
    ReadOnly Property MasterDetailViewId() As String
    Sub AssignMasterDetailViewId(ByVal id As String)
End Interface

Public Interface IModelActionExtender
    <Category("SIS")> _
    Property SISGroup1() As String
    <Category("SIS")> _
    Property SISGroup2() As String
    <Category("SIS")> _
    Property SISDescription() As String
    Property FocusItem() As String
End Interface

Public Interface IModelClassAllowSort
    <Category("Behavior")> _
    Property DefaultListViewAllowSort() As Boolean

    <DefaultValue(False), Category("SIS")> _
    Property NonPersistent() As Boolean
    <DefaultValue(False), Category("SIS")> _
    Property IsPopup() As Boolean
    <Category("SIS")> _
    Property SISGroup1() As String
    <Category("SIS")> _
    Property SISGroup2() As String
    ''' <summary>
    ''' Editor names the UITypeEditor, SISHTMLEditor, that edits this text in the Model Editor.
    ''' </summary>
    <Editor(GetType(SISHTMLEditor), GetType(UITypeEditor)), Category("SIS")> _
    Property SISDescription() As String

    ''' <summary>
    ''' LockObjectBeforeEdit defaults to False; the error string beside it is Localizable, so each
    ''' language can carry its own message.
    ''' </summary>
    <DefaultValue(False), Category("ObjectLocking")> _
    Property LockObjectBeforeEdit() As Boolean
    <Localizable(True), Category("ObjectLocking")> _
    Property LockObjectBeforeEditErrorString() As String

    <DefaultValue(False), Category("DateYearInFilter")> _
    Property DefaultDateYearInFilter() As Boolean
    <Category("DateYearInFilter")> _
    Property DefaultDateYearInFilterProperty() As String

End Interface

Public Interface IModelColumnAllowSort
    <Category("Behavior")> _
    Property AllowSort() As Boolean
End Interface

Public Interface IModelColumnExtender
    <DefaultValue(6)> _
    Property GroupFooterSummaryType() As SummaryItemType

    <DefaultValue(False), Category("Appearance")> _
    Property InLineEdit() As Boolean

    ''' <summary>
    ''' The criteria editor is named by an assembly-qualified type string rather than a type
    ''' reference, so this assembly needs no compile-time reference to the WinForms editor.
    ''' CriteriaOptions points the editor at the parent view's class type, so criteria are built
    ''' against that class's members.
    ''' </summary>
    <Editor("DevExpress.ExpressApp.Win.Core.ModelEditor.CriteriaModelEditorControl, DevExpress.ExpressApp.Win.v15.2", GetType(UITypeEditor)), CriteriaOptions("ParentView.ModelClass.TypeInfo"), Category("Appearance")> _
    Property InLineCriteria() As String

    <DefaultValue(False), Category("Appearance")> _
    Property InLineEditAutoCommit() As Boolean

    <DefaultValue(False), Category("Appearance")> _
    Property HideValueIfZero() As Boolean
End Interface

Public Interface IModelDetailViewExtender
    <DefaultValue("")> _
    Property Hints() As String
End Interface

Public Interface IModelListViewAllowSort
    <Category("Behavior")> _
    Property AllowSort() As Boolean

    <DefaultValue(True), Category("SIS")> _
    Property IsListViewProcess() As Boolean
    <DefaultValue(False), Category("SIS")> _
    Property RowAutoHeight() As Boolean
End Interface

Public Interface IModelListViewExtender
    <DefaultValue(True)> _
    Property IsGroupFooterVisible() As Boolean

    ''' <summary>
    ''' This uses the same criteria editor as the column's InLineCriteria, but CriteriaOptions
    ''' starts from the list view's own ModelClass.TypeInfo rather than the parent view's.
    ''' </summary>
    <Editor("DevExpress.ExpressApp.Win.Core.ModelEditor.CriteriaModelEditorControl, DevExpress.ExpressApp.Win.v15.2", GetType(UITypeEditor)), CriteriaOptions("ModelClass.TypeInfo")> _
    Property AdditionalCriteria() As String

    <DefaultValue(False)> _
    Property RequireCriteriaBeforeView() As Boolean
    <DefaultValue("Filter for the {0} ListView")> _
    Property RequireCriteriaBeforeViewCaption() As String
    <Editor("DevExpress.ExpressApp.Win.Core.ModelEditor.CriteriaModelEditorControl, DevExpress.ExpressApp.Win.v15.2", GetType(UITypeEditor)), CriteriaOptions("ModelClass.TypeInfo")> _
    Property RequireCriteriaBeforeViewCriteria() As String

    ''' <summary>
    ''' The default follows the DevExpress grid group-row format, with numbered placeholders and an
    ''' image tag.
    ''' </summary>
    <DefaultValue("{0}: [#image]{1} {2}")> _
    Property GridViewGroupFormat() As String

    <DefaultValue(False), Category("Misc")> _
    Property IsCentralListView() As Boolean

    <DefaultValue(True), Category("TreeList")> _
    Property TreeListEnableFiltering() As Boolean

    <DefaultValue(False), Category("DateYearInFilter")> _
    Property DefaultDateYearInFilter() As Boolean
    <Category("DateYearInFilter")> _
    Property DefaultDateYearInFilterProperty() As String

    <DefaultValue(True)> _
    Property IsFooterVisible() As Boolean

    <DefaultValue("")> _
    Property Hints() As String

    ''' <summary>
    ''' These six print slots on each list view mirror the options-level ones below, but they have
    ''' different defaults.
    ''' </summary>
    <DefaultValue(""), Category("GridPrint"), Localizable(True)> _
    Property HeaderLeft() As String
    <DefaultValue(""), Category("GridPrint"), Localizable(True)> _
    Property HeaderCenter() As String
    <DefaultValue(""), Category("GridPrint"), Localizable(True)> _
    Property HeaderRight() As String
    <DefaultValue(""), Category("GridPrint"), Localizable(True)> _
    Property FooterLeft() As String
    <DefaultValue(""), Category("GridPrint"), Localizable(True)> _
    Property FooterCenter() As String
    <DefaultValue(""), Category("GridPrint"), Localizable(True)> _
    Property FooterRight() As String

End Interface

''' <summary>
''' Inheriting IModelNode makes the XPQueryMethod setting a node in the model tree.
''' </summary>
Public Interface IModelListViewLinq
    Inherits IModelNode
    Property XPQueryMethod() As String
End Interface

Public Interface IModelMemberAllowSort
    <Category("Behavior")> _
    Property AllowSort() As Boolean

    <DefaultValue(False), Category("Format")> _
    Property AllowRounding() As Boolean
    <DefaultValue(4), Category("Format")> _
    Property RoundingTo() As Long

    <DefaultValue(False), Category("Appearance")> _
    Property HideValueIfZero() As Boolean

End Interface

Public Interface IModelOptionsExtender

    <DefaultValue(False), Category("SIS")> _
    Property RequreMinimumPriceCheck() As Boolean

    <DefaultValue("C:\Users\Public\Documents\"), Category("SIS")> _
    Property DefaultCustomersFileFolder() As String

    <DefaultValue("C:\Users\Public\Documents\"), Category("SIS")> _
    Property DefaultproductsFileFolder() As String

    <Category("SIS")> _
    Property NAVProgramPath() As String

    <Category("SIS")> _
    Property ExternalBrowserPath() As String


    ''' <summary>
    ''' These are the application-wide grid print defaults; the left and centre headers hold the
    ''' format placeholders {0} and {1}.
    ''' </summary>
    <DefaultValue("{0}"), Category("GridPrint"), Localizable(True)> _
    Property HeaderLeft() As String
    <DefaultValue("{1}"), Category("GridPrint"), Localizable(True)> _
    Property HeaderCenter() As String
    <DefaultValue("[Lap # / Összes lap #]"), Category("GridPrint"), Localizable(True)> _
    Property HeaderRight() As String
    <DefaultValue(""), Category("GridPrint"), Localizable(True)> _
    Property FooterLeft() As String
    <DefaultValue(""), Category("GridPrint"), Localizable(True)> _
    Property FooterCenter() As String
    <DefaultValue(""), Category("GridPrint"), Localizable(True)> _
    Property FooterRight() As String

End Interface

''' <summary>
''' Inheriting IDisposable lets callers release the progress display with Using once the operation
''' ends.
''' </summary>
Public Interface IProgressControl
    Inherits IDisposable
    Sub ShowProgress(longOperation As DevExpress.ExpressApp.Demos.LongOperation)
End Interface
