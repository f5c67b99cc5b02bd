' Two XAF view controllers for delivery notes. DeliveryNoteInVC extends a module controller: while
' active, it routes that controller's DoWork, InitWork and FinalWork events to a wait-form helper.
' On the DeliveryNoteInHeader detail view, it also waits for the view's controls to exist, then
' watches the row_Products lookup editor. Each time the product changes, it rebuilds the row_QTT
' spin editor's mask so the quantity shows as many decimals as the product's DecimalIn value.
' DeliveryNoteOutVC is bound to list views, and its one override only calls the base
' implementation.
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.ExpressApp.Editors

Public Class DeliveryNoteInVC
    Inherits AlroNix.Module.DeliveryNoteInVC

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' One helper per controller instance, so the delegates removed in OnDeactivated match the ones
    ''' added in OnActivated.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass

    ''' <summary>
    ''' Container constructor: MyClass.New runs the parameterless constructor first, so
    ''' initialization and action registration happen before the controller joins the container.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        ' Actions register against the container made by InitializeComponent, so that call must
        ' come first.
        MyBase.RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Access and customize the target View control.
        AddHandler Me.DoWork, AddressOf Me._WaitFormClass.DoWork
        AddHandler Me.InitWork, AddressOf Me._WaitFormClass.Initwork
        AddHandler Me.FinalWork, AddressOf Me._WaitFormClass.FinalWork

        ' Only this detail view gets the ControlsCreated hook; every view still gets the wait-form
        ' handlers.
        If Me.View.Id = "DeliveryNoteInHeader_DetailView" Then
            AddHandler Me.View.ControlsCreated, AddressOf DeliveryNoteInHeader_DetailView_ControlCreated
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        ' Runs for every view, but removing a handler that was never added has no effect in VB.
        RemoveHandler Me.View.ControlsCreated, AddressOf DeliveryNoteInHeader_DetailView_ControlCreated
        RemoveHandler Me.DoWork, AddressOf Me._WaitFormClass.DoWork
        RemoveHandler Me.InitWork, AddressOf Me._WaitFormClass.Initwork
        RemoveHandler Me.FinalWork, AddressOf Me._WaitFormClass.FinalWork
    End Sub


    ''' <summary>
    ''' ControlsCreated can fire more than once, so the editor subscription is refreshed here rather
    ''' than made once at activation.
    ''' </summary>
    Private Sub DeliveryNoteInHeader_DetailView_ControlCreated(sender As Object, e As EventArgs)
        If Me.View.Id = "DeliveryNoteInHeader_DetailView" Then
            Dim v As DevExpress.ExpressApp.DetailView
            v = TryCast(Me.View, DevExpress.ExpressApp.DetailView)
            Dim pe As LookupPropertyEditor = v.FindItem("row_Products")
            ' Removing before adding keeps a single subscription, so repeated control creation
            ' never applies the mask twice per change.
            RemoveHandler pe.ControlValueChanged, AddressOf _row_Products_Editor_ControlValueChanged
            AddHandler pe.ControlValueChanged, AddressOf _row_Products_Editor_ControlValueChanged
        End If
    End Sub

    ''' <summary>
    ''' Each nested check leaves the current mask untouched when the quantity editor, the product
    ''' editor, the selected product or the spin control is missing.
    ''' </summary>
    Private Sub _row_Products_Editor_ControlValueChanged(sender As Object, e As EventArgs)
        Dim DoubleQTTIn As DoublePropertyEditor
        Dim v As DevExpress.ExpressApp.DetailView
        v = TryCast(Me.View, DevExpress.ExpressApp.DetailView)
        DoubleQTTIn = v.FindItem("row_QTT")
        If DoubleQTTIn IsNot Nothing Then
            Dim pe As LookupPropertyEditor
            pe = v.FindItem("row_Products")
            If pe IsNot Nothing Then
                Dim _Product As Products
                _Product = TryCast(pe.ControlValue, Products)
                If _Product IsNot Nothing Then
                    Dim QTTSpinEdit As SpinEdit = DoubleQTTIn.Control
                    If QTTSpinEdit IsNot Nothing Then
                        Dim _DecimalIn As Long
                        _DecimalIn = _Product.DecimalIn
                        ' DecimalIn sets the number of fraction digits; for example, 2 selects
                        ' "#,##0.00", so 1234.5 displays as 1,234.50.
                        Select Case _DecimalIn
                            Case 0
                                QTTSpinEdit.Properties.Mask.EditMask = "#,##0"
                                QTTSpinEdit.Properties.Mask.UseMaskAsDisplayFormat = True
                            Case 1
                                QTTSpinEdit.Properties.Mask.EditMask = "#,##0.0"
                                QTTSpinEdit.Properties.Mask.UseMaskAsDisplayFormat = True
                            Case 2
                                QTTSpinEdit.Properties.Mask.EditMask = "#,##0.00"
                                QTTSpinEdit.Properties.Mask.UseMaskAsDisplayFormat = True
                            Case 3
                                QTTSpinEdit.Properties.Mask.EditMask = "#,##0.000"
                                QTTSpinEdit.Properties.Mask.UseMaskAsDisplayFormat = True
                            Case 4
                                QTTSpinEdit.Properties.Mask.EditMask = "#,##0.0000"
                                QTTSpinEdit.Properties.Mask.UseMaskAsDisplayFormat = True
                            ' Any other value, including negatives or values above 4, clears the
                            ' mask and turns off mask display, so the editor falls back to its
                            ' default formatting.
                            Case Else
                                QTTSpinEdit.Properties.Mask.EditMask = ""
                                QTTSpinEdit.Properties.Mask.UseMaskAsDisplayFormat = False
                        End Select
                    End If
                End If
            End If
        End If
    End Sub
End Class


Public Class DeliveryNoteOutVC
    Inherits DevExpress.ExpressApp.ViewController(Of DevExpress.ExpressApp.ListView)

    Private components As System.ComponentModel.IContainer
    Private _GridListEditor As GridListEditor


    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        MyBase.RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Only forwards to the base; the grid editor field is never assigned here.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub

End Class
