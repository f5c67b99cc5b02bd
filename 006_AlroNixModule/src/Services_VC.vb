' Controls the service screens. While one nested business-directory list is active, it hides link
' and clone there. It also adds an action that creates a business directory entry for the selected
' service. That entry goes under a shared root directory, found by name among parentless
' directories or created on first use, and both are saved in one commit.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo

Public Class Services_VC
    Inherits ViewController
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If View.Id = "Services_Services_BusinessDirectory_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Sets the same empty key back to True, so leaving this view restores link and clone for
        ' the next view the frame shows.
        If View.Id = "Services_Services_BusinessDirectory_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObject.CloneObjectViewController)().Active.SetItemValue("", True)
        End If
    End Sub

    Private Sub aServices_CreateBusinessDirectory_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aServices_CreateBusinessDirectory.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim oService As Services = TryCast(View.SelectedObjects(0), Services)

        ' A service that already has a directory is left untouched, so repeating the action adds
        ' nothing.
        If oService.MasterBusinessDirectory Is Nothing Then
            Dim _cProduct As BusinessDirectory = os.FindObject(Of BusinessDirectory)(CriteriaOperator.Parse("ShortName='Szolgáltatások' AND IsNull(BusinessDirectory_Parent)=True"))

            If _cProduct Is Nothing Then
                _cProduct = New BusinessDirectory(os.Session)
                With _cProduct
                    .ShortName = "Szolgáltatások"
                    .BusinessDirectory_Parent = Nothing
                End With
            End If

            Dim oBusinessDirectory As BusinessDirectory = New BusinessDirectory(os.Session)
            With oBusinessDirectory
                .ShortName = oService.ShortName
                .BusinessDirectory_Parent = _cProduct
            End With

            oService.MasterBusinessDirectory = oBusinessDirectory
            os.CommitChanges()
        End If
    End Sub

End Class
