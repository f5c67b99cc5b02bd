' Interface for objects whose properties are set up from an integer index.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp
Imports System.Reflection


Public Interface IObjectPropertiesInitializer
    Sub InitializeObject(ByVal index As Integer)
End Interface
