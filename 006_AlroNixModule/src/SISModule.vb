' XAF module that declares its required modules. It adds an extension module, found by name in the
' same assembly, when that type exists.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base

Public NotInheritable Class SISModule
    Inherits ModuleBase
    Public Overrides Sub Setup(ByVal application As XafApplication)
        MyBase.Setup(application)
        ' Manage various aspects of the application UI and behavior at the module level.
    End Sub
    Public Overrides Function GetRequiredModuleTypes() As System.Collections.Generic.IEnumerable(Of System.Type)
        Dim ModulesList As New List(Of Type)(MyBase.GetRequiredModuleTypes())
        ' Assembly.GetType returns Nothing for an unknown name, so the extension module is
        ' optional and needs no compile-time reference.
        Dim CMSType As Type = Me.GetType().Assembly.GetType("AlroNix.Module.SISExtensionModule")
        If CMSType IsNot Nothing Then
            ModulesList.Add(CMSType)
        End If
        Return ModulesList
    End Function
End Class
