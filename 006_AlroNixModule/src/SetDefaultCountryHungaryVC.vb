Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo

Public Class SetDefaultCountryHungaryVC
    Inherits ViewController

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        ' Required for Windows.Forms Class Composition Designer support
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TargetViewNesting = Nesting.Root
        Me.TypeOfView = GetType(View)
    End Sub

    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        RegisterActions(components)

        ' Add any initialization after the InitializeComponent() call.


        Me.TargetObjectType = GetType(Address)

    End Sub


    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' TypeOfView is the base View, so this also activates on other Address views but acts only
        ' on this detail view.
        If View.Id = "Address_DetailView" Then
            Dim xos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim AddresO As Address
            Dim CountryO As Country
            AddresO = TryCast(View.SelectedObjects(0), Address)
            ' The country is looked up by name on every activation. If none matches, a new address
            ' gets Nothing. Addresses that already exist keep their country.
            CountryO = xos.FindObject(Of Country)(CriteriaOperator.Parse("Name='Magyarország'"))
            If xos.Session.IsNewObject(AddresO) = True Then
                AddresO.Country = CountryO
            End If

        End If

    End Sub

End Class
