' Adds an action that creates a business directory entry for the selected product group. The entry
' is filed under a shared root directory, which is found by name among parentless directories or
' created on first use. The new entry and any new root are saved in one commit.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering

Public Class ProductsGroups_VC
    Inherits ViewController
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Private Sub aProductsGroups_CreateBusinessDirectory_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aProductsGroups_CreateBusinessDirectory.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        If View.SelectedObjects.Count = 0 Then Return
        Dim oProductsGroups As ProductsGroups = TryCast(View.SelectedObjects(0), ProductsGroups)

        ' A group that already has a directory is skipped, so running the action twice creates
        ' nothing new. Only the first selected object is handled.
        If oProductsGroups IsNot Nothing AndAlso oProductsGroups.MasterBusinessDirectory Is Nothing Then
            Dim _cProduct As BusinessDirectory = os.FindObject(Of BusinessDirectory)(CriteriaOperator.Parse("ShortName='Termékek' AND IsNull(BusinessDirectory_Parent)=True"))

            If _cProduct Is Nothing Then
                _cProduct = New BusinessDirectory(os.Session)
                With _cProduct
                    .ShortName = "Termékek"
                    .BusinessDirectory_Parent = Nothing
                End With
            End If

            ' Example: a group named A, when no root exists yet, yields two new directories, the
            ' root and A beneath it. Both are linked and committed together.
            Dim oBusinessDirectory As BusinessDirectory = New BusinessDirectory(os.Session)
            With oBusinessDirectory
                .ShortName = oProductsGroups.ShortName
                .BusinessDirectory_Parent = _cProduct
            End With

            oProductsGroups.MasterBusinessDirectory = oBusinessDirectory
            os.CommitChanges()
        End If
    End Sub
End Class
