Imports System.Windows.Forms
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Actions
Imports System.Reflection
Imports AlroNix.Module.Win.WaitFormClass

Public Class Products_VC
    Inherits ProductsVC
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' One instance per controller; it must remain the same object between OnActivated and
    ''' OnDeactivated, or RemoveHandler will not match the added delegates.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass
#Region "Windows Form Designer generated code"

    '''<summary>
    '''Clase de componentes necesarios para el componente Designer
    '''No se puede modificar con el editor de código
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' MyClass.New runs this class's parameterless constructor, so RegisterActions has already
        ' run when the container adds this controller.
        MyClass.New()

        'Necesario para el diseñador de componentes.
        Container.Add(Me)
    End Sub

    '''<summary>
    '''Limpiar recursos que se estén usando.
    '''No se puede modificar con el editor de código
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: la Instrucción siguiente es exigida por el Diseñador de Windows Forms
    'No se puede modificar con el editor de código.
    '''<summary>
    '''Método necesario para admitir el Diseñador. No se puede modificar
    '''el contenido del método con el editor de código
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region
    Sub New()
        MyBase.New()

        'Esta llamada es necesaria para el diseñador.
        InitializeComponent()
        ' Insertar el código de inicialización después de llamar a InitializeComponent
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Each activation adds one subscription per event. The matching removals in OnDeactivated
        ' keep repeated activations from calling these handlers several times per event.
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub

End Class
