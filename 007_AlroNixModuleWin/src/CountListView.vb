' Puts a record count in the caption of a navigation item. SetNavitemCaptionCount finds a list
' view model by its id and uses the current view's XPO session to count the stored objects of that
' model's class that match the model's criteria. It then finds the navigation item by id in the
' main window's navigation action and writes the count into its caption in square brackets. The
' count is read once per call, so the caption only changes when the method is called again.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo

Public Class CountListView
    Inherits ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

#Region "Aktivál, deaktivál, kezel"

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

    End Sub

#End Region

#Region "SetNavitemCaptionCount"

    Public Sub SetNavitemCaptionCount(_ListView As String, _NavigationItem As String)
        Dim _ListViewModel As IModelListView = Application.FindModelView(_ListView)
        ' An empty property name with Count makes the aggregate count the objects themselves
        ' rather than the items of a collection property.
        Dim _CriteriaOperator As New AggregateOperand("", Aggregate.Count)
        ' The count runs in the data store, filtered by the model's criteria string after parsing.
        ' This works only when the current view's object space is an XPObjectSpace.
        Dim _Count As Long = CLng(TryCast(View.ObjectSpace, XPObjectSpace).Session.Evaluate(_ListViewModel.ModelClass.TypeInfo.Type, _CriteriaOperator, CriteriaOperator.Parse(_ListViewModel.Criteria)))
        ' Recursive search with target Any searches the whole navigation tree, so nested items are
        ' found too.
        Dim _ModelActionItem As ChoiceActionItem = CType(CType(Application.MainWindow, Frame).GetController(Of ShowNavigationItemController)().ShowNavigationItemAction, SingleChoiceAction).Items.Find(_NavigationItem, ChoiceActionItemFindType.Recursive, ChoiceActionItemFindTarget.Any)
        If Not _ModelActionItem Is Nothing Then
            ' Splitting at "[" detects a count left by an earlier call. For "Orders [12]" this
            ' gives "Orders " and "12]", the first part is trimmed, and " [57]" is added to make
            ' "Orders [57]". Counts are replaced, not stacked.
            Dim _CaptionArray() As String = Split(_ModelActionItem.Caption, "[")
            If UBound(_CaptionArray) > 0 Then
                _ModelActionItem.Caption = Replace(_CaptionArray(0).ToString, "[", "").Trim & String.Format(" [{0}]", _Count)
            Else
                ' With no bracket yet, "Orders" becomes "Orders [57]".
                _ModelActionItem.Caption += String.Format(" [{0}]", _Count)
            End If
        End If
    End Sub

#End Region

End Class
