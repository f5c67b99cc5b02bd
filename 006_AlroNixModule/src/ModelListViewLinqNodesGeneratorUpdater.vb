Imports System.Linq
Imports System.Reflection
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.ExpressApp.Model.NodeGenerators

''' <summary>
''' Adds a list view "Class_ListView_Method_Linq" for every Shared method of a model class that
''' returns an IQueryable and names its columns with CustomQueryProperties("DisplayableProperties", "A;B").
''' The view's XPQueryMethod names the method; the columns updater makes its columns.
''' </summary>
Public Class ModelListViewLinqNodesGeneratorUpdater
    Inherits ModelNodesGeneratorUpdater(Of ModelViewsNodesGenerator)

    Public Overrides Sub UpdateNode(ByVal node As ModelNode)
        For Each modelClass As IModelClass In node.Application.BOModel
            Dim type As Type = modelClass.TypeInfoType
            If type Is Nothing Then Continue For
            For Each method As MethodInfo In type.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                If Not GetType(IQueryable).IsAssignableFrom(method.ReturnType) Then Continue For
                Dim properties As String = DisplayableProperties(method)
                If properties Is Nothing Then Continue For
                Dim listView As IModelListView = node.AddNode(Of IModelListView)(type.Name & "_ListView_" & method.Name & "_Linq")
                listView.ModelClass = modelClass
                listView.Caption = method.Name
                CType(listView, IModelListViewLinq).XPQueryMethod = method.Name
                listView.SetValue(Of String)("DisplayableProperties", properties)
            Next
        Next
    End Sub

    ''' <summary>The value of the method's CustomQueryProperties("DisplayableProperties", ...), or Nothing.</summary>
    Friend Shared Function DisplayableProperties(ByVal method As MethodInfo) As String
        For Each attribute As Object In method.GetCustomAttributes(True)
            If attribute.GetType().Name = "CustomQueryPropertiesAttribute" AndAlso CStr(attribute.Name) = "DisplayableProperties" Then
                Return CStr(attribute.Value)
            End If
        Next
        Return Nothing
    End Function
End Class
