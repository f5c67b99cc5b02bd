Partial Public Class APCSheetVC
    Inherits DevExpress.ExpressApp.ViewController

#Region "Declarations"
#Region "InitWork"
#End Region
#Region "DoWork"
#End Region
#End Region

End Class
