Imports AlroNix.Module

''' <summary>
''' The program's controllers on its views: a window made by the application holds the modules'
''' controllers, the one targeting a view's class activates on its list view with its action, and the
''' action stays off where the view is of another class.
''' </summary>
Public Class ViewTests
    <Fact>
    Public Sub ControllerAndActionFollowTheViewTheyTarget()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Using window = app.CreateWindow(TemplateContext.View, Nothing, False)
                Dim controller = window.GetController(Of CurrencyRateVC)()
                Assert.NotNull(controller)
                window.SetView(app.CreateListView(os, GetType(CurrencyRate), True))
                Dim action = controller.Actions("aSyncroniseMNBCurrencyRate")
                Assert.True(action.Fits(window.View))
                window.SetView(app.CreateListView(os, GetType(CurrencyName), True))
                Assert.False(action.Fits(window.View))
            End Using
        End Using
    End Sub
End Class
