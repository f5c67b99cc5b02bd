' Adds group footer summaries to web grid list views whose model enables them through the
' IModelListViewExtender extension. For each column whose IModelColumnExtender model sets a
' summary type, it relabels an existing group summary item bound to the same field or creates one
' with the column's display format, so running again after controls are recreated adds no
' duplicates.
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp
Imports DevExpress.Web
Imports DevExpress.ExpressApp.Web.Editors.ASPx
Imports System.Web
Imports DevExpress.ExpressApp.Model

Public Class WebGroupFooterViewController
    Inherits ViewController(Of ListView)
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()

        Dim filterString As String = ""
        ' TryCast yields Nothing when the model lacks the extension, leaving the grid untouched;
        ' views with another editor are skipped the same way below.
        Dim model = TryCast(View.Model, IModelListViewExtender)
        If model IsNot Nothing AndAlso model.IsGroupFooterVisible Then
            Dim listEditor As ASPxGridListEditor = TryCast(View.Editor, ASPxGridListEditor)
            If listEditor IsNot Nothing Then
                Dim grid As ASPxGridView = listEditor.Grid
                grid.Settings.ShowGroupFooter = GridViewGroupFooterMode.VisibleAlways
                For Each column As IModelColumn In View.Model.Columns
                    Dim columnExtender As IModelColumnExtender = TryCast(column, IModelColumnExtender)
                    If columnExtender IsNot Nothing AndAlso columnExtender.GroupFooterSummaryType <> DevExpress.Data.SummaryItemType.None Then
                        ' Summary items are matched by the member's binding name, the field the
                        ' grid binds, not by caption.
                        Dim bindingName As String = column.ModelMember.MemberInfo.BindingName
                        Dim summaryItem As ASPxSummaryItem = Nothing
                        For Each currentSummaryItem As ASPxSummaryItem In grid.GroupSummary
                            If currentSummaryItem.FieldName = bindingName Then
                                ' An existing item keeps its own summary type and format; only the
                                ' footer column it shows under is set.
                                currentSummaryItem.ShowInGroupFooterColumn = column.Caption
                                summaryItem = currentSummaryItem
                                Exit For
                            End If
                        Next currentSummaryItem
                        If summaryItem Is Nothing Then
                            ' Example: a column captioned Total whose model asks for Sum gets one
                            ' Sum item on its binding field, shown under Total; a later pass finds
                            ' it above and adds nothing.
                            summaryItem = New ASPxSummaryItem(bindingName, columnExtender.GroupFooterSummaryType)
                            summaryItem.ShowInGroupFooterColumn = column.Caption
                            summaryItem.DisplayFormat = column.DisplayFormat
                            grid.GroupSummary.Add(summaryItem)
                        End If
                    End If
                Next column
            End If
        End If
    End Sub

End Class
