' Opens the document folder of the current product's product group in Windows Explorer. The
' product is the master object of the nested list view, and the folder is created first if it does
' not exist. The base folder comes from the application model options, and any failure is shown in
' a critical message box instead of propagating.
Imports DevExpress.ExpressApp
Imports System
Imports System.IO
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Actions
Public Class ProductsDocumentations_VC
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Private Sub aProductsDocumentations_OpenProductGroupFolder_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aProductsDocumentations_OpenProductGroupFolder.Execute
        Try
            Dim mProductFolder As String = TryCast(Application.Model.Options, IModelOptionsExtender).DefaultproductsFileFolder
            ' If the view is not a nested list view, a TryCast yields Nothing and the next member
            ' access throws. The Catch block reports that error, just as it reports the explicit
            ' exception thrown when the master object is not a Products.
            Dim mProduct As Products = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Products)

            If mProduct Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            ' The base folder and the group short name are joined with no separator, so the option
            ' value must end with one: 'D:\Docs\' and 'ABC' give 'D:\Docs\ABC'. The quotes around
            ' the path keep a path that contains spaces as a single Explorer argument.
            If IO.Directory.Exists(mProductFolder & mProduct.ProductGroups.ShortName) Then
                System.Diagnostics.Process.Start("explorer.exe", """" & mProductFolder & mProduct.ProductGroups.ShortName & """")
            Else
                IO.Directory.CreateDirectory(mProductFolder & mProduct.ProductGroups.ShortName)
                System.Diagnostics.Process.Start("explorer.exe", """" & mProductFolder & mProduct.ProductGroups.ShortName & """")
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try

    End Sub

End Class
