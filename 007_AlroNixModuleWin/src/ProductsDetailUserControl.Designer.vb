<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProductsDetailUserControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.StyleController1 = New DevExpress.XtraEditors.StyleController(Me.components)
        Me.labelPRoductNumber = New DevExpress.XtraEditors.LabelControl()
        CType(Me.StyleController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labelPRoductNumber
        '
        Me.labelPRoductNumber.Location = New System.Drawing.Point(0, 0)
        Me.labelPRoductNumber.Name = "labelPRoductNumber"
        Me.labelPRoductNumber.Size = New System.Drawing.Size(102, 13)
        Me.labelPRoductNumber.TabIndex = 0
        Me.labelPRoductNumber.Text = "<NINCS BEÁLLÍTVA>"
        '
        'ProductsDetailUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.labelPRoductNumber)
        Me.Name = "ProductsDetailUserControl"
        Me.Size = New System.Drawing.Size(444, 226)
        CType(Me.StyleController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents StyleController1 As DevExpress.XtraEditors.StyleController
    Friend WithEvents labelPRoductNumber As DevExpress.XtraEditors.LabelControl

End Class
