''' <summary>
''' Adapts a splash form to the framework's splash interface. Start sets the started flag, then
''' creates and shows a new NorraDorScreen. Stop hides, closes and releases that form, then clears
''' the flag that IsStarted reports.
''' </summary>
Public Class NorraDor
    Implements DevExpress.ExpressApp.Win.ISplash
#Region "Members"
    ''' <summary>
    ''' Shared, so every NorraDor instance works with one form; Stop skips the form when it is
    ''' Nothing.
    ''' </summary>
    Private Shared form As NorraDorScreen = Nothing

    Dim _isStarted As Boolean

    Public Sub Start() Implements DevExpress.ExpressApp.Win.ISplash.Start
        _isStarted = True
        form = New NorraDorScreen
        form.Show()
        ' Processes pending window messages so the new form can paint at once.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub [Stop]() Implements DevExpress.ExpressApp.Win.ISplash.Stop
        If form IsNot Nothing Then
            form.Hide()
            form.Close()
            form = Nothing
        End If
        _isStarted = False
    End Sub

    ''' <summary>
    ''' The text is discarded; the form never shows a message.
    ''' </summary>
    Public Sub SetDisplayText(ByVal displayText As String) Implements DevExpress.ExpressApp.Win.ISplash.SetDisplayText

    End Sub

    Public ReadOnly Property IsStarted() As Boolean Implements DevExpress.ExpressApp.Win.ISplash.IsStarted
        Get
            Return _isStarted
        End Get
    End Property
#End Region
End Class
