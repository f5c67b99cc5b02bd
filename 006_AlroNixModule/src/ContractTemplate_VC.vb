' Designer-backed view controller: the constructor builds its components, then registers the
' actions they contain.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl
Partial Public Class ContractTemplate_VC
    Inherits ViewController


    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

End Class
