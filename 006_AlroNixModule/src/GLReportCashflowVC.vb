Imports DevExpress.ExpressApp

''' <summary>
''' Base of the cashflow report controllers of the Windows and web modules. It carries the
''' progress events (InitWork, DoWork, FinalWork) that the Windows controller binds to its wait form.
''' </summary>
Partial Public Class GLReportCashflowVC
    Inherits ViewController

    Public Sub New()
        MyBase.New()
    End Sub

    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()
End Class
