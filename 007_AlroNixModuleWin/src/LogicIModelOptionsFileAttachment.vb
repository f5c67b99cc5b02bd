' Domain logic for the IModelOptionsFileAttachment model node that supplies its DefaultDirectory
' value through a Get_ method.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.FileAttachments.Win

<DevExpress.ExpressApp.DC.DomainLogic(GetType(IModelOptionsFileAttachment))>
Public Class LogicIModelOptionsFileAttachment
    ''' <summary>
    ''' The instance argument is never read, so every model node gets the same fixed path.
    ''' </summary>
    Public Shared Function Get_DefaultDirectory(ByVal instance As IModelOptionsFileAttachment) As String
        Return "c:\Temp"
    End Function
End Class
