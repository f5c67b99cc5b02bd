''' <summary>
''' StartForm stores the XPO session it is given and then shows the form non-modally; the load and
''' grid cell-style handlers are empty.
''' </summary>
Public Class ProjectPlanForm

    Private Sub ProjectPlan_Load(sender As Object, e As EventArgs) Handles MyBase.Load


    End Sub
    Dim _Session As DevExpress.Xpo.Session
    Sub StartForm(session As DevExpress.Xpo.Session)
        _Session = session
        Me.Show()
    End Sub

    Private Sub GridView1_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle


    End Sub
End Class
