Partial Public Class RegistryRowsFinancialControllingVC
    Inherits DevExpress.ExpressApp.ViewController

    'Usata da Progettazione componenti
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()

        'Richiesto per supportare Progettazione Componenti
        Container.Add(Me)

    End Sub

    'Eseguire l'override del metodo Dispose del form per ripulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    'Può essere modificato utilizzando Progettazione Windows Form.  
    'Non modificarlo nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        ' 
        ' RegistryRowsFinancialControllingVC
        ' 
        Me.TargetObjectType = GetType(RegistryRowsFinancialControlling)
        Me.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub

End Class
