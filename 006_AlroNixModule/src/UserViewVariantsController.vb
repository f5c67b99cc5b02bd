Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.ViewVariantsModule
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Public Class UserViewVariantsController
    Inherits ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Designer pattern: adding itself to the container makes the container dispose this controller
    ''' along with it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

#Region "Windows Form Designer generated code"
    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub

#End Region

    Public Sub New()
    End Sub
End Class

''' <summary>
''' Non-persistent object whose two validation rules run only in the AddViewVariantContext context.
''' </summary>
<DomainComponent> _
<DefaultProperty("Caption")> _
Public Class ViewVariantParameterObject
    ''' <summary>
    ''' The existing variants that the new caption is checked against.
    ''' </summary>
    Private ReadOnly variants As IModelList(Of IModelVariant)

    Public Sub New(ByVal variants As IModelList(Of IModelVariant))
        Me.variants = variants
    End Sub


    ''' <summary>
    ''' Gets whether the current Caption property value is unique
    ''' </summary>
    ''' <remarks>Recalculates Caption uniqueness 'on the fly' within a non-persistent object</remarks>
    <RuleFromBoolProperty("RuleFromBoolProperty_ViewVariantParameterObject.IsUniqueCaption", "AddViewVariantContext", CustomMessageTemplate:="You must specify a different value, because there is already a view variant with the same caption.", UsedProperties:="Caption"), Browsable(False)> _
    Public ReadOnly Property IsUniqueCaption() As Boolean
        Get
            ' Walks every variant on each read and caches nothing, so the cost grows with the
            ' number of variants.
            For Each [variant] As IModelVariant In variants
                ' VB string "=" treats Nothing as equal to an empty string, so a Nothing caption
                ' matches a variant with an empty caption.
                If [variant].Caption = Me.Caption Then
                    Return False
                End If
            Next [variant]
            Return True
        End Get
    End Property

    Private privateCaption As String
    ''' <summary>
    ''' The required-field rule rejects a missing caption in the same context as the uniqueness
    ''' rule.
    ''' </summary>
    <RuleRequiredField("RuleRequiredField_ViewVariantParameterObject.Caption", "AddViewVariantContext")> _
    Public Property Caption() As String
        Get
            Return privateCaption
        End Get
        Set(ByVal value As String)
            privateCaption = value
        End Set
    End Property

End Class
