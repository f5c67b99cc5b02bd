' Declares CheckGLBaseInfo, which accepts an object space, application, date range, customer
' source and action arguments; as written, it ignores them and always returns False.
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions

Public Module GLBaseCheck
    Public Function CheckGLBaseInfo(ByVal _onew As XPObjectSpace, ByVal _Application As XafApplication, ByVal _DateFrom As Date, ByVal _DateTo As Date _
                                    , ByVal _CustomersFrom As CustomersFrom, ByVal _e As SimpleActionExecuteEventArgs) As Boolean
        Dim _GLBaseMainCheck As GLBaseMainCheck = Nothing
        Dim bRet As Boolean = False

        Return bRet
    End Function

End Module
