''' <summary>
''' Once view controls exist it calls UpdateAllowSort, which this subclass overrides with an empty
''' body.
''' </summary>
Public Class WinAllowSortListViewController
    Inherits AllowSortListViewController

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        UpdateAllowSort()
    End Sub

    Protected Overrides Sub UpdateAllowSort()
    End Sub
End Class
